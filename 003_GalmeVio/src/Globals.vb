''' <summary>
''' The program's shared state: the main window, the capture settings and the configuration, the
''' capture and drawing buffers, and the flags the modules and windows pass between them.
''' </summary>
Partial Module Globals

    ''' <summary>
    ''' One decoded element of a bus line: its sample span, its text and its colour. AliceBlue
    ''' means the element has no colour of its own.
    ''' </summary>
    Public Structure Element
        Public StartSample As Long
        Public EndSample As Long
        Public Label As String
        Public RGB As System.Drawing.Color
    End Structure

    'Windows
    Public Form1 As MainWindow
    Public Splash As SplashScreen
    Public MDIHost As MDIWPFWindow
    Public PPWindow1 As PPControl
    Public PPWindow2 As PPControl
    Public PPWindow3 As PPControl
    Public PPWindow4 As PPControl
    Public Search As SearchWindow
    Public Filter_Renamed As FilterWindow
    Public AnalogSettings As AnalogSettingsWindow
    Public StickyNoteDisplayCanvas As System.Windows.Controls.Canvas

    'Settings
    Public SavedVariable As New SavedVariableType
    Public OldSavedVariable As SavedVariableType
    Public SavedConfig As New SavedConfigType
    ''' <summary>
    ''' The data folder, ending in a separator: DefaultFolder sets it as the main window starts.
    ''' </summary>
    Public DefaultDataPath As String = ""
    Public SaveFilename As String = ""
    Public AppNameString As String
    Public USBeePodID As Integer
    Public GlobalConfiguration As Integer
    Public GlobalBaudRate As Integer
    ''' <summary>
    ''' The waveline the channel settings window is editing.
    ''' </summary>
    Public ChangingChannel As Integer
    Public Const MaxWaves As Integer = 32

    'The pod and the capture
    Public DemoMode As Boolean
    Public InitializedFlag As Boolean
    Public DeviceCount As Integer
    Public ShowedIt As Boolean
    ''' <summary>
    ''' The capture buffer handle MakeBuffer returns; 0 is none.
    ''' </summary>
    Public BigBuffer As Integer
    Public ReturnVal As Integer
    Public MaxRate As Integer
    Public TBreaks As Integer
    Public TRunning As Integer
    Public TTriggered As Integer
    Public TFull As Integer
    Public TStartP As Long
    Public TEndP As Long
    Public EndTBreaks As Integer
    Public BreakTries As Integer
    Public TotalBreaks As Integer
    Public OldTTrigger As Long
    Public OldX1Delta As Long
    Public OldX2Delta As Long
    Public CaptureRunning As Boolean
    Public AcqRunning As Boolean
    Public AcqClickRunning As Boolean
    Public TimerExec As Boolean
    Public Timeouted As Boolean
    Public TimeFlag As Boolean
    Public Infinite As Boolean
    Public WaveCounter As Integer
    Public StartDecodeSample As Long
    Public EndDecodeSample As Long
    Public Matches As Integer
    Public DidWeAlreadyLoadThisPattern As Boolean
    Public GlobalTriggerLevel As Single

    'Drawing: per-pixel buffers, 4096 columns like GraphValue and the spectrum bins
    Public D0(4096) As Byte
    Public D1(4096) As Byte
    Public D2(4096) As Byte
    Public D3(4096) As Byte
    Public D4(4096) As Byte
    Public D5(4096) As Byte
    Public D6(4096) As Byte
    Public D7(4096) As Byte
    Public D8(4096) As Byte
    Public D9(4096) As Byte
    Public D10(4096) As Byte
    Public D11(4096) As Byte
    Public D12(4096) As Byte
    Public D13(4096) As Byte
    Public D14(4096) As Byte
    Public D15(4096) As Byte
    ''' <summary>
    ''' Lowest and highest 10-bit ADC count of each analog channel at each pixel; &amp;H400 is no
    ''' value.
    ''' </summary>
    Public A1L(4096) As Short
    Public A1H(4096) As Short
    Public A2L(4096) As Short
    Public A2H(4096) As Short
    ''' <summary>
    ''' Row n is the run list of digital channel n: state in the top four bits, run length in the
    ''' low twelve, 0 at the end.
    ''' </summary>
    Public vd(15, 4096) As Short
    Public ScopeMin(4096) As Integer
    Public ScopeMax(4096) As Integer
    Public ScopeMinStore(2, 4096) As Integer
    Public ScopeMaxStore(2, 4096) As Integer
    Public ScopeData(1024, 2) As Integer
    Public GraphValue(32, 4096) As Double
    Public GraphPixel(32, 4096) As Integer
    Public ClearNext As Boolean
    Public DontDraw As Boolean
    Public DontDrawOnce As Boolean
    Public DrawIt As Boolean
    Public DrawItStart As Boolean
    Public ItWasDrawn As Boolean
    Public Arranging As Boolean
    Public DrawInProgress As Boolean
    Public OffsetValue As Short
    Public OldX As Short
    Public PPOn As Boolean
    Public PPColor1 As System.Windows.Media.Color = System.Windows.Media.Colors.LightSkyBlue
    Public PPColor2 As System.Windows.Media.Color = System.Windows.Media.Colors.LightGreen
    Public PPColor3 As System.Windows.Media.Color = System.Windows.Media.Colors.LightPink
    Public PPColor4 As System.Windows.Media.Color = System.Windows.Media.Colors.Khaki

    'Mouse and cursors
    Public CurrentWaveline As Integer
    Public WaveButton As Integer
    Public WaveDown As Boolean
    Public WaveMove As Boolean
    Public WaveOriginalX As Double
    Public WaveOriginalY As Double
    Public WaveOriginalTCenterSample As Long
    Public ActiveAnalogChannel As Integer
    Public IgnoreNextMove As Boolean
    Public IgnoreNextClick As Boolean
    Public OverviewScrolling As Boolean
    Public InsertIndex As Integer
    Public CurrentCursor As Long
    Public CurrentCursorOn As Boolean
    Public YCurrentCursorOn As Boolean
    Public OldCursorX As Integer

    'Back and forward through the views; -1 is none, as after ClearNavigationPoints
    Public NavigationCurrent As Integer = -1
    Public NavigationMax As Integer = -1
    Public NavigationPointSample(MaxNavigationPoints) As Long
    Public NavigationPointScale(MaxNavigationPoints) As Double

    'Packet fields
    Public NumberOfFields As Integer
    Public FieldLabel(255) As String
    Public FieldValue(255) As String
    Public FullFieldValue(255) As String

    'Analog settings window: the values it restores on Cancel
    Public OriginalCH1ScaleSlope As Single
    Public OriginalCH2ScaleSlope As Single
    Public OriginalCH1ScaleOffset As Single
    Public OriginalCH2ScaleOffset As Single
    Public OriginalCH1Units As String
    Public OriginalCH2Units As String

    'Values the capture text file (SaveFile, ReadFile) keeps
    Public MaxNumberOfSamples As Long
    Public TRIGValidSetting As Integer
    Public CLKEdgeSetting As Integer
    Public NumberOfSections As Integer
    Public ScreenMax As Integer
    Public ScreenMin As Integer
    Public ScaleP As Single
    Public CalibrationSlope As Single
    Public Scope1GroundCalibrationLevel As Single
    Public Scope1DisplayCenterVolts As Single
    Public Scope1TriggerLevel As Single
    Public Scope1TriggerSlope As Single
    Public AnalogWaveIndex As Integer
    Public GlobalCalValue As Single

    'Logging, profiling, CRC
    Public LogIt As Boolean
    Public ProfilePoint(1000) As Long
    Public ProfilePointString(1000) As String
    Public ProfileIndex As Integer
    Public ProfileCount As Integer
    Public ProfileLastTick As Long
    Public crc32Table() As Long

End Module
