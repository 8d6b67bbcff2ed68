''' <summary>
''' Starting and ending the program: the pod, the data folder and the configuration that is kept
''' between runs.
''' </summary>
Module Init

    ''' <summary>
    ''' The configuration file in the data folder; DefaultColorMenu deletes it to go back to the
    ''' defaults.
    ''' </summary>
    Private Const ConfigFileName As String = "configRX.bin"

    ''' <summary>
    ''' Sets the program up for a pod. Mode 0 looks for a connected pod and makes the capture
    ''' buffer for it; with no pod, or no buffer, it throws and leaves DemoMode alone, so the start
    ''' can carry on in demo mode and Timer2 can try again. Any other Mode is the pod type to set
    ''' up for without looking for a pod, as the import does for the 16-channel files of type 6.
    ''' </summary>
    Public Sub LAInit(ByVal Mode As Integer)
        Dim DevData(256) As Integer
        Dim Devs As Integer

        If Mode <> 0 Then
            SavedVariable.FenvaVikType = Mode
            Exit Sub
        End If

        ' -1 is a pod on a full-speed port, which cannot capture; Timer2 reports it.
        Devs = EnumerateSXPods(DevData(0))
        If Devs < 1 Then
            Throw New InvalidOperationException("No pod found")
        End If

        ' The whole 16M-sample memory, as UpdateBuffer sizes it. Timer2 deletes the old buffer
        ' before it calls this, so the handle is replaced, not freed.
        BigBuffer = MakeBuffer(&H1000000)
        If BigBuffer = 0 Then
            Throw New OutOfMemoryException("Could not allocate the capture buffer")
        End If
        SavedVariable.NumberOfSamples = &H1000000
        SavedVariable.NewNumberOfSamples = &H1000000

        ' The pod this program drives (DrawWavesCore draws for it), now ready for analog drawing.
        SavedVariable.FenvaVikType = 9
        SavedVariable.Initialized = True
        ' The first pod found is the one the licence is registered to (ConvertPodIDToRegistrationKey).
        USBeePodID = DevData(0)
        DeviceCount = Devs
        DemoMode = False
        InitializedFlag = True
    End Sub

    ''' <summary>
    ''' The New menu: a new, empty set of wavelines and settings, with the pod set up again.
    ''' </summary>
    Public Sub LAReInit(ByVal Mode As Integer)
        SavedVariable = New SavedVariableType
        If DemoMode = False Then
            DeleteBuffer(BigBuffer)
            BigBuffer = 0
            Try
                LAInit(Mode)
            Catch ex As Exception
                ' The pod has gone since the start: carry on as the start does without one.
                DemoMode = True
                InitializedFlag = False
            End Try
        End If
        SaveFilename = ""
        SetTitle()
        ClearNext = True
        ' ArrangeScreen clears the old rows and sets the sliders and menus; the time scale and the
        ' control panel take the new session's settings here.
        SetHorizontalScale(SavedVariable.KnobValue2)
        InitRXControlPanelFromGlobals()
        ArrangeScreen()
        DrawWaves()
    End Sub

    ''' <summary>
    ''' The data folder: GalmeVio in the user's documents, made if it is not there. It ends in a
    ''' separator, as the callers add file names straight on.
    ''' </summary>
    Public Function DefaultFolder() As String
        Dim Folder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "GalmeVio")
        System.IO.Directory.CreateDirectory(Folder)
        Return Folder & System.IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' The default configuration: the window placed by the main window (-1), the display options
    ''' a capture without a licence falls back to, black backgrounds and the cursor and
    ''' measurement colours.
    ''' </summary>
    Public Sub InitConfig()
        SavedConfig = New SavedConfigType
        With SavedConfig
            .ScreenLeft = -1
            .ScreenTop = -1
            .ScreenWidth = 1280
            .ScreenHeight = 768
            .GlassOn = False
            .NormalMode = True
            .TimestampsRelative = False
            .WideLines = False
            .Vectors = True
            .Persist = False
            .AnalogGridOn = False
            .DigitalGridOn = False
            .MeasurementsExpanded = True
            .DigitalBackground = System.Drawing.Color.Black
            .AnalogBackground = System.Drawing.Color.Black
            .AnalogColor = System.Drawing.Color.Yellow
            .XCursorColor = System.Drawing.Color.Orange
            .OCursorColor = System.Drawing.Color.DeepSkyBlue
            .TriggerColor = System.Drawing.Color.Red
            .CursorY1Color = System.Drawing.Color.Lime
            .CursorY2Color = System.Drawing.Color.Magenta
            .CurrentCursorColor = System.Drawing.Color.White
            .PeriodColor = System.Drawing.Color.Yellow
            .WidthColor = System.Drawing.Color.LightGreen
        End With
    End Sub

    ''' <summary>
    ''' Reads the configuration EndProgram kept; the defaults when there is none or it cannot be
    ''' read.
    ''' </summary>
    Public Sub ReadConfig()
        Dim FileName As String = DefaultDataPath & ConfigFileName
        If System.IO.File.Exists(FileName) Then
            Try
                Using Stream As New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    SavedConfig = DirectCast(New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(Stream), SavedConfigType)
                End Using
                Exit Sub
            Catch ex As Exception
            End Try
        End If
        InitConfig()
    End Sub

    ''' <summary>
    ''' Ends the program: keeps the window's place and the configuration, keeps the capture as
    ''' last.usbeerx for the next start, and shuts the application down. The main window calls it
    ''' again as it closes.
    ''' </summary>
    Public Sub EndProgram()
        If Form1 IsNot Nothing AndAlso Form1.WindowState = System.Windows.WindowState.Normal Then
            SavedConfig.ScreenLeft = Form1.Left
            SavedConfig.ScreenTop = Form1.Top
            SavedConfig.ScreenWidth = Form1.Width
            SavedConfig.ScreenHeight = Form1.Height
        End If
        Try
            Using Stream As New System.IO.FileStream(DefaultDataPath & ConfigFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Dim Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Formatter.Serialize(Stream, SavedConfig)
            End Using
        Catch ex As Exception
        End Try

        WriteData(DefaultDataPath & "last.usbeerx")

        System.Windows.Application.Current.Shutdown()
    End Sub

End Module
