''' <summary>
''' Drives the capture hardware and the UI timers that surround it. Acquire_Click toggles a capture:
''' it programs the device registers and starts Timer1. Timer1 polls capture status until the device
''' reports done or an error, then calls EndCapture, which reads the data, places the trigger,
''' shifts cursors and markers, and redraws. Timer4 repeats captures, Timer6 forces a trigger when
''' Auto mode times out, and ScriptingTimer runs a command-line load/capture/save/exit sequence.
''' Most handlers share TimerExec as a reentrancy guard, and the PSoC routines load waveform tables
''' and thresholds over I2C.
''' </summary>
Public Module Acquire
    ''' <summary>
    ''' Each WithEvents timer is bound to its handler by the Handles clause below; Interval and
    ''' Enabled are set elsewhere or inside the handlers.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Friend WithEvents Timer2 As New System.Windows.Forms.Timer
    Friend WithEvents Timer3 As New System.Windows.Forms.Timer
    Friend WithEvents Timer4 As New System.Windows.Forms.Timer
    Friend WithEvents Timer5 As New System.Windows.Forms.Timer
    Friend WithEvents Timer6 As New System.Windows.Forms.Timer
    Friend WithEvents Timer7 As New System.Windows.Forms.Timer
    Friend WithEvents Timer8 As New System.Windows.Forms.Timer
    Friend WithEvents Timer10 As New System.Windows.Forms.Timer
    Friend WithEvents TimerScrollScale As New System.Windows.Forms.Timer
    Friend WithEvents BackgroundTimer As New System.Windows.Forms.Timer
    Friend WithEvents FastBackgroundTimer As New System.Windows.Forms.Timer
    Friend WithEvents ScriptingTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Decremented by TimerScrollScale_Tick down to 1, so any value raised above 1 decays by one
    ''' step per tick.
    ''' </summary>
    Public TimerScrollScaleValue As Integer = 1

    Friend WithEvents TimerDisplayDetails As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Ticks left before TimerDisplayDetails_Tick records a navigation point; 0 means idle.
    ''' </summary>
    Public TimerDisplayDetailsCountdown As Integer = 0

    ''' <summary>
    ''' Bounds of 100 give 101 elements, indexes 0 to 100.
    ''' </summary>
    Public CH1Samples(100) As Integer
    ''' <summary>
    ''' Declared without a type, so it is an Object under the module's settings.
    ''' </summary>
    Public CH1SamplesIndex = 0
    Public CH2Samples(100) As Integer

    Public ScriptInputFilename As String = ""
    Public ScriptOutputFilename As String = ""
    ''' <summary>
    ''' ScriptingTimer_Tick advances through these states one step per tick, from INPUT through
    ''' CAPTURE, WAIT_FOR_DONE and SAVE to EXIT.
    ''' </summary>
    Public Const SCRIPT_STATE_INPUT As Integer = 0
    Public Const SCRIPT_STATE_CAPTURE As Integer = 1
    Public Const SCRIPT_STATE_WAIT_FOR_DONE As Integer = 2
    Public Const SCRIPT_STATE_SAVE As Integer = 3
    Public Const SCRIPT_STATE_EXIT As Integer = 4
    Public ScriptState As Integer = SCRIPT_STATE_INPUT
    ''' <summary>
    ''' Set while a ScriptingTimer tick is in progress, so a tick dispatched by DoEvents inside the
    ''' SAVE step returns at once instead of re-entering the state machine.
    ''' </summary>
    Public ScriptBlock As Boolean = False

    ''' <summary>
    ''' Scale for converting volts to DAC counts: count = volts * 172 / 2.8, so 2.8 V gives 172 and
    ''' 1.4 V gives 86.
    ''' </summary>
    Private Const TickAt2V8 As Integer = 172

    Private Sub FastBackgroundTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FastBackgroundTimer.Tick
    End Sub

    ''' <summary>
    ''' Command-line automation. Each tick performs one state's work, so the UI keeps running
    ''' between steps and the capture can finish in the background.
    ''' </summary>
    Private Sub ScriptingTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptingTimer.Tick
        ' This local shadows the module-level ScriptInputFilename, so the module field is not
        ' updated here.
        Dim ScriptInputFilename As String
        Dim I As Integer
        Dim PB As System.Windows.Forms.PictureBox
        If ScriptBlock = True Then
            Exit Sub
        End If
        ScriptBlock = True
        If ScriptState = SCRIPT_STATE_INPUT Then
            ' The count includes the executable path at index 0, so one user argument gives 2 and
            ' two user arguments give 3.
            Dim Cnt As Integer = Environment.GetCommandLineArgs().Count()
            Log("Number Of Parameters = " & Cnt)
            For I = 0 To Cnt - 1
                Log("Parameter(" & I & "=" & Environment.GetCommandLineArgs(I))
            Next
            ' With one argument the file is only loaded and scripting stops; with two arguments it
            ' is loaded and the second becomes the output prefix for a full capture-and-save run.
            If Cnt = 2 Then
                ScriptInputFilename = Environment.GetCommandLineArgs(1)
                GalmeVio.ReadData(ScriptInputFilename)
                GalmeVio.ScriptingTimer.Enabled = False
            ElseIf Cnt = 3 Then
                ScriptInputFilename = Environment.GetCommandLineArgs(1)
                GalmeVio.ReadData(ScriptInputFilename)
                ScriptOutputFilename = Environment.GetCommandLineArgs(2)
                ScriptState = SCRIPT_STATE_CAPTURE
            Else
                GalmeVio.ScriptingTimer.Enabled = False
            End If
        ElseIf ScriptState = SCRIPT_STATE_CAPTURE Then
            ' Simulates a press of the Capture Once button, which goes through the same start path
            ' as a user click.
            Form1.Command22_Click(Nothing, Nothing)
            ScriptState = SCRIPT_STATE_WAIT_FOR_DONE
        ElseIf ScriptState = SCRIPT_STATE_WAIT_FOR_DONE Then
            ' CaptureRunning is cleared only at the end of EndCapture, so the SAVE state begins
            ' after the data is drawn.
            If CaptureRunning = False Then
                ScriptState = SCRIPT_STATE_SAVE
            End If
        ElseIf ScriptState = SCRIPT_STATE_SAVE Then
            ' The clipboard is cleared first so the wait loop below can tell a new image from a
            ' stale one.
            My.Computer.Clipboard.Clear()
            ' Alt+PrintScreen copies the active window to the clipboard as a bitmap. DoEvents lets
            ' the system process the key events before the keys are released.
            keybd_event(VK_MENU, 0, 0, 0)
            keybd_event(VK_SNAPSHOT, 0, 0, 0)
            System.Windows.Forms.Application.DoEvents()
            ' realease both keys
            keybd_event(VK_SNAPSHOT, 0, KEYEVENTF_KEYUP, 0)
            keybd_event(VK_MENU, 0, KEYEVENTF_KEYUP, 0)
            System.Windows.Forms.Application.DoEvents()
            PB = New System.Windows.Forms.PictureBox
            ' Polls the clipboard, pumping messages, until it returns an image; there is no time
            ' limit.
            Do Until PB.Image IsNot Nothing
                System.Windows.Forms.Application.DoEvents()
                PB.Image = My.Computer.Clipboard.GetImage
            Loop

            ' With prefix "run1" the outputs are run1.jpg, run1.usbeerx, run1Bus.csv and run1.csv.
            PB.Image.Save(ScriptOutputFilename & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
            SaveFilename = ScriptOutputFilename + ".usbeerx"
            SaveMenuRoutine()
            SaveFilename = ScriptOutputFilename & "Bus.csv"
            SaveAsMenuRoutineBusAllTextFilename(SaveFilename)
            SaveFilename = ScriptOutputFilename + ".csv"
            ' Writes every captured sample, indexes 0 to ActualNumberOfSamples - 1, using the
            ' current rate, channel counts and trigger position.
            OutputSampleData(SaveFilename, 0, SavedVariable.ActualNumberOfSamples - 1, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)
            ' EXIT is handled on the next tick, so the save finishes and ScriptBlock is released
            ' before EndProgram runs.
            ScriptState = SCRIPT_STATE_EXIT
        ElseIf ScriptState = SCRIPT_STATE_EXIT Then
            EndProgram()
        End If
        ScriptBlock = False
    End Sub

    ''' <summary>
    ''' Live readout for the RX expander panel: analog levels, channel bits, eight 32-bit counters
    ''' and, optionally, a decoded register dump. Nothing runs in demo mode or while the expander is
    ''' collapsed.
    ''' </summary>
    Private Sub BackgroundTimer_Tick(sender As Object, e As EventArgs) Handles BackgroundTimer.Tick
        ' These statics keep the last value read for each register between ticks. They start at
        ' -1, which Hex shows as FFFFFFFF until the register is first read.
        Static OldRegA As Integer = -1
        Static OldRegB As Integer = -1
        Static OldRegC As Integer = -1
        Static OldRegD As Integer = -1
        Static OldRegE As Integer = -1
        Static OldRegF As Integer = -1
        Static OldRegG As Integer = -1
        Static OldRegH As Integer = -1
        Static OldRegI As Integer = -1
        Static OldRegJ As Integer = -1
        Static OldRegK As Integer = -1
        Static OldRegL As Integer = -1
        Static OldRegM As Integer = -1
        Static OldRegN As Integer = -1
        Static OldRegO As Integer = -1
        Static OldRegP As Integer = -1
        Static OldRegQ As Integer = -1
        ' State selects the one register refreshed on this tick; it cycles 0 through 16. Declared
        ' as Object, so its comparisons and increment are late bound.
        Static State As Object = 0
        Static OldRegR As Integer = -1
        Static OldRegS As Integer = -1
        Static OldRegT As Integer = -1
        Static OldRegU As Integer = -1
        Static OldRegV As Integer = -1
        Static OldRegW As Integer = -1
        Dim NumAverage As Integer
        Dim I As Integer
        Dim SumAdc2 As Single
        Dim SumAdc3 As Single
        Dim TrigMask As Integer
        Dim Trigs As Integer
        Dim LogicChannelInputs As Integer
        Dim AnalogString1 As String
        Dim AnalogString2 As String
        Dim BinString0 As String
        Dim BinString1 As String
        Dim BinString2 As String
        Dim BinString3 As String
        Dim BinString4 As String
        Dim BinString5 As String
        Dim BinString6 As String
        Dim BinString7 As String
        Dim BinString8 As String
        Dim BinString9 As String
        Dim BinString10 As String
        Dim BinString11 As String
        Dim BinString12 As String
        Dim BinString13 As String
        Dim BinString14 As String
        Dim BinString15 As String
        Dim ChPtr As Integer
        If DemoMode = True Then
            Exit Sub
        End If
        If Form1.USBeeRXExpander.IsExpanded = False Then
            Exit Sub

        End If
        ' Five readings are averaged, each shifted left by 2 (multiplied by 4). Five readings of
        ' 100 give 2000 / 5 = 400.
        NumAverage = 5
        SumAdc2 = 0
        For I = 0 To NumAverage - 1
            SumAdc2 = SumAdc2 + (ReadRXReg(17) << 2)
        Next
        SumAdc2 = SumAdc2 / NumAverage

        SumAdc3 = 0
        For I = 0 To NumAverage - 1
            SumAdc3 = SumAdc3 + (ReadRXReg(18) << 2)
        Next
        SumAdc3 = SumAdc3 / NumAverage
        TrigMask = ReadRXReg(19)
        Trigs = ReadRXReg(20)
        LogicChannelInputs = ReadRXReg(21)
        ' Register 18 feeds channel 1 and register 17 feeds channel 2.
        Form1.ADC0Label1.Content = AnalogChannelValue(VoltsGivenADCCount(SumAdc3, 1), 1)
        Form1.ADC0Label2.Content = AnalogChannelValue(VoltsGivenADCCount(SumAdc2, 2), 2)
        ' The eight bits of register 20 fill chlevel0 to chlevel7, and the eight bits of register
        ' 19 fill chlevel8 to chlevel15. Str puts a leading space before each digit.
        Form1.chlevel0.Content = Str((Trigs >> 0) And 1)
        Form1.chlevel1.Content = Str((Trigs >> 1) And 1)
        Form1.chlevel2.Content = Str((Trigs >> 2) And 1)
        Form1.chlevel3.Content = Str((Trigs >> 3) And 1)
        Form1.chlevel4.Content = Str((Trigs >> 4) And 1)
        Form1.chlevel5.Content = Str((Trigs >> 5) And 1)
        Form1.chlevel6.Content = Str((Trigs >> 6) And 1)
        Form1.chlevel7.Content = Str((Trigs >> 7) And 1)
        Form1.chlevel8.Content = Str((TrigMask >> 0) And 1)
        Form1.chlevel9.Content = Str((TrigMask >> 1) And 1)
        Form1.chlevel10.Content = Str((TrigMask >> 2) And 1)
        Form1.chlevel11.Content = Str((TrigMask >> 3) And 1)
        Form1.chlevel12.Content = Str((TrigMask >> 4) And 1)
        Form1.chlevel13.Content = Str((TrigMask >> 5) And 1)
        Form1.chlevel14.Content = Str((TrigMask >> 6) And 1)
        Form1.chlevel15.Content = Str((TrigMask >> 7) And 1)

        'Log files implementation:
        'NOTE: AnalogString, BinString and BinStrings are strings that encapsulate ADC and Data Bus values for comparison.  

        AnalogString1 = AnalogChannelValueWithoutUnits(VoltsGivenADCCount(SumAdc3, 1), 1)
        AnalogString2 = AnalogChannelValueWithoutUnits(VoltsGivenADCCount(SumAdc2, 2), 2)
        BinString0 = Str((Trigs >> 0) And 1)
        BinString1 = Str((Trigs >> 1) And 1)
        BinString2 = Str((Trigs >> 2) And 1)
        BinString3 = Str((Trigs >> 3) And 1)
        BinString4 = Str((Trigs >> 4) And 1)
        BinString5 = Str((Trigs >> 5) And 1)
        BinString6 = Str((Trigs >> 6) And 1)
        BinString7 = Str((Trigs >> 7) And 1)
        BinString8 = Str((TrigMask >> 0) And 1)
        BinString9 = Str((TrigMask >> 1) And 1)
        BinString10 = Str((TrigMask >> 2) And 1)
        BinString11 = Str((TrigMask >> 3) And 1)
        BinString12 = Str((TrigMask >> 4) And 1)
        BinString13 = Str((TrigMask >> 5) And 1)
        BinString14 = Str((TrigMask >> 6) And 1)
        BinString15 = Str((TrigMask >> 7) And 1)

        LogDataText(BinString0, BinString1, BinString2, BinString3, BinString4, BinString5, BinString6, BinString7, BinString8, BinString9, BinString10, BinString11, BinString12, BinString13, BinString14, BinString15, AnalogString1, AnalogString2)
        ' Registers 26 to 57 hold eight counters of four bytes each, most significant first: 26-29
        ' for PulseCount0 up to 54-57 for Frequency7. Bytes 0, 0, 1, 0 give 256.
        ChPtr = 26
        Form1.PulseCount0.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.PulseCount1.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.PulseCount2.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.PulseCount3.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.Frequency4.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.Frequency5.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.Frequency6.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ChPtr = ChPtr + 4
        Form1.Frequency7.Text = Str((ReadRXReg(ChPtr) << 24) + (ReadRXReg(ChPtr + 1) << 16) + (ReadRXReg(ChPtr + 2) << 8) + ReadRXReg(ChPtr + 3))
        ' Only one register is re-read per tick, so a full refresh takes 17 ticks. The text is
        ' rebuilt every tick from the cached values.
        If Form1.UpdateRegs.IsChecked Then
            Form1.FPGARegs.Content = ""
            If State = 0 Then
                OldRegA = ReadRXReg(0)
            End If
            If State = 1 Then
                OldRegB = ReadRXReg(1)
            End If
            If State = 2 Then
                OldRegC = ReadRXReg(2)
            End If
            If State = 3 Then
                OldRegD = ReadRXReg(3)
            End If
            If State = 4 Then
                OldRegE = ReadRXReg(4)
            End If
            If State = 5 Then
                OldRegF = ReadRXReg(5)
            End If
            If State = 6 Then
                OldRegG = ReadRXReg(6)
            End If
            If State = 7 Then
                OldRegH = ReadRXReg(7)
            End If
            If State = 8 Then
                OldRegI = ReadRXReg(8)
            End If
            If State = 9 Then
                OldRegJ = ReadRXReg(9)
            End If
            If State = 10 Then
                OldRegK = ReadRXReg(10)
            End If
            If State = 11 Then
                OldRegL = ReadRXReg(11)
            End If
            If State = 12 Then
                OldRegM = ReadRXReg(12)
            End If
            If State = 13 Then
                OldRegN = ReadRXReg(13)
            End If
            If State = 14 Then
                OldRegO = ReadRXReg(14)
            End If
            If State = 15 Then
                OldRegP = ReadRXReg(15)
            End If
            If State = 16 Then
                OldRegQ = ReadRXReg(16)
            End If
            ' Register 0 is decoded bit by bit: 1 error, 2 done or active, 4 triggered, 8 RAM
            ' empty, 16 RAM full, 128 Fake.
            Form1.FPGARegs.Content += "0 = 0x" & Hex(OldRegA)
            If OldRegA And 1 Then
                Form1.FPGARegs.Content += " CaptureError"
            End If
            If OldRegA And 2 Then
                Form1.FPGARegs.Content += " CaptureDone "
            Else
                Form1.FPGARegs.Content += " CaptureActive "
            End If
            If OldRegA And 4 Then
                Form1.FPGARegs.Content += " Triggered "
            Else
                Form1.FPGARegs.Content += " NotTriggered "
            End If
            If OldRegA And 8 Then
                Form1.FPGARegs.Content += " RAMEmpty "
            Else
                Form1.FPGARegs.Content += " RAMNotEmpty "
            End If
            If OldRegA And 16 Then
                Form1.FPGARegs.Content += " RAMFull "
            Else
                Form1.FPGARegs.Content += " RAMNotFull "
            End If
            If OldRegA And 128 Then
                Form1.FPGARegs.Content += " Fake"
            End If
            Form1.FPGARegs.Content += vbCrLf
            ' Register 16 bits: 1 capture on, 2 stop, 4 trigger now, 8 compression, 16 external
            ' clock. Acquire_Click writes these same values to register 0.
            Form1.FPGARegs.Content += "16" & " = 0x" & Hex(OldRegQ)
            If OldRegQ And 1 Then
                Form1.FPGARegs.Content += " CaptureOn"
            Else
                Form1.FPGARegs.Content += " CaptureNotOn "
            End If
            If OldRegQ And 2 Then
                Form1.FPGARegs.Content += " CaptureStop "
            Else
                Form1.FPGARegs.Content += " CaptureNotStop "
            End If
            If OldRegQ And 4 Then
                Form1.FPGARegs.Content += " TriggerNow "
            Else
                Form1.FPGARegs.Content += " TriggerNotNow "
            End If
            If OldRegQ And 8 Then
                Form1.FPGARegs.Content += " CompressionOn "
            Else
                Form1.FPGARegs.Content += " CompressionOff "
            End If
            If OldRegQ And 16 Then
                Form1.FPGARegs.Content += " ExtClock "
            Else
                Form1.FPGARegs.Content += " IntClock "
            End If
            Form1.FPGARegs.Content += vbCrLf
            Form1.FPGARegs.Content += "1 = 0x" & Hex(OldRegB)
            ' Registers 1 to 4 combine into one 32-bit value, most significant first; EndCapture
            ' reads the trigger position from the same registers.
            Form1.FPGARegs.Content += " " & "TriggerPosition = " & Str((OldRegB << 24) + (OldRegC << 16) + (OldRegD << 8) + (OldRegE))
            Form1.FPGARegs.Content += vbCrLf
            Form1.FPGARegs.Content += "2 = 0x" & Hex(OldRegC) & vbCrLf
            Form1.FPGARegs.Content += "3 = 0x" & Hex(OldRegD) & vbCrLf
            Form1.FPGARegs.Content += "4 = 0x" & Hex(OldRegE) & vbCrLf
            Form1.FPGARegs.Content += "5 = 0x" & Hex(OldRegF)
            ' Register 5 is shown as a percentage of 255: 128 gives Int(50.19) = 50.
            Form1.FPGARegs.Content += " " & "Full % = " & Str(Int(OldRegF / 255 * 100))
            Form1.FPGARegs.Content += vbCrLf

            Form1.FPGARegs.Content += "6 = 0x" & Hex(OldRegG)
            ' Registers 6 to 9 form a 32-bit count, which EndCapture also reads as TTrigger1.
            Form1.FPGARegs.Content += " " & "NumberOfSamples = " & Str((OldRegG << 24) + (OldRegH << 16) + (OldRegI << 8) + OldRegJ)
            Form1.FPGARegs.Content += vbCrLf

            Form1.FPGARegs.Content += "7 = 0x" & Hex(OldRegH) & vbCrLf
            Form1.FPGARegs.Content += "8 = 0x" & Hex(OldRegI) & vbCrLf
            Form1.FPGARegs.Content += "9 = 0x" & Hex(OldRegJ) & vbCrLf

            ' Labels A and D are hexadecimal register numbers 10 and 13. Head (10-12) and Tail
            ' (13-15) are 24-bit values.
            Form1.FPGARegs.Content += "A = 0x" & Hex(OldRegK)
            Form1.FPGARegs.Content += " Head = " & Str((OldRegK << 16) + (OldRegL << 8) + OldRegM)
            Form1.FPGARegs.Content += vbCrLf

            Form1.FPGARegs.Content += "D = 0x" & Hex(OldRegN)
            Form1.FPGARegs.Content += " Tail = " & Str((OldRegN << 16) + (OldRegO << 8) + OldRegP)
            Form1.FPGARegs.Content += vbCrLf

            Form1.FPGARegs.Foreground = Windows.Media.Brushes.Black
            State += 1
            ' Wraps after register 16, so registers 17 and above are never cached here.
            If State > 16 Then State = 0

        End If

    End Sub

    ''' <summary>
    ''' Capture status poll, started at a 10 ms interval by Acquire_Click. It stops the poll and
    ''' calls EndCapture once the capture is no longer running or the status call returns nonzero;
    ''' otherwise it updates the status text and progress bar.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim TickCount As Integer = GetTickCount()
        Static Timer1_Timeouts As Integer
        Dim SS As Integer
        Dim ET As Integer
        Dim G As Integer

        ' TimerExec is shared by Timers 1, 2, 3, 4, 5 and 10, so none of them runs while another
        ' is inside its body, including ticks dispatched by DoEvents.
        If TimerExec = True Then Exit Sub
        TimerExec = True

        ET = GetTickCount
        Timer1_Timeouts += 1

        If DemoMode = False Then
            ' For device type 9, status comes directly from register 0: bit value 4 means
            ' triggered, and bit value 2 means done, which maps to TRunning = 0. TFull takes the
            ' raw register 5 value.
            If SavedVariable.FenvaVikType = 9 Then
                Dim RegStatus As Byte = ReadRXReg(0)
                Dim Bit2 As Byte = (RegStatus And &H4) >> 2
                TTriggered = Bit2
                If (RegStatus And &H2) Then
                    TRunning = 0
                Else
                    TRunning = 1
                End If
                TFull = ReadRXReg(5)
                TStartP = 0
                TEndP = SavedVariable.NumberOfSamples
                ReturnVal = 0
            Else

            ReturnVal = CaptureStatus(TBreaks, TRunning, TTriggered, TStartP, TEndP, SavedVariable.TTrigger, TFull)

            End If
        Else
            ' In demo mode the capture is reported as finished and triggered, with the trigger
            ' placed at the scroll-bar percentage of the buffer; 50% of 16,777,216 samples gives
            ' 8,388,608.
            TBreaks = 0
            TRunning = 0
            TTriggered = 255
            TStartP = 0
            TEndP = SavedVariable.NumberOfSamples
            SavedVariable.TTrigger = Form1.TriggerPositionScroll.Value / 100 * SavedVariable.NumberOfSamples
            TFull = 100
        End If
        ET = GetTickCount() - ET


        G = GetGain()
        ' If GetGain returns anything other than 34 * 3 + 21, the program ends immediately through
        ' End, skipping all the cleanup below.
        If G <> 34 * 3 + 21 Then
            End
        End If
        If TTriggered Then
            ' A trigger has arrived, so the Auto-mode timeout in Timer6 is no longer needed.
            Timer6.Enabled = False
        End If
        If TRunning = 0 Then
            Timer1.Enabled = False
            ' TimerExec is cleared before each early exit; otherwise every guarded timer would
            ' stop running.
            EndCapture()
            TimerExec = False
            Exit Sub
        End If
        If ReturnVal Then
            Timer1.Enabled = False
            EndCapture()
            TimerExec = False
            Exit Sub
        End If
        TimeFlag = False
        If TTriggered = 0 Then
            If Form1.Status.Background.Equals(Windows.Media.Brushes.Transparent) Then
                Form1.Status.Background = Windows.Media.Brushes.Transparent
            Else
                Form1.Status.Background = Windows.Media.Brushes.Transparent
            End If
            Form1.Status.Content = "Waiting for Trigger"
        Else
            Form1.Status.Background = Windows.Media.Brushes.Transparent
            Form1.Status.Content = "Triggered - Storing Data"
        End If

        Form1.Progress.Value = TFull
        TimerExec = False
    End Sub

    ''' <summary>
    ''' Device presence poll. It does nothing while a capture runs. When not initialized, it
    ''' enumerates pods; when initialized, it compares the device count and may drop into demo mode.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim Devs As Integer
        Dim Dev As Integer
        Dim DevData(256) As Integer
        If TimerExec = True Then Exit Sub
        TimerExec = True
        If CaptureRunning Then
            TimerExec = False
            Exit Sub
        End If
        If InitializedFlag = True Then
            ShowedIt = False
            If Dev < (DeviceCount - 1) Then
                AcqRunning = False
                Timer4.Enabled = False
                If Form1.NormalMode.IsChecked And CaptureRunning Then
                    EndCapture()
                End If
                DemoMode = True
                SavedVariable.Captured = False
                DemoMode = True
                DeviceCount = Dev
                InitializedFlag = False
            Else
                DeviceCount = Dev
            End If
        Else
            Devs = EnumerateSXPods(DevData(0))
            ' A return of -1 shows the full-speed port message, and ShowedIt keeps it from
            ' repeating until the initialized branch clears the flag again.
            If Devs = -1 Then
                If ShowedIt = False Then
                    MsgBox("FenvaVik DX detected on a USB Full-Speed port.  It will only work on a USB 2.0 High Speed port.")
                End If
                ShowedIt = True
            End If
            ' When at least one pod is found, the old sample buffer is released before LAInit(0)
            ' sets the device up.
            If Devs > 0 Then
                DeleteBuffer(BigBuffer)
                LAInit(0)
            End If
        End If
        TimerExec = False
    End Sub

    ''' <summary>
    ''' One-shot timer: Acquire_Click enables it, and the first tick only disables it again.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        If TimerExec = True Then Exit Sub
        TimerExec = True
        Timer3.Enabled = False
        TimerExec = False
    End Sub

    Private Sub Timer10_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer10.Tick
        If TimerExec = True Then Exit Sub
        TimerExec = True
        ' GetTotalMemory(True) forces a collection before measuring. Dividing by 1,000,000 gives
        ' decimal megabytes, so 52,000,000 bytes shows as " 52M".
        Form1.TextBox1.Text = Str(GC.GetTotalMemory(True) / 1000000) & "M"
        TimerExec = False
    End Sub

    Private Sub TimerScrollScale_Tick(sender As Object, e As EventArgs) Handles TimerScrollScale.Tick
        If TimerScrollScaleValue <> 1 Then
            TimerScrollScaleValue -= 1
        End If

    End Sub

    ''' <summary>
    ''' Counts down once per tick and calls AddNavigationPoint only on the tick that reaches zero; a
    ''' countdown of 0 does nothing.
    ''' </summary>
    Private Sub TimerDisplayDetails_Tick(sender As Object, e As EventArgs) Handles TimerDisplayDetails.Tick
        If TimerDisplayDetailsCountdown <> 0 Then
            TimerDisplayDetailsCountdown -= 1

            If TimerDisplayDetailsCountdown = 0 Then
                AddNavigationPoint()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Repeat-capture loop for Capture Many: when acquisition is on, the device is initialized and
    ''' no capture is running, it starts the next capture through Acquire_Click.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer4.Tick

        If TimerExec = True Then Exit Sub
        TimerExec = True
        If AcqRunning = False Then
            TimerExec = False
            Exit Sub
        End If
        If InitializedFlag = False Then
            TimerExec = False
            Exit Sub
        End If

        If CaptureRunning = False Then
            ' Progress, ClearNext and ItWasDrawn are reset before each new capture so the next
            ' draw starts clean.
            WaveCounter += 1
            Timeouted = False
            Form1.Progress.Visibility = Windows.Visibility.Visible
            Form1.Progress.Value = 0
            ClearNext = True
            ItWasDrawn = False
            Acquire_Click()
            Form1.Command24.IsEnabled = True
            Form1.Command22.IsEnabled = True
        End If
        TimerExec = False
    End Sub

    ''' <summary>
    ''' Delayed start: after one interval it turns on the Timer4 loop and switches itself off.
    ''' </summary>
    Private Sub Timer5_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer5.Tick
        If TimerExec = True Then Exit Sub
        TimerExec = True
        Timer4.Enabled = True
        Timer5.Enabled = False
        TimerExec = False
    End Sub

    ''' <summary>
    ''' Auto-mode timeout, armed by Acquire_Click and disabled by Timer1 once triggered or by
    ''' EndCapture. It does not take the TimerExec guard.
    ''' </summary>
    Private Sub Timer6_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer6.Tick
        Timeouted = True
        Timer6.Enabled = False
        If CaptureRunning Then
            If DemoMode = False Then

                ' Writes 5 to register 0, which is bit 1 (capture on) plus bit 4 (trigger now) by
                ' the register 16 labels, then reads status so the next Timer1 tick sees the
                ' forced trigger.
                WriteRXReg(0, 5)
                ReturnVal = CaptureStatus(TBreaks, TRunning, TTriggered, TStartP, TEndP, SavedVariable.TTrigger, TFull)

            Else
                TBreaks = 0
                TRunning = 0
                TTriggered = 255
                TStartP = 0
                TEndP = SavedVariable.NumberOfSamples
                SavedVariable.TTrigger = Form1.TriggerPositionScroll.Value / 100 * SavedVariable.NumberOfSamples
                TFull = 100
            End If
            DontDraw = True
            DontDraw = False
        End If


    End Sub


    Private Sub Timer7_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer7.Tick
    End Sub

    Private Sub Timer8_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer8.Tick
        Dim A As Integer
        A = 1
    End Sub

    ''' <summary>
    ''' Makes sure the sample buffer matches the target size, and reallocates only when the size
    ''' changes.
    ''' </summary>
    Public Sub UpdateBuffer()
        ' The size is rounded up to a multiple of 65536 by adding 65535 and masking the low 16
        ' bits. 16,777,216 is already a multiple, so it stays 16,777,216.
        SavedVariable.NewNumberOfSamples = &H1000000
        SavedVariable.NewNumberOfSamples += 65536 - 1
        SavedVariable.NewNumberOfSamples = SavedVariable.NewNumberOfSamples And &HFFFF0000
        If SavedVariable.NumberOfSamples = SavedVariable.NewNumberOfSamples Then
            Exit Sub
        End If
        Form1.Status.Content = "Allocating Buffer"
        If BigBuffer Then
            DeleteBuffer(BigBuffer)
        End If
        ' If allocation fails, the previous size is restored and a buffer of that size is
        ' allocated again, so NumberOfSamples below always ends equal to NewNumberOfSamples.
        BigBuffer = MakeBuffer(CType(SavedVariable.NewNumberOfSamples, Integer))
        If BigBuffer = 0 Then
            SavedVariable.NewNumberOfSamples = SavedVariable.NumberOfSamples
            MsgBox("Could not allocate buffer that large.  Previous buffer size maintained")
            BigBuffer = MakeBuffer(CType(SavedVariable.NumberOfSamples, Integer))
            If BigBuffer = 0 Then
            End If
        End If
        Form1.Status.Content = "Ready"
        SavedVariable.NumberOfSamples = SavedVariable.NewNumberOfSamples
    End Sub

    ''' <summary>
    ''' Every PSoC wave routine writes the same layout to I2C device &amp;H1C: register 5 holds the
    ''' tick count, registers 1 to 4 hold ClockDiv most significant byte first, and registers 12
    ''' onward hold one table entry per tick.
    ''' </summary>
    Public Sub PSoCSquareWave(ByVal TicksPerCycle As Integer, ByVal ClockDiv As Long, ByVal MinVolts As Single, ByVal MaxVolts As Single)
        Dim X As Integer
        Dim MinVal As Double
        Dim MaxVal As Double
        ' Unlike the other wave routines, the square wave's high level is MaxVolts itself rather
        ' than MinVolts plus the range.
        MinVal = MinVolts * TickAt2V8 / 2.8
        MaxVal = MaxVolts * TickAt2V8 / 2.8
        WriteI2C(&H1C, 5, TicksPerCycle)
        WriteI2C(&H1C, 1, (ClockDiv >> 24) And 255)
        WriteI2C(&H1C, 2, (ClockDiv >> 16) And 255)
        WriteI2C(&H1C, 3, (ClockDiv >> 8) And 255)
        WriteI2C(&H1C, 4, (ClockDiv >> 0) And 255)
        ' With 8 ticks, entries 0 to 4 are written low and entries 4 to 7 high. Entry 4 is
        ' overwritten, so the table ends with four low and four high.
        For X = 0 To (TicksPerCycle / 2)
            WriteI2C(&H1C, 12 + X, MinVal)
        Next
        For X = TicksPerCycle / 2 To TicksPerCycle - 1
            WriteI2C(&H1C, 12 + X, MaxVal)
        Next
    End Sub

    Public Sub PSoCRampWave(ByVal TicksPerCycle As Integer, ByVal ClockDiv As Long, ByVal MinVolts As Single, ByVal MaxVolts As Single)
        Dim X As Integer
        Dim VoltRange As Single
        Dim MaxVal As Double
        Dim MinVal As Double
        'Wave voltage vs time looks like a sawtooth.
        'This function calculates the voltage at each point in the cycle and 
        'loads it into the PSoC
        VoltRange = MaxVolts - MinVolts
        ' MaxVal is the span and MinVal the offset, in DAC counts. The table values run from
        ' MinVal up toward MinVal + MaxVal.
        MaxVal = VoltRange * TickAt2V8 / 2.8
        MinVal = MinVolts * TickAt2V8 / 2.8

        WriteI2C(&H1C, 5, TicksPerCycle)
        WriteI2C(&H1C, 1, (ClockDiv >> 24) And 255)
        WriteI2C(&H1C, 2, (ClockDiv >> 16) And 255)
        WriteI2C(&H1C, 3, (ClockDiv >> 8) And 255)
        WriteI2C(&H1C, 4, (ClockDiv >> 0) And 255)
        ' From 0 V to 2.8 V with 4 ticks the table is 0, 43, 86 and 129; the full 172 is never
        ' reached because X stops at TicksPerCycle - 1.
        For X = 0 To TicksPerCycle - 1
            WriteI2C(&H1C, 12 + X, (X / TicksPerCycle * MaxVal + MinVal))
        Next
    End Sub

    Public Sub PSoCTriangleWave(ByVal TicksPerCycle As Integer, ByVal ClockDiv As Long, ByVal MinVolts As Single, ByVal MaxVolts As Single)
        ' X is Double here, so halves of an odd tick count keep their fraction in the division.
        Dim X As Double
        Dim VoltRange As Single
        Dim MaxVal As Double
        Dim MinVal As Double
        'This function calculates the voltage at each point in the cycle and 
        'loads it into the PSoC
        VoltRange = MaxVolts - MinVolts
        MaxVal = VoltRange * TickAt2V8 / 2.8
        MinVal = MinVolts * TickAt2V8 / 2.8

        WriteI2C(&H1C, 5, TicksPerCycle)
        WriteI2C(&H1C, 1, (ClockDiv >> 24) And 255)
        WriteI2C(&H1C, 2, (ClockDiv >> 16) And 255)
        WriteI2C(&H1C, 3, (ClockDiv >> 8) And 255)
        WriteI2C(&H1C, 4, (ClockDiv >> 0) And 255)
        ' The first loop rises from MinVal to the peak at the midpoint; the second falls from the
        ' peak, reaching MinVal + MaxVal * 2 / TicksPerCycle at the last tick. The midpoint entry
        ' is written twice with the same peak value.
        For X = 0 To TicksPerCycle / 2
            WriteI2C(&H1C, 12 + X, (X / (TicksPerCycle / 2) * MaxVal + MinVal))
        Next
        For X = TicksPerCycle / 2 To TicksPerCycle - 1
            WriteI2C(&H1C, 12 + X, ((TicksPerCycle - X) / (TicksPerCycle / 2) * MaxVal + MinVal))
        Next

    End Sub

    ''' <summary>
    ''' Sends a 32-bit mode to PSoC registers 6 to 9, most significant byte first.
    ''' </summary>
    Public Sub PSoCSetMode(ByVal Mode As Integer)
        WriteI2C(&H1C, 6, (Mode >> 24) And 255)
        WriteI2C(&H1C, 7, (Mode >> 16) And 255)
        WriteI2C(&H1C, 8, (Mode >> 8) And 255)
        WriteI2C(&H1C, 9, (Mode >> 0) And 255)
    End Sub

    Public Sub PSoCSineWave(ByVal TicksPerCycle As Integer, ByVal ClockDiv As Long, ByVal MinVolts As Single, ByVal MaxVolts As Single)
        Dim X As Integer
        Dim VoltRange As Single
        Dim MaxVal As Double
        Dim MinVal As Double
        'This function calculates the voltage at each point in the cycle and 
        'loads it into the PSoC
        VoltRange = MaxVolts - MinVolts
        MaxVal = VoltRange * TickAt2V8 / 2.8
        MinVal = MinVolts * TickAt2V8 / 2.8

        WriteI2C(&H1C, 5, TicksPerCycle)
        WriteI2C(&H1C, 1, (ClockDiv >> 24) And 255)
        WriteI2C(&H1C, 2, (ClockDiv >> 16) And 255)
        WriteI2C(&H1C, 3, (ClockDiv >> 8) And 255)
        WriteI2C(&H1C, 4, (ClockDiv >> 0) And 255)
        For X = 0 To TicksPerCycle - 1
            ' The sine is shifted into 0 to 1 before scaling: X = 0 gives the midpoint, X = T/4
            ' gives MinVal + MaxVal, and X = 3T/4 gives MinVal.
            WriteI2C(&H1C, 12 + X, (Math.Sin(Math.PI * 2 / TicksPerCycle * X) / 2 + 0.5) * MaxVal + MinVal)
        Next
    End Sub

    ''' <summary>
    ''' The DAC value is inverted about 2.0 V: a threshold of 1.4 gives 0.6 V, which is 0.6 * 172 /
    ''' 2.8 ≈ 36.86 counts, written to PSoC register 0. The threshold, slider and label are updated
    ''' only outside demo mode.
    ''' </summary>
    Public Sub SetLogicThreshold(ByVal Thresh As Single)
        Dim V As Single
        If DemoMode Then Exit Sub
        V = 2.0 - Thresh
        Dim Val As Double
        Val = V * TickAt2V8 / 2.8
        WriteI2C(&H1C, 0, Val)
        SavedVariable.DigitalLogicThreshold = Thresh
        Form1.DACSlider2.Value = Thresh
        Form1.DACLabel2.Content = Format(Thresh, "0.0")
    End Sub

    ''' <summary>
    ''' Start and stop toggle for a capture. When no capture is running, it prepares the buffer,
    ''' arms the trigger, programs the device and starts Timer1 polling; when one is running, it
    ''' stops the hardware and finishes through EndCapture.
    ''' </summary>
    Public Sub Acquire_Click()
        Dim I As Integer
        Dim BLen As ULong
        Dim Range As Integer
        Dim Error1 As Integer
        Dim Voltage1 As Integer
        Dim Mode As Integer = 0
        Dim StartSample As Integer
        Dim VoltsControl() As System.Windows.Controls.Slider
        Dim UpdateFreq As Single
        Dim UpdateFreqCount As Integer
        Dim X As Integer
        Dim ThisDifference As Integer
        Dim FilterBits As Byte

        Dim Rate As Byte

        LogTime("Start Acquire_Click")
        ProfileStart()

        ' Returns early when the button is disabled or a previous call is still inside this
        ' method; AcqClickRunning is set only after these checks.
        If Form1.Command22.IsEnabled = False Then
            Exit Sub
        End If

        If AcqClickRunning Then
            Exit Sub
        End If

        PSoCSetMode(0)
        PSoCSetMode(16)

        AcqClickRunning = True
        ClearNavigationPoints()

        ' When this check passes, pro features are turned on. When it fails, they are turned off,
        ' bus type 201 waves are hidden, and display and scaling settings are forced back to the
        ' values listed.
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then
            If SavedVariable.ProFeaturesEnabled = False Then
                SavedVariable.ProFeaturesEnabled = True
                ArrangeScreen()
            End If
        Else


            If SavedVariable.ProFeaturesEnabled Then
                SavedVariable.ProFeaturesEnabled = False
                For I = 0 To 31
                    If SavedVariable.BusType(I) = 201 Then
                        SavedVariable.WaveInUse(I) = False
                    End If
                Next
                ArrangeScreen()
            End If
            SavedConfig.NormalMode = True
            SavedConfig.TimestampsRelative = False
            SavedConfig.WideLines = False
            SavedConfig.Vectors = True
            SavedConfig.Persist = False
            SavedConfig.AnalogGridOn = False
            SavedConfig.DigitalGridOn = False
            SavedVariable.ShowAnnotation = False
            SavedVariable.CH1ScaleOffset = 0
            SavedVariable.CH2ScaleOffset = 0
            SavedVariable.CH1ScaleSlope = 1
            SavedVariable.CH2ScaleSlope = 1
            SavedVariable.CH1Units = "V"
            SavedVariable.CH2Units = "V"
            ArrangeScreen()
            DrawWaves()
        End If

        Timer3.Enabled = True
        ' Timer4 running means a Capture Many cycle, so the Stop label goes on that button;
        ' otherwise it goes on Capture Once.
        If CaptureRunning = False Then
            CaptureRunning = True
            If Timer4.Enabled Then
                Form1.Command24.Content = "Stop"
            Else
                Form1.Command22.Content = "Stop"
            End If


            WaitCursor()
            UpdateBuffer()
            NoWaitCursor()

            ' Cursor distances from the old trigger are stored so EndCapture can put the cursors
            ' back at the same offsets from the new trigger.
            OldTTrigger = SavedVariable.TTrigger
            OldX1Delta = SavedVariable.TTrigger - SavedVariable.TXCursor
            OldX2Delta = SavedVariable.TTrigger - SavedVariable.TOCursor

            Form1.Status.Background = Windows.Media.Brushes.Transparent

            Form1.Status.Content = "Waiting for Trigger"
            ' The start is placed at the opposite percentage of the buffer, plus one 64K block,
            ' rounded down to 64K, and kept at least 128K below the end. 16,777,216 samples at 50%
            ' gives 8,454,144.
            StartSample = SavedVariable.NumberOfSamples / 100 * (100 - Form1.TriggerPositionScroll.Value) + 65536
            StartSample = StartSample And &HFFFF0000
            If StartSample >= (SavedVariable.NumberOfSamples - 128 * 1024) Then
                StartSample = SavedVariable.NumberOfSamples - 128 * 1024
            End If

            If DemoMode = False Then

                Range = 3
                Error1 = 0
                Mode = 2
                ' Trigger settings 2 and 3 use channel 1 counts, 4 and 5 use channel 2, and 3 and
                ' 5 select Range 2. When several waves match, the last one read wins.
                For I = 0 To 31
                    If SavedVariable.WaveInUse(I) Then
                        If SavedVariable.TriggerSetting(I) = 3 Then
                            Range = 2
                            Error1 = 1
                            Mode = 0
                            VoltsControl = WaveVoltsOffsetControl
                            Voltage1 = CountGivenVolts(VoltsControl(I).Value, 1)
                        ElseIf SavedVariable.TriggerSetting(I) = 2 Then
                            Range = 1
                            Error1 = 1
                            Mode = 0
                            VoltsControl = WaveVoltsOffsetControl
                            Voltage1 = CountGivenVolts(VoltsControl(I).Value, 1)
                        ElseIf SavedVariable.TriggerSetting(I) = 5 Then
                            Range = 2
                            Error1 = 2
                            Mode = 0
                            VoltsControl = WaveVoltsOffsetControl
                            Voltage1 = CountGivenVolts(VoltsControl(I).Value, 2)
                        ElseIf SavedVariable.TriggerSetting(I) = 4 Then
                            Range = 1
                            Error1 = 2
                            Mode = 0
                            VoltsControl = WaveVoltsOffsetControl
                            Voltage1 = CountGivenVolts(VoltsControl(I).Value, 2)
                        End If
                    End If
                Next
                SavedVariable.TriggerUsed = -1
                If Form1.AutoMode.IsChecked Then
                    ' UpdateFreq is seconds per sample here. The timeout is 2.5 times the capture
                    ' duration in milliseconds, capped at 3000 and raised to at least 500. For
                    ' example, 1,000,000 samples at 1 MHz gives 2500 ms.
                    UpdateFreq = 1.0 / GetSampleRate(SavedVariable.Rate_Renamed)
                    Timer6.Enabled = False
                    Timeouted = False
                    X = SavedVariable.NumberOfSamplesToCapture * UpdateFreq * 1000 * 2.5
                    ' Comparing the Boolean result with -1 holds when X is under 3000, because
                    ' True converts to -1.
                    If X < 3 * 1000 = -1 Then
                        Timer6.Interval = SavedVariable.NumberOfSamplesToCapture * UpdateFreq * 1000 * 2.5
                    Else
                        Timer6.Interval = 3000
                    End If
                    If Timer6.Interval < 500 Then
                        Timer6.Interval = 500
                    End If
                    Timer6.Enabled = True
                Else
                    Timer6.Enabled = False
                End If


                Timeouted = False

                If SavedVariable.FenvaVikType = 7 Then
                    UpdateFreqCount = 1

                ElseIf SavedVariable.FenvaVikType = 1 Then
                    UpdateFreqCount = 1
                ElseIf SavedVariable.FenvaVikType = 2 Then
                    UpdateFreqCount = 1
                ElseIf SavedVariable.FenvaVikType = 3 Or SavedVariable.FenvaVikType = 4 Or SavedVariable.FenvaVikType = 5 Then
                    ' For types 3 to 5, flag 1 marks a digital wave on signals below 8, and flags
                    ' 1, 4 and 16 mark an analog wave using channel 1.
                    UpdateFreqCount = 0
                    For X = 0 To 31
                        If SavedVariable.WaveInUse(X) Then
                            If SavedVariable.BusType(X) = 0 Then
                                If SavedVariable.WaveSignals(X) < 8 Then
                                    UpdateFreqCount = UpdateFreqCount Or 1
                                End If
                            ElseIf SavedVariable.BusType(X) = 100 Then
                                If SavedVariable.WaveSignals(X) And 1 Then
                                    UpdateFreqCount = UpdateFreqCount Or 1 Or 4 Or 16
                                End If
                            End If
                        End If
                    Next

                ElseIf SavedVariable.FenvaVikType = 6 Then
                End If
                If SavedVariable.FenvaVikType = 9 Then
                    SetLogicThreshold(SavedVariable.DigitalLogicThreshold)
                    WriteRXReg(0, 2)


                    ' Registers 125 to 127 get the unused part of the 16M buffer in 64-sample
                    ' units, plus 5. Capturing 1,048,576 gives 15,728,640 >> 6 + 5 = 245,765.
                    BLen = 16 * 1024 * 1024 - SavedVariable.NumberOfSamplesToCapture
                    BLen = (BLen >> 6) + 5

                    Dim TPos As Integer
                    Dim XX As Integer
                    Dim J As Integer
                    WriteRXReg(125, (BLen >> 16) And 255)
                    WriteRXReg(126, (BLen >> 8) And 255)
                    WriteRXReg(127, (BLen >> 0) And 255)

                    UpdateFreq = GetSampleRate(SavedVariable.Rate_Renamed)
                    ' The pre-trigger length in 64-sample units goes into registers 1 to 3:
                    ' 1,048,576 >> 6 = 16,384, and at 50% that is 8,192.
                    BLen = SavedVariable.NumberOfSamplesToCapture
                    BLen = BLen >> 6
                    BLen = BLen * Form1.TriggerPositionScroll.Value / 100
                    WriteRXReg(1, (BLen >> 16) And 255)
                    WriteRXReg(2, (BLen >> 8) And 255)
                    WriteRXReg(3, (BLen >> 0) And 255)
                    UpdateFreq = GetSampleRate(SavedVariable.Rate_Renamed)
                    TPos = 0
                    ' The rates 200, 300 and 600 MHz use divider 0 with TPos 1, 2 or 3. Other
                    ' rates use 100 MHz / rate - 1, so 10 MHz gives 9. The divider goes to
                    ' registers 8 to 11.
                    If UpdateFreq = 200000000 Then
                        BLen = 0
                        TPos = 1
                    ElseIf UpdateFreq = 300000000 Then
                        BLen = 0
                        TPos = 2
                    ElseIf UpdateFreq = 600000000 Then
                        BLen = 0
                        TPos = 3
                    Else
                        BLen = Int(100000000.0 / UpdateFreq) - 1
                    End If
                    WriteRXReg(8, (BLen >> 24) And 255)
                    WriteRXReg(9, (BLen >> 16) And 255)
                    WriteRXReg(10, (BLen >> 8) And 255)
                    WriteRXReg(11, (BLen >> 0) And 255)
                    BLen = 0

                    ' Builds the enabled-channel mask from every in-use wave. Digital waves add
                    ' their listed signals, analog waves add whole bytes 2 or 3, and each bus type
                    ' adds the signal numbers it uses.
                    For XX = 0 To 31
                        If SavedVariable.WaveInUse(XX) Then
                            If SavedVariable.BusType(XX) = 0 Then
                                For J = 0 To 15
                                    If SavedVariable.SignalsInWave(XX, J) = True Then
                                        BLen = BLen Or (1 << J)
                                    End If
                                Next

                            ElseIf SavedVariable.BusType(XX) = 100 Then
                                If SavedVariable.WaveSignals(XX) And 1 Then
                                    BLen = BLen Or (&HFFL << (2 * 8))
                                End If
                                If SavedVariable.WaveSignals(XX) And 2 Then
                                    BLen = BLen Or (&HFFL << (3 * 8))
                                End If
                            ElseIf SavedVariable.BusType(XX) = 3 Then
                                BLen = BLen Or (1 << SavedVariable.SDASignal(XX))
                                BLen = BLen Or (1 << SavedVariable.SCLSignal(XX))
                            ElseIf SavedVariable.BusType(XX) = 6 Then
                                BLen = BLen Or (1 << SavedVariable.SSsignal(XX))
                                BLen = BLen Or (1 << SavedVariable.SCKsignal(XX))
                                BLen = BLen Or (1 << SavedVariable.MOSISignal(XX))
                                BLen = BLen Or (1 << SavedVariable.MISOSignal(XX))
                            ElseIf SavedVariable.BusType(XX) = 4 Then
                                BLen = BLen Or (1 << SavedVariable.TxAsyncSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.RxAsyncSignal(XX))

                            ElseIf SavedVariable.BusType(XX) = 1 Then
                                BLen = BLen Or (1 << SavedVariable.DPlusSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.DMinusSignal(XX))

                            ElseIf SavedVariable.BusType(XX) = 2 Then
                                BLen = BLen Or (1 << SavedVariable.CanSignal(XX))

                            ElseIf SavedVariable.BusType(XX) = 5 Then
                                BLen = BLen Or (1 << SavedVariable.OneWireSignal(XX))

                            ElseIf SavedVariable.BusType(XX) = 7 Then
                                BLen = BLen Or (1 << SavedVariable.ClkSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.DataSignal(XX))

                            ElseIf SavedVariable.BusType(XX) = 8 Then
                                BLen = BLen Or (1 << SavedVariable.I2SClkSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.I2SDataSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.I2SWordSelectSignal(XX))
                            ElseIf SavedVariable.BusType(XX) = 9 Then
                                BLen = BLen Or (1 << SavedVariable.SerialChannel(XX))
                                BLen = BLen Or (1 << SavedVariable.AlignChannel(XX))
                                BLen = BLen Or (1 << SavedVariable.ClockChannel(XX))
                            ElseIf SavedVariable.BusType(XX) = 10 Then
                                BLen = BLen Or (SavedVariable.Channels(XX))
                                BLen = BLen Or (1 << SavedVariable.ClockSignals(XX))
                            ElseIf SavedVariable.BusType(XX) = 11 Then
                                BLen = BLen Or (1 << SavedVariable.PS2DataSignal(XX))
                                BLen = BLen Or (1 << SavedVariable.PS2ClockSignals(XX))
                            End If
                        End If
                    Next
                    ' The 32-bit channel mask goes to registers 4 to 7, most significant byte
                    ' first.
                    WriteRXReg(4, (BLen >> 24) And 255)
                    WriteRXReg(5, (BLen >> 16) And 255)
                    WriteRXReg(6, (BLen >> 8) And 255)
                    WriteRXReg(7, (BLen >> 0) And 255)
                    RxControlPanel.SetTriggersNew()
                    ThisDifference = 0
                    If SavedVariable.ExternalClockingOn Then
                        ThisDifference = ThisDifference Or &H10
                    Else
                        ThisDifference = ThisDifference Or 0
                    End If
                    If SavedVariable.CompressionOn Then
                        ThisDifference = ThisDifference Or &H8
                    Else
                        ThisDifference = ThisDifference Or 0
                    End If
                    ' Register 117 gets the filter bits: 1 for HF reject, 2 for gate on, 4 for
                    ' gate high.
                    FilterBits = 0
                    If SavedVariable.HFReject Then
                        FilterBits = FilterBits Or 1
                    End If
                    If SavedVariable.GateOn Then
                        FilterBits = FilterBits Or 2
                    End If
                    If SavedVariable.GateHigh Then
                        FilterBits = FilterBits Or 4
                    End If
                    WriteRXReg(117, FilterBits)
                    ' Addition binds before Or, so this writes ((TPos << 6) + clock and
                    ' compression bits) with bit 1 set to start. At 300 MHz with compression on it
                    ' writes 128 + 8 + 1 = 137.
                    WriteRXReg(&H0, (TPos << 6) + ThisDifference Or &H1)
                    ThisDifference = ReadRXReg(0)
                End If


            Else
                DemoData16()


            End If
            Form1.Progress.Value = 0
            ' Timer1 polls at 10 ms from now until EndCapture disables it.
            Timer1.Interval = 10
            Timer1.Enabled = True
        Else

            Form1.Command24.Content = "Stopping..."
            Form1.Command22.Content = "Stopping..."

            ' CaptureRunning is cleared first so the Timer4 loop and the poll do not restart or
            ' finish the capture while it is being stopped.
            CaptureRunning = False
            Timer1.Enabled = False
            Dim CX As Integer = 0
            Dim CY As Byte

            If SavedVariable.ExternalClockingOn Then
                CX = CX Or &H10
            Else
                CX = CX Or 0
            End If
            If SavedVariable.CompressionOn Then
                CX = CX Or &H8
            Else
                CX = CX Or 0
            End If
            CY = ReadRXReg(0)
            Rate = ReadRXReg(5)


            ' Bit 2 (stop) is added to the same clock, compression and run bits. The 10 ms delay
            ' gives the device time before the data is read, and register 0 is cleared after
            ' EndCapture.
            WriteRXReg(0, CX Or &H2 Or &H1) ' stop you pig

            DelayMSNoBreak(10)

            CY = ReadRXReg(0)
            Rate = ReadRXReg(5)
            Dim State As Integer = 2

            EndCapture()
            Form1.Command24.Content = "Capture Many"
            Form1.Command22.Content = "Capture Once"
            WriteRXReg(0, 0)
        End If
        AcqClickRunning = False
        LogTime("End Acquire_Click")
    End Sub

    ''' <summary>
    ''' Finishes a capture. It stops the timers, adjusts the speed setting after broken captures,
    ''' reads and decompresses type 9 data, places the trigger, moves cursors and markers to match,
    ''' and redraws. CaptureRunning is cleared only after drawing.
    ''' </summary>
    Sub EndCapture()
        LogTime("Start EndCapture")
        Dim StartTime As Integer
        Dim StartSample As Long
        Dim TotalTime As Integer
        StartSample = SavedVariable.TStartingSample
        StartTime = GetTickCount()
        Timer6.Enabled = False
        Timer1.Enabled = False
        EndTBreaks = TBreaks
        If DemoMode Then
            Form1.Command22.Content = "Demo"
        Else
            Form1.Command22.Content = "Capture Once"

        End If
        Form1.Status.Background = Windows.Media.Brushes.Transparent
        Form1.Status.Content = "Ready"

        EndTBreaks = TBreaks
        ' Each broken capture adds 5 to BreakTries, and each clean one subtracts 1. Three breaks
        ' in a row take it 0, 5, 10, 15, and the fourth lowers SpeedScroll by one step and resets
        ' both counters; more than 10 total breaks does the same.
        If TBreaks Then
            TotalBreaks = TotalBreaks + 1

            If BreakTries >= 15 Or TotalBreaks > 10 Then
                If Form1.SpeedScroll.Value <> 0 Then
                    Form1.SpeedScroll.Value -= 1
                End If
                BreakTries = 0
                TotalBreaks = 0
            Else
                BreakTries += 5
            End If
        Else
            If BreakTries Then
                BreakTries -= 1

            End If
        End If
        StartTime = 51 - BreakTries
        StartTime = StartTime * 5
        Dim I As Integer
        Dim SS As Integer
        Dim BLen As Integer
        Dim PreFault As Boolean
        Dim W As Integer
        Dim TTrigger1, TTrigger2, TTrigger3 As UInteger
        Dim T0, T1, T2, T3 As UInteger
        Dim FirstSamplePointer As Long
        Dim FirstSampleCount As Single
        Dim NewFirstFirstSampleCount As Long
        Dim FirstFirstSampleCount As Single

        If DemoMode = False Then
            If SavedVariable.FenvaVikType = 9 Then
                LogTime("Start ReadRegs")
                Dim Reg7, Reg8, Reg9, Reg10 As UInteger
                Reg7 = ReadRXReg(6)
                Reg8 = ReadRXReg(7)
                Reg9 = ReadRXReg(8)
                Reg10 = ReadRXReg(9)
                ' TTrigger1 is built from registers 6 to 9, and the register trigger position from
                ' registers 1 to 4, both most significant byte first.
                TTrigger1 = (Reg7 << 24) + (Reg8 << 16) + (Reg9 << 8) + (Reg10 << 0)
                SavedVariable.TTrigger = (ReadRXReg(1) << 24) + (ReadRXReg(2) << 16) + (ReadRXReg(3) << 8) + (ReadRXReg(4) << 0)
                ReadRXReg(0)
                ReadRXReg(16)
                ReadRXReg(22) ' Head
                ReadRXReg(23)
                ReadRXReg(24) ' Tail
                ReadRXReg(25)
                LogTime("Start GetRXData")
                ' GetRXData returns a sample count, which is echoed to register 255 one byte at a
                ' time, most significant first. A count of 0 leads to one more register read and
                ' one more GetRXData.
                SS = GetRXData()
                LogTime("End GetRXData")
                WriteRXReg(255, (SS >> 24) And 255)
                WriteRXReg(255, (SS >> 16) And 255)
                WriteRXReg(255, (SS >> 8) And 255)
                WriteRXReg(255, (SS >> 0) And 255)

                If SS = 0 Then
                    FirstSamplePointer = &H123
                    Reg7 = ReadRXReg(6)
                    Reg8 = ReadRXReg(7)
                    Reg9 = ReadRXReg(8)
                    Reg10 = ReadRXReg(9)
                    ReadRXReg(0)
                    ReadRXReg(16)
                    ReadRXReg(22) ' Head
                    ReadRXReg(23)
                    ReadRXReg(24) ' Tail
                    ReadRXReg(25)

                    SS = GetRXData()
                    WriteRXReg(255, (SS >> 24) And 255)
                    WriteRXReg(255, (SS >> 16) And 255)
                    WriteRXReg(255, (SS >> 8) And 255)
                    WriteRXReg(255, (SS >> 0) And 255)
                ElseIf SS < TTrigger1 Then
                    FirstFirstSampleCount = &H123
                    SavedVariable.TTrigger = (SS - SavedVariable.TTrigger) + (TTrigger1 - SS)
                ElseIf SS > TTrigger1 Then
                    NewFirstFirstSampleCount = &H123
                    SavedVariable.TTrigger = (SS - SavedVariable.TTrigger) + (TTrigger1 - SS)
                Else
                    SavedVariable.TTrigger = (SS - SavedVariable.TTrigger)

                End If
                WriteRXReg(&H0, 0)
                LogTime("Start FlushData")
                W = FlushRXData()
                LogTime("End FlushData")
                PreFault = False
                ' PreFault is passed negated: True becomes 1 and False becomes 0.
                If SavedVariable.ExternalClockingOn Or SavedVariable.CompressionOn Then
                    PreFault = True

                End If
                LogTime("Start InitCompression")
                BLen = GetSampleRate(SavedVariable.Rate_Renamed)
                ' The same three overclock rates as in Acquire_Click select modes 1 to 3 for
                ' InitCompressionOverClock, whose result is the usable sample count.
                If BLen = 200000000 Then
                    SavedVariable.ActualNumberOfSamples = InitCompressionOverClock(-PreFault, 1, SS)
                ElseIf BLen = 300000000 Then
                    SavedVariable.ActualNumberOfSamples = InitCompressionOverClock(-PreFault, 2, SS)
                ElseIf BLen = 600000000 Then
                    SavedVariable.ActualNumberOfSamples = InitCompressionOverClock(-PreFault, 3, SS)
                Else
                    SavedVariable.ActualNumberOfSamples = InitCompression(-PreFault, SS)
                End If
                SavedVariable.TTrigger = FindTrigger() + 2
                LogTime("End InitCompression")
            Else
                StopCapture()
            End If
        End If
        ' From here on, both the hardware path and the demo path have data, and status is
        ' refreshed from CaptureStatus or the demo values.
        SavedVariable.Captured = True
        SavedVariable.TStartingSample = 0
        If DemoMode = False Then
            If SavedVariable.FenvaVikType = 9 Then
                ReturnVal = 0
            Else
                ReturnVal = CaptureStatus(TBreaks, TRunning, TTriggered, TStartP, TEndP, SavedVariable.TTrigger, TFull)
            End If
        Else
            TBreaks = 0
            TRunning = 0
            TTriggered = 255
            TStartP = 0
            TEndP = SavedVariable.NumberOfSamples
            SavedVariable.TTrigger = Form1.TriggerPositionScroll.Value / 100 * SavedVariable.NumberOfSamples
            TFull = 100
        End If
        If TStartP = 0 And TEndP = 0 And TTriggered = 1 Then
        ElseIf TStartP <> 0 Then
        End If


        ' Cursors keep their pre-capture distance from the trigger: with a delta of 100 and a new
        ' trigger of 5000, TXCursor becomes 4900.
        SavedVariable.TXCursor = SavedVariable.TTrigger - OldX1Delta
        SavedVariable.TOCursor = SavedVariable.TTrigger - OldX2Delta

        ' Regions with a nonzero start (0 to 9) and active markers (0 to 100) move by the same
        ' trigger shift; a shift from 1000 to 5000 moves each by 4000.
        For I = 0 To 9
            If SavedVariable.HWaveStart(I) Then
                SavedVariable.HWaveStart(I) = SavedVariable.TTrigger - OldTTrigger + SavedVariable.HWaveStart(I)
                SavedVariable.HWaveEnd(I) = SavedVariable.TTrigger - OldTTrigger + SavedVariable.HWaveEnd(I)
            End If
        Next
        For I = 0 To 100
            If SavedVariable.MarkerOn(I) Then
                SavedVariable.MarkerPosition(I) = SavedVariable.TTrigger - OldTTrigger + SavedVariable.MarkerPosition(I)
            End If
        Next
        CenterScreenAroundSample(SavedVariable.TTrigger - SavedVariable.TriggerOffset)
        LogTime("Start EvaluateBusses")
        EvaluateBusses()
        LogTime("End EvaluateBusses")

        Form1.Progress.Visibility = Windows.Visibility.Visible
        Form1.Progress.Value = 0

        ' The capture-time range and offset are copied so later drawing uses the settings that
        ' were in force during this capture, not the ones the user changes afterward.
        SavedVariable.VoltageCapturedRange_CH1 = SavedVariable.VoltageCaptureRange_CH1
        SavedVariable.VoltageCapturedRange_CH2 = SavedVariable.VoltageCaptureRange_CH2
        SavedVariable.VoltageCapturedOffset_CH1 = SavedVariable.VoltageCaptureOffset_CH1
        SavedVariable.VoltageCapturedOffset_CH2 = SavedVariable.VoltageCaptureOffset_CH2
        For I = 0 To 31
            If (SavedVariable.WaveInUse(I) And (SavedVariable.BusType(I) = 100)) Then
                WaveVoltsPerDivCH1Knob(I).SetSector(ScopeVoltsPerDivToSector(SavedVariable.ScopeVoltsPerDiv1))
                WaveVoltsPerDivCH2Knob(I).SetSector(ScopeVoltsPerDivToSector(SavedVariable.ScopeVoltsPerDiv2))
            End If
        Next I
        ClearNext = True

        LogTime("Start DrawWaves")
        DrawWaves()
        LogTime("End DrawWaves")
        CaptureRunning = False

        AddNavigationPoint()
        Timer1.Enabled = False
        Form1.Status.Background = Windows.Media.Brushes.Transparent ' Gets rid of the red on the initial press
        Form1.Status.Content = "Ready"
        ' Focus moves only for a single capture, not during the Timer4 repeat loop.
        If Timer4.Enabled = False Then
            VelvovexMoveFocus()
        End If
        Form1.Command24.IsEnabled = True
        Form1.Command22.IsEnabled = True
        LogTime("End EndCapture")

    End Sub

    ''' <summary>
    ''' Freezing the new brush makes it immutable, which WPF allows for faster rendering and use
    ''' across threads.
    ''' </summary>
    Sub PrintStatus(ByRef C As System.Windows.Media.Color, ByRef St As String)
        Form1.Status.Background = New System.Windows.Media.SolidColorBrush(C)
        Form1.Status.Background.Freeze()
        Form1.Status.Content = St
    End Sub

    ''' <summary>
    ''' Finds the fastest working rate by calling TestIt16 with each code in turn, from the 24 Msps
    ''' label down to 2 Msps. The first nonzero result becomes MaxRate; if all eight return 0,
    ''' MaxRate is 17. Demo mode sets 167 and skips the test.
    ''' </summary>
    Public Sub RunSpeedTest()
        If DemoMode Then
            MaxRate = 167
            SavedVariable.Rate_Renamed = 167
            Exit Sub
        End If
        PrintStatus(System.Windows.Media.Colors.Transparent, "Running Speed Test")
        ' DoEvents lets the status text repaint before each blocking test.
        System.Windows.Forms.Application.DoEvents()
        PrintStatus(System.Windows.Media.Colors.Transparent, "Running Speed Test")
        Form1.Status.Content = "24Msps..."
        System.Windows.Forms.Application.DoEvents()
        MaxRate = TestIt16(247)
        If MaxRate = 0 Then
            Form1.Status.Content = "16Msps..."
            System.Windows.Forms.Application.DoEvents()
            MaxRate = TestIt16(167)
            If MaxRate = 0 Then
                Form1.Status.Content = "12Msps..."
                System.Windows.Forms.Application.DoEvents()

                MaxRate = TestIt16(127)
                If MaxRate = 0 Then
                    Form1.Status.Content = "8Msps..."
                    System.Windows.Forms.Application.DoEvents()

                    MaxRate = TestIt16(87)
                    If MaxRate = 0 Then
                        Form1.Status.Content = "6Msps..."
                        System.Windows.Forms.Application.DoEvents()

                        MaxRate = TestIt16(67)
                        If MaxRate = 0 Then
                            Form1.Status.Content = "4Msps..."
                            System.Windows.Forms.Application.DoEvents()

                            MaxRate = TestIt16(47)
                            If MaxRate = 0 Then
                                Form1.Status.Content = "3Msps..."
                                System.Windows.Forms.Application.DoEvents()

                                MaxRate = TestIt16(37)
                                If MaxRate = 0 Then
                                    Form1.Status.Content = "2Msps..."
                                    System.Windows.Forms.Application.DoEvents()

                                    MaxRate = TestIt16(27)
                                    If MaxRate = 0 Then
                                        MaxRate = 17
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' MaxRate and the current rate are stored with SaveSetting under the Startup section, so
        ' they are kept for later runs.
        SaveSetting("usbeedxmso", "Startup", "MaxRate", Str(MaxRate))
        SaveSetting("usbeedxmso", "Startup", "Rate", Str(SavedVariable.Rate_Renamed))
        PrintStatus(System.Windows.Media.Colors.Transparent, "Finished")
    End Sub

End Module
