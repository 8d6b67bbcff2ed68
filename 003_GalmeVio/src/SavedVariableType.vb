''' <summary>
''' Everything a capture file keeps: the capture, the wavelines and their buses, the triggers,
''' cursors, markers, searches, filters and the pod's generators. WriteData, WriteBetweenData and the
''' save between cursors write it whole through BinaryFormatter, and ReadData reads it back, so every
''' member is a field. Per-waveline arrays run 0 to 31 with one spare slot, as Draw's per-line arrays
''' and ReadData's ReDim do; signal arrays run over the 16 digital signals and the 2 analog channels
''' (0 to 17); markers run 0 to 100; the packet lists 0 to 3. New makes every array, so none is
''' Nothing before its first use.
''' </summary>
<Serializable()> Public Class SavedVariableType

    'Capture
    Public ActualNumberOfSamples As Long
    Public NumberOfSamples As Long
    Public NewNumberOfSamples As Long
    Public NumberOfSamplesToCapture As Long
    Public Rate_Renamed As Integer
    Public Captured As Boolean
    Public Initialized As Boolean
    Public FenvaVikType As Integer
    Public CompressionOn As Boolean
    Public ExternalClockingOn As Boolean
    Public GateOn As Boolean
    Public GateHigh As Boolean
    Public HFReject As Boolean
    Public ProFeaturesEnabled As Boolean
    Public DigitalLogicThreshold As Single
    Public SizeScrollValue As Double
    Public SpeedScrollValue As Double
    Public TriggerPositionSetting As Double
    Public TBuffer(255) As Integer
    Public TriggerStates As Integer
    Public TriggerUsed As Integer
    Public TriggerSetting(32) As Integer

    'Time base and cursors, in samples
    Public TStartingSample As Long
    Public TCenterSample As Long
    Public TTrigger As Long
    Public TXCursor As Long
    Public TOCursor As Long
    Public TCurrentCursor As Long
    Public TriggerOffset As Long
    Public TScale As Double
    Public TimePerDiv As Double
    Public SamplesPerDiv As Double
    Public KnobValue As Short
    Public KnobValue2 As Short
    Public XCursorsOn As Boolean
    Public YCursorsOn As Boolean
    Public TY1Cursor As Single
    Public TY2Cursor As Single
    Public TY1Channel As Integer
    Public TY2Channel As Integer
    Public TimelineMode As Integer
    Public TileType As Integer
    Public OverviewButton As Integer

    'Analog channels
    Public NumberOfDiv As Short
    Public VoltsPerPixel As Single
    Public ScopeVoltsPerDiv As Single
    Public ScopeVoltsPerDiv1 As Single
    Public ScopeVoltsPerDiv2 As Single
    Public ScopeVoltsPerDiv1Array(32) As Single
    Public ScopeVoltsPerDiv2Array(32) As Single
    Public CH1LeftPosition As Single
    Public CH2LeftPosition As Single
    Public CH1LeftPositionArray(32) As Single
    Public CH2LeftPositionArray(32) As Single
    Public CH1ScaleSlope As Single
    Public CH1ScaleOffset As Single
    Public CH2ScaleSlope As Single
    Public CH2ScaleOffset As Single
    Public CH1Units As String
    Public CH2Units As String
    Public CH1ProbeX As Integer
    Public CH2ProbeX As Integer
    Public VoltageCaptureRange_CH1 As Single
    Public VoltageCaptureRange_CH2 As Single
    Public VoltageCaptureOffset_CH1 As Single
    Public VoltageCaptureOffset_CH2 As Single
    Public VoltageCapturedRange_CH1 As Single
    Public VoltageCapturedRange_CH2 As Single
    Public VoltageCapturedOffset_CH1 As Single
    Public VoltageCapturedOffset_CH2 As Single
    Public AnalogHighOn As Boolean
    Public AnalogLowOn As Boolean
    Public DigitalHighOn As Boolean
    Public DigitalLowOn As Boolean

    'Signals 0 to 17: the 16 digital signals, then the 2 analog channels; a bus row's colour sits
    'at its own row index (its WaveSignals), so SigColor runs over every row
    Public SigColor(32) As System.Drawing.Color
    Public SignalNameOnPod(17) As String
    Public SignalNameAnalogOnPod(2) As String
    Public SignalNameOnScreen(32) As String

    'Wavelines
    Public WaveInUse(32) As Boolean
    Public WaveOrder(32) As Integer
    Public WaveSignals(32) As Integer
    Public WaveName(32) As String
    Public SignalsInWave(32, 17) As Boolean
    Public WaveHighlighted As Integer
    Public WaveType As Integer
    Public AnalogWaveType As Integer
    Public BusType(32) As Integer
    Public BusSignalName(32, 1) As String
    Public Bus(32) As Integer
    Public Invert(32) As Integer
    Public CustomParameters(32) As String
    Public ProtocolOn(32) As Boolean
    Public ProtocolFile(32) As String
    Public GraphFieldName(32) As String
    Public GraphProtocolName(32) As String

    'Bus settings, one entry per waveline
    Public ShowVal(32) As Boolean
    Public HexVal(32) As Boolean
    Public Delimiter(32) As Integer
    Public ShowAll(32) As Integer
    Public ShowAck(32) As Integer
    Public BytesPerLine(32) As Integer
    Public Channels(32) As Integer
    Public ClockSignals(32) As Integer
    Public UseClock(32) As Integer
    Public ClockEdge(32) As Integer
    Public SerialChannel(32) As Integer
    Public SerialBitOffset(32) As Integer
    Public AlignValue(32) As Integer
    Public AlignEdge(32) As Integer
    Public AlignChannel(32) As Integer
    Public UseAlignChannel(32) As Integer
    Public ClockChannel(32) As Integer
    Public BitsPerValue(32) As Integer
    Public msbfirst(32) As Boolean
    Public DPlusSignal(32) As Integer
    Public DMinusSignal(32) As Integer
    Public USBSpeed(32) As Integer
    Public USBAddr(32) As Integer
    Public USBEndpoint(32) As Integer
    Public SOF(32) As Integer
    Public SDASignal(32) As Integer
    Public SCLSignal(32) As Integer
    Public SSsignal(32) As Integer
    Public SCKsignal(32) As Integer
    Public MOSISignal(32) As Integer
    Public MISOSignal(32) As Integer
    Public MISOEdge(32) As Integer
    Public MOSIEdge(32) As Integer
    Public SSOn(32) As Integer
    Public SSLevel(32) As Integer
    Public SPIBitsPerByte(32) As Integer
    Public CanSignal(32) As Integer
    Public BitRate(32) As Integer
    Public MinID(32) As Integer
    Public MaxID(32) As Integer
    Public OneWireSignal(32) As Integer
    Public I2SWordSelectSignal(32) As Integer
    Public I2SClkSignal(32) As Integer
    Public I2SDataSignal(32) As Integer
    Public ClkSignal(32) As Integer
    Public DataSignal(32) As Integer
    Public AsyncSignal(32) As Integer
    Public TxAsyncSignal(32) As Integer
    Public RxAsyncSignal(32) As Integer
    Public BaudRate(32) As Integer
    Public DataBits(32) As Integer
    Public Parity(32) As Integer
    Public ASCII(32) As Integer
    Public PS2DataSignal(32) As Integer
    Public PS2ClockSignals(32) As Integer
    Public SDIO_Clksignal(32) As Integer
    Public SDIO_CMDsignal(32) As Integer
    Public SDIO_DAT0signal(32) As Integer
    Public SDIO_DAT1signal(32) As Integer
    Public SDIO_DAT2signal(32) As Integer
    Public SDIO_DAT3signal(32) As Integer
    Public SDIO_Mode(32) As Integer

    'Spectrum lines: 4096 bins each
    Public SpectrumAnalyzerChannel(32) As Integer
    Public SpectrumWindow(32) As Integer
    Public SpectrumAnalyzerdBOn(32) As Boolean
    Public SpectrumAverageOn(32) As Boolean
    Public SpectrumMaxOn(32) As Boolean
    Public SpectrumAnalyzerVOffset(32) As Single
    Public SpectrumAnalyzerVScale(32) As Single
    Public SpectrumAverageCount(32) As Integer
    Public SpectrumOutputBuffer(32, 4096) As Single
    Public SpectrumAverageOutputBuffer(32, 4096) As Single
    Public SpectrumMaxOutputBuffer(32, 4096) As Single
    Public SpectrumHScale As Double
    Public SpectrumHOffset As Double

    'Markers and annotations
    Public MarkerOn(100) As Boolean
    Public MarkerWave(100) As Integer
    Public MarkerPosition(100) As Long
    Public MarkerDirection(100) As Integer
    Public MarkerText(100) As String
    Public ShowAnnotation As Boolean
    Public AnnotationsTop As String
    Public AnnotationsBottom As String

    'Packet lists 0 to 3 and their ranges
    Public PPWindowVisible(3) As Boolean
    Public StartPacket(3) As Integer
    Public PacketX1(3) As Integer
    Public PacketX2(3) As Integer
    Public NumberOfPackets(3) As Integer
    Public HWaveIndex(9) As Integer
    Public HWaveStart(9) As Long
    Public HWaveEnd(9) As Long
    Public StartIndex(3, 99) As Integer
    Public EndIndex(3, 99) As Integer
    Public PacketStartSample(3, 99) As Long
    Public PacketSample As Long
    Public PacketNumber As Integer
    Public PacketY As Integer
    Public TotalPacketNumber As Integer
    Public PPScale As Double
    Public DecodeWindowVisible As Boolean
    Public SingleOnly As Boolean
    Public BetweenMargin As Integer
    Public BottomMargin As Integer
    Public EndMargin As Integer
    Public GridOn As Boolean
    Public IEnabled As Boolean
    Public IndicatorColor As System.Drawing.Color
    Public IndicatorColor2 As System.Drawing.Color
    Public InKnob As Boolean
    Public InKnob2 As Boolean

    'Packet filters and searches, per packet list
    Public FilterOn(3) As Boolean
    Public FilterLabel1(3) As String
    Public FilterLabel2(3) As String
    Public FilterLabel3(3) As String
    Public FilterLabel4(3) As String
    Public FilterValue1(3) As String
    Public FilterValue2(3) As String
    Public FilterValue3(3) As String
    Public FilterValue4(3) As String
    Public FilterOp1(3) As Integer
    Public FilterOp2(3) As Integer
    Public FilterOp3(3) As Integer
    Public FilterOp4(3) As Integer
    Public FilterOperator(3) As Integer
    Public SearchLabel1(3) As String
    Public SearchLabel2(3) As String
    Public SearchLabel3(3) As String
    Public SearchLabel4(3) As String
    Public SearchValue1(3) As String
    Public SearchValue2(3) As String
    Public SearchValue3(3) As String
    Public SearchValue4(3) As String
    Public SearchOp1(3) As Integer
    Public SearchOp2(3) As Integer
    Public SearchOp3(3) As Integer
    Public SearchOp4(3) As Integer
    Public SearchOperator(3) As Integer

    'Search lines (bus type 201): 32 search steps per waveline
    Public Search_String(32, 32) As String
    Public Search_EnabledDigitalEdge(32, 32) As Boolean
    Public Search_EnabledAnalogEdge(32, 32) As Boolean
    Public Search_EnabledDigitalRange(32, 32) As Boolean
    Public Search_EnabledAnalogRange(32, 32) As Boolean
    Public Search_EnabledBus(32, 32) As Boolean
    Public Search_EnabledTimeRnage(32, 32) As Boolean
    Public Search_AnalogCompare(32, 32) As Integer
    Public Search_AnalogEdge(32, 32) As Integer
    Public Search_AnalogEdgeHappens(32, 32) As Integer
    Public Search_AnalogSignalNameEdge(32, 32) As Integer
    Public Search_AnalogSignalNameRange(32, 32) As Integer
    Public Search_BetweenOrigin(32, 32) As Integer
    Public Search_BusName(32, 32) As Integer
    Public Search_Data1(32, 32) As String
    Public Search_Data2(32, 32) As String
    Public Search_Data3(32, 32) As String
    Public Search_Data4(32, 32) As String
    Public Search_NotData1(32, 32) As Integer
    Public Search_NotData2(32, 32) As Integer
    Public Search_NotData3(32, 32) As Integer
    Public Search_NotData4(32, 32) As Integer
    Public Search_DigitalEdge(32, 32) As Integer
    Public Search_DigitalEdgeHappens(32, 32) As Integer
    Public Search_DigitalSignalName(32, 32) As Integer
    Public Search_DigitalStateCompare(32, 32) As Integer
    Public Search_DigitalStatesFrom(32, 32) As Integer
    Public Search_DigitalStatesTo(32, 32) As Integer
    Public Search_DigitalStatesFromMask(32, 32) As Integer
    Public Search_DigitalStatesToMask(32, 32) As Integer
    Public Search_TimeFrom(32, 32) As Single
    Public Search_TimeTo(32, 32) As Single
    Public Search_TimeFromUnits(32, 32) As Integer
    Public Search_TimeToUnits(32, 32) As Integer
    Public Search_VoltageFrom(32, 32) As Single
    Public Search_VoltageThreshold(32, 32) As Single
    Public Search_VoltageTo(32, 32) As Single
    Public Search_BusCompare As Integer
    Public Search_RelativeTo As Integer

    'Complex trigger: event X and event Y
    Public TrigXEnabled As Boolean
    Public TrigYEnabled As Boolean
    Public TrigXandYEnabled As Boolean
    Public TrigXorYEnabled As Boolean
    Public TrigXthenYEnabled As Boolean
    Public TrigYthenXEnabled As Boolean
    Public TrigX_DigitalEdgeEnabled As Boolean
    Public TrigX_DigitalEdgeChannel As Integer
    Public TrigX_DigitalEdgeRising As Integer
    Public TrigX_AnalogEdgeEnabled As Boolean
    Public TrigX_AnalogEdgeChannel As Integer
    Public TrigX_AnalogEdgeRising As Integer
    Public TrigX_AnalogTriggerLevel As Single
    Public TrigX_QualifyDigitalEnabled As Boolean
    Public TrigX_InvertDigitalQualifierEnabled As Boolean
    Public TrigX_DigitalQualifierChannelMask As Integer
    Public TrigX_DigitalQualifierFrom As Integer
    Public TrigX_DigitalQualifierTo As Integer
    Public TrigX_QualifyAnalogEnabled As Boolean
    Public TrigX_InvertAnalogQualifierEnabled As Boolean
    Public TrigX_AnalogQualifierChannel As Integer
    Public TrigX_AnalogQualifierFrom As Integer
    Public TrigX_AnalogQualifierTo As Integer
    Public TrigX_QualifyTimeEnabled As Boolean
    Public TrigX_InvertTimeQualifierEnabled As Boolean
    Public TrigX_TimeQualifierStart As Integer
    Public TrigX_TimeQualifierEnd As Integer
    Public TrigY_DigitalEdgeEnabled As Boolean
    Public TrigY_DigitalEdgeChannel As Integer
    Public TrigY_DigitalEdgeRising As Integer
    Public TrigY_AnalogEdgeEnabled As Boolean
    Public TrigY_AnalogEdgeChannel As Integer
    Public TrigY_AnalogEdgeRising As Integer
    Public TrigY_AnalogTriggerLevel As Single
    Public TrigY_QualifyDigitalEnabled As Boolean
    Public TrigY_InvertDigitalQualifierEnabled As Boolean
    Public TrigY_DigitalQualifierChannelMask As Integer
    Public TrigY_DigitalQualifierFrom As Integer
    Public TrigY_DigitalQualifierTo As Integer
    Public TrigY_QualifyAnalogEnabled As Boolean
    Public TrigY_InvertAnalogQualifierEnabled As Boolean
    Public TrigY_AnalogQualifierChannel As Integer
    Public TrigY_AnalogQualifierFrom As Integer
    Public TrigY_AnalogQualifierTo As Integer
    Public TrigY_QualifyTimeEnabled As Boolean
    Public TrigY_InvertTimeQualifierEnabled As Boolean
    Public TrigY_TimeQualifierStart As Integer
    Public TrigY_TimeQualifierEnd As Integer

    'Signal generators and control panel
    Public DigitalGeneratorOn As Boolean
    Public DigitalWaveType(7) As Integer
    Public DGenPWMFreq(7) As Single
    Public DGenPWMDuty(7) As Single
    Public DGenCustomData(65536) As UInteger
    Public DGenCustomLength As Integer
    Public DGenFilename As String
    Public DDGenFrequency As Single
    Public DGenExtClock As Boolean
    Public DGenClkRise As Boolean
    Public DGenLoop As Boolean
    Public DGenTRise As Boolean
    Public DGenWaitT As Boolean
    Public AnalogGeneratorOn As Boolean
    Public AGenFrequency As Single
    Public AGenMinVolts As Single
    Public AGenMaxVolts As Single
    Public USBeeRXControlPanelExpanded As Boolean

    ''' <summary>
    ''' The starting values the program relies on before a file or a dialog sets them: the signal
    ''' and row colours and pod names, which nothing else sets; the spectrum scale of its knob at
    ''' rest; a generator frequency and pattern name the control panel can show; the values
    ''' ReadData gives arrays a file lacks (scopes at 1 V/div, positions 0, no custom parameters)
    ''' and hex for a bus with no number format; analog scaling at 1 V per volt; no trigger on any
    ''' line; no range, marked packet or X/Y cursor yet; the 20 V capture range ReadData and
    ''' ReadFile use, also as the range EndCapture gives each new capture; and the rate and capture
    ''' size of the speed and size sliders' first ticks, as their handlers set them.
    ''' </summary>
    Public Sub New()
        Dim i As Integer
        Dim Names() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "CH1", "CH2"}
        Dim Colors() As System.Drawing.Color = {System.Drawing.Color.Gold, System.Drawing.Color.Chocolate, System.Drawing.Color.Red, System.Drawing.Color.Orange,
            System.Drawing.Color.Yellow, System.Drawing.Color.LimeGreen, System.Drawing.Color.DodgerBlue, System.Drawing.Color.Violet,
            System.Drawing.Color.Silver, System.Drawing.Color.White, System.Drawing.Color.Aqua, System.Drawing.Color.HotPink,
            System.Drawing.Color.LightSalmon, System.Drawing.Color.Khaki, System.Drawing.Color.PaleGreen, System.Drawing.Color.LightSkyBlue,
            System.Drawing.Color.Yellow, System.Drawing.Color.Cyan}

        For i = 0 To 17
            SignalNameOnPod(i) = Names(i)
        Next
        For i = 0 To 32
            SigColor(i) = Colors(i Mod 18)
        Next

        For i = 0 To 31
            ScopeVoltsPerDiv1Array(i) = 1
            ScopeVoltsPerDiv2Array(i) = 1
            CustomParameters(i) = ""
            ASCII(i) = 16
            TriggerSetting(i) = -1
            SpectrumAnalyzerVScale(i) = 1
        Next
        ScopeVoltsPerDiv1 = 1
        ScopeVoltsPerDiv2 = 1

        CH1ScaleSlope = 1
        CH2ScaleSlope = 1
        CH1Units = "V"
        CH2Units = "V"
        VoltageCapturedRange_CH1 = 20
        VoltageCapturedRange_CH2 = 20
        VoltageCaptureRange_CH1 = 20
        VoltageCaptureRange_CH2 = 20
        Rate_Renamed = RateIndexAtSliderTick(SpeedScrollValue)
        ' The analog generator's slider holds the frequency's logarithm; 1000 Hz sets it to 3.
        AGenFrequency = 1000
        DGenFilename = ""
        NumberOfSamplesToCapture = SizeAtSliderTick(SizeScrollValue) * &H400 * &H400

        For i = 0 To 9
            HWaveStart(i) = -1
            HWaveEnd(i) = -1
        Next
        For i = 0 To 3
            PacketX1(i) = -1
            PacketX2(i) = -1
        Next
    End Sub

End Class

''' <summary>
''' The program's own settings, kept between runs in DefaultDataPath's configRX.bin (Init.ReadConfig
''' and Init.EndProgram): window place, pane sizes, colours and display options. Colours are
''' System.Drawing colours, as the capture text file (SaveFile) writes them.
''' </summary>
<Serializable()> Public Class SavedConfigType
    Public ScreenLeft As Double
    Public ScreenTop As Double
    Public ScreenWidth As Double
    Public ScreenHeight As Double
    Public DecoderWidth As Integer
    Public PPHeight As Integer
    Public GlassOn As Boolean
    Public NormalMode As Boolean
    Public TimestampsRelative As Boolean
    Public WideLines As Boolean
    Public Vectors As Boolean
    Public Persist As Boolean
    Public AnalogGridOn As Boolean
    Public DigitalGridOn As Boolean
    Public MeasurementsExpanded As Boolean
    Public DigitalBackground As System.Drawing.Color
    Public AnalogBackground As System.Drawing.Color
    Public AnalogColor As System.Drawing.Color
    Public XCursorColor As System.Drawing.Color
    Public OCursorColor As System.Drawing.Color
    Public TriggerColor As System.Drawing.Color
    Public CursorY1Color As System.Drawing.Color
    Public CursorY2Color As System.Drawing.Color
    Public CurrentCursorColor As System.Drawing.Color
    Public PeriodColor As System.Drawing.Color
    Public WidthColor As System.Drawing.Color
End Class

''' <summary>
''' Lets a capture file's header name only the types a capture keeps: SavedVariableType and the
''' colours in it. ReadData and NewReadData read with it, so any other type in a file stops the
''' read with a SerializationException instead of being built.
''' </summary>
Public Class SavedVariableBinder
    Inherits System.Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        If typeName = GetType(SavedVariableType).FullName Then Return GetType(SavedVariableType)
        If typeName = GetType(System.Drawing.Color).FullName Then Return GetType(System.Drawing.Color)
        Throw New System.Runtime.Serialization.SerializationException("A capture file holds no " & typeName & ".")
    End Function
End Class
