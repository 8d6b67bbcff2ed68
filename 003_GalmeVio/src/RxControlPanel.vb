' Moves settings for a digital pattern/PWM generator, an analog generator, channel scaling and
' triggers between the Form1 controls, the SavedVariable store and registers written through
' WriteRXReg. CopyDigitalSigGenGUIToGlobals reads the digital generator controls into
' SavedVariable. SetupSigGenDigital goes the other way: it repaints those controls from
' SavedVariable, then packs the same values into register writes. InitRXControlPanelFromGlobals
' rebuilds the panel by running SetScales, SetupSigGenAnalog and SetupSigGenDigital in that order.
' SetSimpleTrigger fills the trigger flags from the wave list, and SetTriggersNew packs those
' flags into registers. Several entry points return until ControlsInitialized is set, and both
' generator setups stop before their hardware calls in DemoMode.
Imports System.Windows
Imports System.Windows.Media

Module RxControlPanel
    ''' <summary>
    ''' Samples per waveform cycle from the last FindClosestFrequency or SetupSigGenAnalog call. It
    ''' is shared module state, so whichever of the two ran last decides the value.
    ''' </summary>
    Public BestSamplesPerCycle As Integer
    ''' <summary>
    ''' Clock count per sample, written by the same two methods as BestSamplesPerCycle. It is a Long
    ''' because FindClosestFrequency accepts values up to 4e9.
    ''' </summary>
    Public BestClksPerSample As Long

    Public Sub CopyDigitalSigGenGUIToGlobals()
        ' Val returns 0 for text that does not start with a number, so empty or junk input ends up
        ' at the clamp of 1 on the next line.
        SavedVariable.DDGenFrequency = Val(Form1.DSigGenSampleFrequency.Text)
        If SavedVariable.DDGenFrequency < 1 Then SavedVariable.DDGenFrequency = 1

        ' Every channel starts as code 4, the code the Low buttons map to. A channel with no
        ' button checked therefore stays at 4.
        For n As Integer = 0 To 7
            SavedVariable.DigitalWaveType(n) = 4
        Next

        ' The checks run in group order SigGen (0), PWM (2), High (1), Low (4), Trigger_Out (3).
        ' If more than one button for a channel reads checked, the later group wins, so
        ' Trigger_Out has the highest priority.
        If Form1.SigGen0.IsChecked Then SavedVariable.DigitalWaveType(0) = 0
        If Form1.SigGen1.IsChecked Then SavedVariable.DigitalWaveType(1) = 0
        If Form1.SigGen2.IsChecked Then SavedVariable.DigitalWaveType(2) = 0
        If Form1.SigGen3.IsChecked Then SavedVariable.DigitalWaveType(3) = 0
        If Form1.SigGen4.IsChecked Then SavedVariable.DigitalWaveType(4) = 0
        If Form1.SigGen5.IsChecked Then SavedVariable.DigitalWaveType(5) = 0
        If Form1.SigGen6.IsChecked Then SavedVariable.DigitalWaveType(6) = 0
        If Form1.SigGen7.IsChecked Then SavedVariable.DigitalWaveType(7) = 0
        If Form1.PWM0.IsChecked Then SavedVariable.DigitalWaveType(0) = 2
        If Form1.PWM1.IsChecked Then SavedVariable.DigitalWaveType(1) = 2
        If Form1.PWM2.IsChecked Then SavedVariable.DigitalWaveType(2) = 2
        If Form1.PWM3.IsChecked Then SavedVariable.DigitalWaveType(3) = 2
        If Form1.PWM4.IsChecked Then SavedVariable.DigitalWaveType(4) = 2
        If Form1.PWM5.IsChecked Then SavedVariable.DigitalWaveType(5) = 2
        If Form1.PWM6.IsChecked Then SavedVariable.DigitalWaveType(6) = 2
        If Form1.PWM7.IsChecked Then SavedVariable.DigitalWaveType(7) = 2
        If Form1.High0.IsChecked Then SavedVariable.DigitalWaveType(0) = 1
        If Form1.High1.IsChecked Then SavedVariable.DigitalWaveType(1) = 1
        If Form1.High2.IsChecked Then SavedVariable.DigitalWaveType(2) = 1
        If Form1.High3.IsChecked Then SavedVariable.DigitalWaveType(3) = 1
        If Form1.High4.IsChecked Then SavedVariable.DigitalWaveType(4) = 1
        If Form1.High5.IsChecked Then SavedVariable.DigitalWaveType(5) = 1
        If Form1.High6.IsChecked Then SavedVariable.DigitalWaveType(6) = 1
        If Form1.High7.IsChecked Then SavedVariable.DigitalWaveType(7) = 1
        If Form1.Low0.IsChecked Then SavedVariable.DigitalWaveType(0) = 4
        If Form1.Low1.IsChecked Then SavedVariable.DigitalWaveType(1) = 4
        If Form1.Low2.IsChecked Then SavedVariable.DigitalWaveType(2) = 4
        If Form1.Low3.IsChecked Then SavedVariable.DigitalWaveType(3) = 4
        If Form1.Low4.IsChecked Then SavedVariable.DigitalWaveType(4) = 4
        If Form1.Low5.IsChecked Then SavedVariable.DigitalWaveType(5) = 4
        If Form1.Low6.IsChecked Then SavedVariable.DigitalWaveType(6) = 4
        If Form1.Low7.IsChecked Then SavedVariable.DigitalWaveType(7) = 4
        If Form1.Trigger_Out0.IsChecked Then SavedVariable.DigitalWaveType(0) = 3
        If Form1.Trigger_Out1.IsChecked Then SavedVariable.DigitalWaveType(1) = 3
        If Form1.Trigger_Out2.IsChecked Then SavedVariable.DigitalWaveType(2) = 3
        If Form1.Trigger_Out3.IsChecked Then SavedVariable.DigitalWaveType(3) = 3
        If Form1.Trigger_Out4.IsChecked Then SavedVariable.DigitalWaveType(4) = 3
        If Form1.Trigger_Out5.IsChecked Then SavedVariable.DigitalWaveType(5) = 3
        If Form1.Trigger_Out6.IsChecked Then SavedVariable.DigitalWaveType(6) = 3
        If Form1.Trigger_Out7.IsChecked Then SavedVariable.DigitalWaveType(7) = 3

        ' PWM frequencies and duties are stored exactly as parsed, with no clamping here.
        ' SetupSigGenDigital later replaces a zero frequency with 1 before it divides.
        SavedVariable.DGenPWMFreq(0) = Val(Form1.Freq0.Text)
        SavedVariable.DGenPWMFreq(1) = Val(Form1.Freq1.Text)
        SavedVariable.DGenPWMFreq(2) = Val(Form1.Freq2.Text)
        SavedVariable.DGenPWMFreq(3) = Val(Form1.Freq3.Text)
        SavedVariable.DGenPWMFreq(4) = Val(Form1.Freq4.Text)
        SavedVariable.DGenPWMFreq(5) = Val(Form1.Freq5.Text)
        SavedVariable.DGenPWMFreq(6) = Val(Form1.Freq6.Text)
        SavedVariable.DGenPWMFreq(7) = Val(Form1.Freq7.Text)
        SavedVariable.DGenPWMDuty(0) = Val(Form1.Duty0.Text)
        SavedVariable.DGenPWMDuty(1) = Val(Form1.Duty1.Text)
        SavedVariable.DGenPWMDuty(2) = Val(Form1.Duty2.Text)
        SavedVariable.DGenPWMDuty(3) = Val(Form1.Duty3.Text)
        SavedVariable.DGenPWMDuty(4) = Val(Form1.Duty4.Text)
        SavedVariable.DGenPWMDuty(5) = Val(Form1.Duty5.Text)
        SavedVariable.DGenPWMDuty(6) = Val(Form1.Duty6.Text)
        SavedVariable.DGenPWMDuty(7) = Val(Form1.Duty7.Text)

    End Sub

    ''' <summary>
    ''' Register 98 gets 5 when CountOn is checked and 4 otherwise, so only bit 0 changes between
    ''' the two states.
    ''' </summary>
    Public Sub ProcessPulseCountButtons()
        If Not ControlsInitialized Then Exit Sub
        If (Form1.CountOn.IsChecked) Then
            WriteRXReg(98, 5)
        Else
            WriteRXReg(98, 4)
        End If

    End Sub

    ''' <summary>
    ''' Pushes the saved digital generator state into Form1, then, unless in DemoMode, into
    ''' registers. The order is channel modes, pattern length, pattern bytes, sample clock divider,
    ''' control byte, and then the eight PWM dividers and duties.
    ''' </summary>
    Public Sub SetupSigGenDigital()
        Dim FreqCounter As Single
        Dim PWM0 As Single
        Dim PWM1 As Single
        Dim PWM2 As Single
        Dim PWM3 As Single
        Dim PWM4 As Single
        Dim PWM5 As Single
        Dim PWM6 As Single
        Dim PWM7 As Single
        Dim n As Integer
        ' Five one-byte masks, with bit n set for channel n in exactly one of them according to
        ' its wave type code.
        Dim SigGen As Byte = &H0
        Dim Hi As Byte = &H0
        Dim Lo As Byte = &H0
        Dim PWM As Byte = &H0
        Dim TrigOut As Byte = &H0
        ' ClkReg is not given an initial value, so as a local Byte it starts at 0 and gains only
        ' the flag bits ORed in below.
        Dim ClkReg As Byte

        If (ControlsInitialized = False) Then Exit Sub


        ' Long file names are cut to their last 20 characters behind "...". For example, a
        ' 30-character path shows "..." followed by its final 20 characters.
        If (SavedVariable.DGenFilename.Length > 20) Then
            Form1.SigGenFilename.Content = "..." & Right(SavedVariable.DGenFilename, 20)
        Else
            Form1.SigGenFilename.Content = SavedVariable.DGenFilename
        End If

        Form1.GenerateDigitalNumberOfSamples.Content = "Samples Loaded: " & Str(SavedVariable.DGenCustomLength)
        ' The "############0" format prints a whole number with no group separators. A fraction is
        ' rounded away for display only.
        Form1.DSigGenSampleFrequency.Text = Format(SavedVariable.DDGenFrequency, "############0")


        If (SavedVariable.DGenLoop = True) Then
            Form1.LoopCheckbox.IsChecked = True
        Else
            Form1.LoopCheckbox.IsChecked = False
        End If

        If (SavedVariable.DGenWaitT = True) Then
            Form1.WaitTCheckbox.IsChecked = True
        Else
            Form1.WaitTCheckbox.IsChecked = False
        End If

        If (SavedVariable.DGenTRise = True) Then
            Form1.TRiseCheckbox.IsChecked = True
        Else
            Form1.TRiseCheckbox.IsChecked = False
        End If


        ' This only sets the matching button to checked and never unchecks the others, so the form
        ' relies on its buttons to clear each other.
        If (SavedVariable.DigitalWaveType(0) = 0) Then Form1.SigGen0.IsChecked = True
        If (SavedVariable.DigitalWaveType(1) = 0) Then Form1.SigGen1.IsChecked = True
        If (SavedVariable.DigitalWaveType(2) = 0) Then Form1.SigGen2.IsChecked = True
        If (SavedVariable.DigitalWaveType(3) = 0) Then Form1.SigGen3.IsChecked = True
        If (SavedVariable.DigitalWaveType(4) = 0) Then Form1.SigGen4.IsChecked = True
        If (SavedVariable.DigitalWaveType(5) = 0) Then Form1.SigGen5.IsChecked = True
        If (SavedVariable.DigitalWaveType(6) = 0) Then Form1.SigGen6.IsChecked = True
        If (SavedVariable.DigitalWaveType(7) = 0) Then Form1.SigGen7.IsChecked = True
        If (SavedVariable.DigitalWaveType(0) = 2) Then Form1.PWM0.IsChecked = True
        If (SavedVariable.DigitalWaveType(1) = 2) Then Form1.PWM1.IsChecked = True
        If (SavedVariable.DigitalWaveType(2) = 2) Then Form1.PWM2.IsChecked = True
        If (SavedVariable.DigitalWaveType(3) = 2) Then Form1.PWM3.IsChecked = True
        If (SavedVariable.DigitalWaveType(4) = 2) Then Form1.PWM4.IsChecked = True
        If (SavedVariable.DigitalWaveType(5) = 2) Then Form1.PWM5.IsChecked = True
        If (SavedVariable.DigitalWaveType(6) = 2) Then Form1.PWM6.IsChecked = True
        If (SavedVariable.DigitalWaveType(7) = 2) Then Form1.PWM7.IsChecked = True
        If (SavedVariable.DigitalWaveType(0) = 1) Then Form1.High0.IsChecked = True
        If (SavedVariable.DigitalWaveType(1) = 1) Then Form1.High1.IsChecked = True
        If (SavedVariable.DigitalWaveType(2) = 1) Then Form1.High2.IsChecked = True
        If (SavedVariable.DigitalWaveType(3) = 1) Then Form1.High3.IsChecked = True
        If (SavedVariable.DigitalWaveType(4) = 1) Then Form1.High4.IsChecked = True
        If (SavedVariable.DigitalWaveType(5) = 1) Then Form1.High5.IsChecked = True
        If (SavedVariable.DigitalWaveType(6) = 1) Then Form1.High6.IsChecked = True
        If (SavedVariable.DigitalWaveType(7) = 1) Then Form1.High7.IsChecked = True
        If (SavedVariable.DigitalWaveType(0) = 4) Then Form1.Low0.IsChecked = True
        If (SavedVariable.DigitalWaveType(1) = 4) Then Form1.Low1.IsChecked = True
        If (SavedVariable.DigitalWaveType(2) = 4) Then Form1.Low2.IsChecked = True
        If (SavedVariable.DigitalWaveType(3) = 4) Then Form1.Low3.IsChecked = True
        If (SavedVariable.DigitalWaveType(4) = 4) Then Form1.Low4.IsChecked = True
        If (SavedVariable.DigitalWaveType(5) = 4) Then Form1.Low5.IsChecked = True
        If (SavedVariable.DigitalWaveType(6) = 4) Then Form1.Low6.IsChecked = True
        If (SavedVariable.DigitalWaveType(7) = 4) Then Form1.Low7.IsChecked = True
        If (SavedVariable.DigitalWaveType(0) = 3) Then Form1.Trigger_Out0.IsChecked = True
        If (SavedVariable.DigitalWaveType(1) = 3) Then Form1.Trigger_Out1.IsChecked = True
        If (SavedVariable.DigitalWaveType(2) = 3) Then Form1.Trigger_Out2.IsChecked = True
        If (SavedVariable.DigitalWaveType(3) = 3) Then Form1.Trigger_Out3.IsChecked = True
        If (SavedVariable.DigitalWaveType(4) = 3) Then Form1.Trigger_Out4.IsChecked = True
        If (SavedVariable.DigitalWaveType(5) = 3) Then Form1.Trigger_Out5.IsChecked = True
        If (SavedVariable.DigitalWaveType(6) = 3) Then Form1.Trigger_Out6.IsChecked = True
        If (SavedVariable.DigitalWaveType(7) = 3) Then Form1.Trigger_Out7.IsChecked = True

        ' A text box is rewritten only when its parsed value differs from the saved one, which
        ' keeps the user's own spelling of an equal number. Str adds a leading space for
        ' non-negative numbers.
        If (SavedVariable.DGenPWMFreq(0) <> Val(Form1.Freq0.Text)) Then Form1.Freq0.Text = Str(SavedVariable.DGenPWMFreq(0))
        If (SavedVariable.DGenPWMFreq(1) <> Val(Form1.Freq1.Text)) Then Form1.Freq1.Text = Str(SavedVariable.DGenPWMFreq(1))
        If (SavedVariable.DGenPWMFreq(2) <> Val(Form1.Freq2.Text)) Then Form1.Freq2.Text = Str(SavedVariable.DGenPWMFreq(2))
        If (SavedVariable.DGenPWMFreq(3) <> Val(Form1.Freq3.Text)) Then Form1.Freq3.Text = Str(SavedVariable.DGenPWMFreq(3))
        If (SavedVariable.DGenPWMFreq(4) <> Val(Form1.Freq4.Text)) Then Form1.Freq4.Text = Str(SavedVariable.DGenPWMFreq(4))
        If (SavedVariable.DGenPWMFreq(5) <> Val(Form1.Freq5.Text)) Then Form1.Freq5.Text = Str(SavedVariable.DGenPWMFreq(5))
        If (SavedVariable.DGenPWMFreq(6) <> Val(Form1.Freq6.Text)) Then Form1.Freq6.Text = Str(SavedVariable.DGenPWMFreq(6))
        If (SavedVariable.DGenPWMFreq(7) <> Val(Form1.Freq7.Text)) Then Form1.Freq7.Text = Str(SavedVariable.DGenPWMFreq(7))
        ' These eight checks repeat the block above with the same condition. After the first pass
        ' every box already matches, so none of them rewrites anything.
        If (SavedVariable.DGenPWMFreq(0) <> Val(Form1.Freq0.Text)) Then Form1.Freq0.Text = Str(SavedVariable.DGenPWMFreq(0))
        If (SavedVariable.DGenPWMFreq(1) <> Val(Form1.Freq1.Text)) Then Form1.Freq1.Text = Str(SavedVariable.DGenPWMFreq(1))
        If (SavedVariable.DGenPWMFreq(2) <> Val(Form1.Freq2.Text)) Then Form1.Freq2.Text = Str(SavedVariable.DGenPWMFreq(2))
        If (SavedVariable.DGenPWMFreq(3) <> Val(Form1.Freq3.Text)) Then Form1.Freq3.Text = Str(SavedVariable.DGenPWMFreq(3))
        If (SavedVariable.DGenPWMFreq(4) <> Val(Form1.Freq4.Text)) Then Form1.Freq4.Text = Str(SavedVariable.DGenPWMFreq(4))
        If (SavedVariable.DGenPWMFreq(5) <> Val(Form1.Freq5.Text)) Then Form1.Freq5.Text = Str(SavedVariable.DGenPWMFreq(5))
        If (SavedVariable.DGenPWMFreq(6) <> Val(Form1.Freq6.Text)) Then Form1.Freq6.Text = Str(SavedVariable.DGenPWMFreq(6))
        If (SavedVariable.DGenPWMFreq(7) <> Val(Form1.Freq7.Text)) Then Form1.Freq7.Text = Str(SavedVariable.DGenPWMFreq(7))

        ' The sliders take the stored duty values directly, in the same units
        ' CopyDigitalSigGenGUIToGlobals read from the Duty text boxes.
        Form1.DutySlider0.Value = SavedVariable.DGenPWMDuty(0)
        Form1.DutySlider1.Value = SavedVariable.DGenPWMDuty(1)
        Form1.DutySlider2.Value = SavedVariable.DGenPWMDuty(2)
        Form1.DutySlider3.Value = SavedVariable.DGenPWMDuty(3)
        Form1.DutySlider4.Value = SavedVariable.DGenPWMDuty(4)
        Form1.DutySlider5.Value = SavedVariable.DGenPWMDuty(5)
        Form1.DutySlider6.Value = SavedVariable.DGenPWMDuty(6)
        Form1.DutySlider7.Value = SavedVariable.DGenPWMDuty(7)

        If SavedVariable.DigitalGeneratorOn Then
            Form1.GenerateDigitalOnLED.Fill = Brushes.LimeGreen
            Form1.GenerateDigitalOnButton.Content = "On"
        Else
            Form1.GenerateDigitalOnLED.Fill = Brushes.Red
            Form1.GenerateDigitalOnButton.Content = "Off"
        End If

        ' Each code sets one bit per channel. For example, channel 0 Low and channel 3 PWM give Lo
        ' = &H01 and PWM = &H08. A code outside 0 to 4 leaves the channel's bit clear in all five
        ' masks.
        For n = 0 To 7
            If (SavedVariable.DigitalWaveType(n) = 4) Then
                Lo = Lo Or (1 << n)
            ElseIf (SavedVariable.DigitalWaveType(n) = 1) Then
                Hi = Hi Or (1 << n)
            ElseIf (SavedVariable.DigitalWaveType(n) = 2) Then
                PWM = PWM Or (1 << n)
            ElseIf (SavedVariable.DigitalWaveType(n) = 3) Then
                TrigOut = TrigOut Or (1 << n)
            ElseIf (SavedVariable.DigitalWaveType(n) = 0) Then
                SigGen = SigGen Or (1 << n)
            End If
        Next

        ' In DemoMode the form is fully updated, but no register is written and the wait cursor is
        ' never shown.
        If DemoMode Then Exit Sub

        WaitCursor()
        WriteRXReg(61, TrigOut)
        WriteRXReg(62, Hi)
        WriteRXReg(63, Lo)
        WriteRXReg(64, PWM)
        WriteRXReg(65, SigGen)

        ' The value written is the pattern length minus 2, split high byte then low byte. A length
        ' of 1002 gives 1000 = &H03E8, so register 91 gets 3 and register 92 gets 232.
        WriteRXReg(91, ((SavedVariable.DGenCustomLength - 2) >> 8) And &HFF)
        WriteRXReg(92, ((SavedVariable.DGenCustomLength - 2) >> 0) And &HFF)

        ' Registers 93 and 94 are cleared before any pattern byte is streamed through register 95.
        WriteRXReg(93, 0)
        WriteRXReg(94, 0)


        ' Pattern bytes are sent only once per pattern, and only while the generator is on. If the
        ' generator is off, the flag stays False, so the upload happens on a later call after the
        ' generator is switched on.
        If (DidWeAlreadyLoadThisPattern = False) Then
            If SavedVariable.DigitalGeneratorOn Then
                Form1.Progress.Visibility = Windows.Visibility.Visible
                Form1.Status.Content = "Loading Digital Generator"
                WaitCursor()
                Form1.Progress.Value = 0
                ' The loop runs n = 0 to length-2 and sends DGenCustomData(1) through
                ' DGenCustomData(length-1), so element 0 is never sent. Math.Max(1, ...) keeps the
                ' progress division from being by zero when the length is 2.
                For n = 0 To (SavedVariable.DGenCustomLength - 2)
                    WriteRXReg(95, SavedVariable.DGenCustomData(n + 1) And &HFF)
                    Form1.Progress.Value = n / Math.Max(1, SavedVariable.DGenCustomLength - 2) * 100
                    ' DoEvent is called once every 1000 bytes (n = 0, 1000, 2000, ...) rather than
                    ' on each write.
                    If (((n Mod 1000) = 0)) Then DoEvent()
                Next
                NoWaitCursor()
                Form1.Status.Content = ""
                DidWeAlreadyLoadThisPattern = True
            End If
        End If

        ' This clamp guards the division below, because DDGenFrequency may have been set without
        ' going through CopyDigitalSigGenGUIToGlobals.
        If SavedVariable.DDGenFrequency < 1 Then SavedVariable.DDGenFrequency = 1
        ' The divider is 100000000 / DDGenFrequency - 1. A frequency of 1000000 gives 99, so
        ' registers 115, 116 and 96 get 0 and register 97 gets 99.
        FreqCounter = (100000000 / SavedVariable.DDGenFrequency) - 1

        ' The 32-bit divider is spread over registers 115 and 116 for the top two bytes and 96 and
        ' 97 for the low two. CLng rounds the Single to the nearest whole number.
        WriteRXReg(115, (CLng(FreqCounter) >> 24) And &HFF)
        WriteRXReg(116, (CLng(FreqCounter) >> 16) And &HFF)
        WriteRXReg(96, (CLng(FreqCounter) >> 8) And &HFF)
        WriteRXReg(97, (CLng(FreqCounter) >> 0) And &HFF)

        If (SavedVariable.DigitalGeneratorOn = True) Then
            ' The control bits are &H8 generator on, &H20 DGenClkRise, &H4 DGenTRise, &H10
            ' DGenLoop, &H2 DGenWaitT and &H1 DGenExtClock. For example, on plus loop gives &H18.
            ClkReg = ClkReg Or &H8
        End If

        If SavedVariable.DGenClkRise Then
            ClkReg = ClkReg Or &H20
        End If


        If (SavedVariable.DGenTRise = True) Then
            ClkReg = ClkReg Or &H4
        End If

        If (SavedVariable.DGenLoop = True) Then
            ClkReg = ClkReg Or &H10
        End If

        If (SavedVariable.DGenWaitT = True) Then
            ClkReg = ClkReg Or &H2
        End If

        If (SavedVariable.DGenExtClock = True) Then
            ClkReg = ClkReg Or &H1
        End If

        WriteRXReg(90, 0) 'reset the state machine first
        WriteRXReg(90, ClkReg)


        ' A zero frequency is replaced with 1 in SavedVariable itself before the division, so the
        ' change persists.
        If (SavedVariable.DGenPWMFreq(0) = 0) Then SavedVariable.DGenPWMFreq(0) = 1
        ' Divider = 100000000 / (freq * 256) - 1. For a frequency of 1000 this is 389.625, which
        ' CLng makes 390 = &H186: registers 99 and 100 get 0, 66 gets 1 and 67 gets 134.
        PWM0 = 100000000 / (SavedVariable.DGenPWMFreq(0) * 256) - 1
        WriteRXReg(99, (CLng(PWM0) >> 24) And &HFF)
        WriteRXReg(100, (CLng(PWM0) >> 16) And &HFF)
        WriteRXReg(66, (CLng(PWM0) >> 8) And &HFF)
        WriteRXReg(67, (CLng(PWM0) >> 0) And &HFF)
        ' Duty is scaled from 0 to 100 onto 0 to 255. A duty of 50 gives 127.5, which is passed to
        ' WriteRXReg as is.
        WriteRXReg(82, (SavedVariable.DGenPWMDuty(0) * 255.0) / 100)

        ' Channels 1 to 7 repeat the same steps. Each channel's high divider bytes go to registers
        ' 101 to 114 in pairs, its low bytes to registers 68 to 81 in pairs, and its duty to
        ' registers 83 to 89.
        If (SavedVariable.DGenPWMFreq(1) = 0) Then SavedVariable.DGenPWMFreq(1) = 1
        PWM1 = 100000000 / (SavedVariable.DGenPWMFreq(1) * 256) - 1
        WriteRXReg(101, (CLng(PWM1) >> 24) And &HFF)
        WriteRXReg(102, (CLng(PWM1) >> 16) And &HFF)
        WriteRXReg(68, (CLng(PWM1) >> 8) And &HFF)
        WriteRXReg(69, (CLng(PWM1) >> 0) And &HFF)
        WriteRXReg(83, (SavedVariable.DGenPWMDuty(1) * 255.0) / 100)


        If (SavedVariable.DGenPWMFreq(2) = 0) Then SavedVariable.DGenPWMFreq(2) = 1
        PWM2 = 100000000 / (SavedVariable.DGenPWMFreq(2) * 256) - 1
        WriteRXReg(103, (CLng(PWM2) >> 24) And &HFF)
        WriteRXReg(104, (CLng(PWM2) >> 16) And &HFF)
        WriteRXReg(70, (CLng(PWM2) >> 8) And &HFF)
        WriteRXReg(71, (CLng(PWM2) >> 0) And &HFF)
        WriteRXReg(84, (SavedVariable.DGenPWMDuty(2) * 255.0) / 100)

        If (SavedVariable.DGenPWMFreq(3) = 0) Then SavedVariable.DGenPWMFreq(3) = 1
        PWM3 = 100000000 / (SavedVariable.DGenPWMFreq(3) * 256) - 1
        WriteRXReg(105, (CLng(PWM3) >> 24) And &HFF)
        WriteRXReg(106, (CLng(PWM3) >> 16) And &HFF)
        WriteRXReg(72, (CLng(PWM3) >> 8) And &HFF)
        WriteRXReg(73, (CLng(PWM3) >> 0) And &HFF)
        WriteRXReg(85, (SavedVariable.DGenPWMDuty(3) * 255.0) / 100)

        If (SavedVariable.DGenPWMFreq(4) = 0) Then SavedVariable.DGenPWMFreq(4) = 1
        PWM4 = 100000000 / (SavedVariable.DGenPWMFreq(4) * 256) - 1
        WriteRXReg(107, (CLng(PWM4) >> 24) And &HFF)
        WriteRXReg(108, (CLng(PWM4) >> 16) And &HFF)
        WriteRXReg(74, (CLng(PWM4) >> 8) And &HFF)
        WriteRXReg(75, (CLng(PWM4) >> 0) And &HFF)
        WriteRXReg(86, (SavedVariable.DGenPWMDuty(4) * 255.0) / 100)

        If (SavedVariable.DGenPWMFreq(5) = 0) Then SavedVariable.DGenPWMFreq(5) = 1
        PWM5 = 100000000 / (SavedVariable.DGenPWMFreq(5) * 256) - 1
        WriteRXReg(109, (CLng(PWM5) >> 24) And &HFF)
        WriteRXReg(110, (CLng(PWM5) >> 16) And &HFF)
        WriteRXReg(76, (CLng(PWM5) >> 8) And &HFF)
        WriteRXReg(77, (CLng(PWM5) >> 0) And &HFF)
        WriteRXReg(87, (SavedVariable.DGenPWMDuty(5) * 255.0) / 100)

        If (SavedVariable.DGenPWMFreq(6) = 0) Then SavedVariable.DGenPWMFreq(6) = 1
        PWM6 = 100000000 / (SavedVariable.DGenPWMFreq(6) * 256) - 1
        WriteRXReg(111, (CLng(PWM6) >> 24) And &HFF)
        WriteRXReg(112, (CLng(PWM6) >> 16) And &HFF)
        WriteRXReg(78, (CLng(PWM6) >> 8) And &HFF)
        WriteRXReg(79, (CLng(PWM6) >> 0) And &HFF)
        WriteRXReg(88, (SavedVariable.DGenPWMDuty(6) * 255.0) / 100)

        If (SavedVariable.DGenPWMFreq(7) = 0) Then SavedVariable.DGenPWMFreq(7) = 1
        PWM7 = 100000000 / (SavedVariable.DGenPWMFreq(7) * 256) - 1
        WriteRXReg(113, (CLng(PWM7) >> 24) And &HFF)
        WriteRXReg(114, (CLng(PWM7) >> 16) And &HFF)
        WriteRXReg(80, (CLng(PWM7) >> 8) And &HFF)
        WriteRXReg(81, (CLng(PWM7) >> 0) And &HFF)
        WriteRXReg(89, (SavedVariable.DGenPWMDuty(7) * 255.0) / 100)

        ' This closes the WaitCursor opened before the register writes, which runs only on the
        ' non-demo path.
        NoWaitCursor()

    End Sub

    ''' <summary>
    ''' Returns the nearest rate that 66000000 can be divided into with 128 samples per cycle and a
    ''' whole clock count per sample. It also stores that split in the two module fields.
    ''' </summary>
    Public Function FindClosestFrequency(Freq As Single) As Single
        Dim clks As Long
        ' m_diff starts far above any possible error, so the first accepted candidate always
        ' replaces it.
        Dim m_diff As Single = 10000000000.0!
        ' This BestMatch value and the 128/32768 defaults below are what the function returns when
        ' no candidate passes the range checks.
        Dim BestMatch As Single = 15.735626
        Dim idealVal As Single
        Dim possible As Long
        Dim samples As Integer

        BestSamplesPerCycle = 128
        BestClksPerSample = 32768
        ' Freq must be non-zero: zero makes idealVal infinite, and converting that to Long throws
        ' an OverflowException.
        idealVal = 66000000.0 / Freq
        ' The loop makes a single pass with samples = 128.
        For samples = 128 To 128 Step -1
            ' For Freq = 1000, idealVal is 66000 and clks = 515.625, which rounds to 516. Then
            ' possible = 66048, and BestMatch is about 999.27.
            clks = idealVal / samples
            ' Clock counts above 4e9 or below 10 are skipped, which leaves the default result in
            ' place.
            If clks > 4000000000.0 Then Continue For
            If clks < 10 Then Continue For
            possible = samples * clks
            If Math.Abs(possible - idealVal) < m_diff Then m_diff = Math.Abs(possible - idealVal) : BestSamplesPerCycle = samples : BestClksPerSample = clks : BestMatch = 66000000.0 / possible
        Next
        Return BestMatch
    End Function

    ''' <summary>
    ''' Rebuilds the panel from SavedVariable: first the expander state, then scaling, then the
    ''' analog generator and last the digital generator. Each of those three also writes to the
    ''' hardware unless it is guarded.
    ''' </summary>
    Public Sub InitRXControlPanelFromGlobals()
        If (ControlsInitialized = False) Then Exit Sub

        If SavedVariable.USBeeRXControlPanelExpanded Then
            Form1.USBeeRXExpander.IsExpanded = True
        Else
            Form1.USBeeRXExpander.IsExpanded = False
        End If

        SetScales()
        SetupSigGenAnalog()
        SetupSigGenDigital()

    End Sub

    ''' <summary>
    ''' Shows the saved analog wave settings on Form1 and, unless in DemoMode, starts the matching
    ''' wave through the PSoC routines. Unlike the other setup methods, it has no
    ''' ControlsInitialized guard.
    ''' </summary>
    Public Sub SetupSigGenAnalog()
        Dim BestFreq As Single
        Dim HzControl As Double
        ' Wave codes: 0 sine, 1 square, 2 ramp, 3 triangle, 4 DC. The same codes pick the radio
        ' button, the preview image and the routine called below.
        If SavedVariable.AnalogWaveType = 4 Then Form1.DCRadioButton.IsChecked = True
        If SavedVariable.AnalogWaveType = 2 Then Form1.RampRadioButton.IsChecked = True
        If SavedVariable.AnalogWaveType = 0 Then Form1.SineRadioButton1.IsChecked = True
        If SavedVariable.AnalogWaveType = 1 Then Form1.SquareRadioButton.IsChecked = True
        If SavedVariable.AnalogWaveType = 3 Then Form1.TriangleRadioButton1.IsChecked = True

        ' All previews are hidden first, so at most one image stays visible. An unknown code shows
        ' no image.
        Form1.DCImage1.Visibility = Visibility.Hidden
        Form1.SineImage.Visibility = Visibility.Hidden
        Form1.TriangleImage.Visibility = Visibility.Hidden
        Form1.SquareImage.Visibility = Visibility.Hidden
        Form1.RampImage.Visibility = Visibility.Hidden
        If SavedVariable.AnalogWaveType = 0 Then Form1.SineImage.Visibility = Visibility.Visible
        If SavedVariable.AnalogWaveType = 4 Then Form1.DCImage1.Visibility = Visibility.Visible
        If SavedVariable.AnalogWaveType = 3 Then Form1.TriangleImage.Visibility = Visibility.Visible
        If SavedVariable.AnalogWaveType = 1 Then Form1.SquareImage.Visibility = Visibility.Visible
        If SavedVariable.AnalogWaveType = 2 Then Form1.RampImage.Visibility = Visibility.Visible


        ' Below 60, AGenFrequency is used directly as the clock count with 32 samples. A value of
        ' 10 gives BestFreq = 22000000 / 11 / 32 = 62500.
        If SavedVariable.AGenFrequency < 60 Then

            BestSamplesPerCycle = 32
            BestClksPerSample = SavedVariable.AGenFrequency
            BestFreq = 22000000.0 / (BestClksPerSample + 1) / (BestSamplesPerCycle)
        Else
            BestSamplesPerCycle = 128
            ' From 60 up, 128 samples are used. A value of 1000 gives CLng(250.25 - 1) = 249, so
            ' BestFreq = 22000000 / 250 / 128 = 687.5, which AFreq shows as "687.50Hz".
            BestClksPerSample = CLng(((SavedVariable.AGenFrequency + 1) / 4) - 1)
            BestFreq = 22000000.0 / (BestClksPerSample + 1) / (BestSamplesPerCycle)
        End If


        Form1.AFreq.Text = GetFreqStr(BestFreq)
        ' The slider works on a log10 scale, so 1000 puts it at 3.
        HzControl = Math.Log10(CDbl(SavedVariable.AGenFrequency))
        Form1.AFreqSlider.Value = HzControl


        Form1.AMaxSlider.Value = SavedVariable.AGenMaxVolts
        Form1.AMax.Text = Format(SavedVariable.AGenMaxVolts, "0.0") + "V"

        Form1.AMinSlider.Value = SavedVariable.AGenMinVolts
        Form1.AMin.Text = Format(SavedVariable.AGenMinVolts, "0.0") + "V"

        If SavedVariable.AnalogGeneratorOn Then
            Form1.ALED.Fill = Brushes.LimeGreen
            Form1.AnalogGenerateButton.Content = "On"
            Dim Clks As Single
            ' The sample and clock counts are passed as Single values to match the PSoC routine
            ' parameters.
            Dim WaveLoaded As Single = BestSamplesPerCycle
            Clks = BestClksPerSample
            ' In DemoMode only the indicator and button text change, and no wave routine is
            ' called.
            If DemoMode Then Exit Sub

            If (SavedVariable.AnalogWaveType = 0) Then
                PSoCSineWave(WaveLoaded, Clks, SavedVariable.AGenMinVolts, SavedVariable.AGenMaxVolts)
            ElseIf (SavedVariable.AnalogWaveType = 1) Then
                PSoCSquareWave(WaveLoaded, Clks, SavedVariable.AGenMinVolts, SavedVariable.AGenMaxVolts)
            ElseIf (SavedVariable.AnalogWaveType = 2) Then
                PSoCRampWave(WaveLoaded, Clks, SavedVariable.AGenMinVolts, SavedVariable.AGenMaxVolts)
            ElseIf (SavedVariable.AnalogWaveType = 3) Then
                PSoCTriangleWave(WaveLoaded, Clks, SavedVariable.AGenMinVolts, SavedVariable.AGenMaxVolts)
            ElseIf (SavedVariable.AnalogWaveType = 4) Then
                ' For DC, a square wave with both levels at AGenMinVolts gives a constant output
                ' at that level.
                PSoCSquareWave(WaveLoaded, Clks, SavedVariable.AGenMinVolts, SavedVariable.AGenMinVolts)
            Else
                PSoCSquareWave(WaveLoaded, Clks, 0, 0)
            End If


        Else
            Form1.ALED.Fill = Brushes.Red
            Form1.AnalogGenerateButton.Content = "Off"
            If DemoMode Then Exit Sub


            ' When the generator is off, a square wave with both levels at 0 is loaded, using 128
            ' samples and a clock count of 256.
            PSoCSquareWave(256 >> 1, 256, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Shows the probe factor, units, offset and scale of both channels, then refreshes the voltage
    ''' marker labels and redraws the waves.
    ''' </summary>
    Public Sub SetScales()
        If (ControlsInitialized = False) Then Exit Sub
        ' Any probe factor other than 10 selects the X1 button.
        If SavedVariable.CH1ProbeX = 10 Then
            Form1.CH1X10.IsChecked = True
        Else
            Form1.CH1X1.IsChecked = True
        End If

        If SavedVariable.CH2ProbeX = 10 Then
            Form1.CH2X10.IsChecked = True
        Else
            Form1.CH2X1.IsChecked = True
        End If

        Form1.CH1Units.Text = SavedVariable.CH1Units
        Form1.CH2Units.Text = SavedVariable.CH2Units

        ' As in SetupSigGenDigital, a text box is rewritten only when its parsed value differs,
        ' and Trim drops the leading space that Str adds.
        If (Val(Form1.CH1Offset.Text) <> SavedVariable.CH1ScaleOffset) Then Form1.CH1Offset.Text = Trim(Str(SavedVariable.CH1ScaleOffset))
        If (Val(Form1.CH2Offset.Text) <> SavedVariable.CH2ScaleOffset) Then Form1.CH2Offset.Text = Trim(Str(SavedVariable.CH2ScaleOffset))
        If (Val(Form1.CH1Scale.Text) <> SavedVariable.CH1ScaleSlope) Then Form1.CH1Scale.Text = Trim(Str(SavedVariable.CH1ScaleSlope))
        If (Val(Form1.CH2Scale.Text) <> SavedVariable.CH2ScaleSlope) Then Form1.CH2Scale.Text = Trim(Str(SavedVariable.CH2ScaleSlope))

        ' In X10 mode only the label text reads ±60V. AnalogChannelValue still gets -6, 0 and 6 in
        ' both modes.
        If Form1.CH1X1.IsChecked = True Then
            Form1.CH1M6Vis.Content = "-6V = " & AnalogChannelValue(-6, 1)
            Form1.CH10Vis.Content = "  0V = " & AnalogChannelValue(0, 1)
            Form1.CH16Vis.Content = "+6V = " & AnalogChannelValue(6, 1)
        Else
            Form1.CH1M6Vis.Content = "-60V = " & AnalogChannelValue(-6, 1)
            Form1.CH10Vis.Content = "  0V = " & AnalogChannelValue(0, 1)
            Form1.CH16Vis.Content = "+60V = " & AnalogChannelValue(6, 1)
        End If


        If Form1.CH2X1.IsChecked = True Then
            Form1.CH2M6Vis.Content = "-6V = " & AnalogChannelValue(-6, 2)
            Form1.CH20Vis.Content = "  0V = " & AnalogChannelValue(0, 2)
            Form1.CH26Vis.Content = "+6V = " & AnalogChannelValue(6, 2)
        Else
            Form1.CH2M6Vis.Content = "-60V = " & AnalogChannelValue(-6, 2)
            Form1.CH20Vis.Content = "  0V = " & AnalogChannelValue(0, 2)
            Form1.CH26Vis.Content = "+60V = " & AnalogChannelValue(6, 2)
        End If

        ' DrawWaves runs last so the redraw sees the probe and scale controls already updated.
        DrawWaves()

    End Sub

    ''' <summary>
    ''' Formats a frequency with two decimals and a Hz, kHz, MHz or GHz suffix. Each bound is
    ''' inclusive: 1000 gives "1000.00Hz" and 1500 gives "1.50kHz".
    ''' </summary>
    Public Function GetFreqStr(tfreq As Single) As String
        Dim sfreq As Single
        Dim tstr As String
        Dim x As Single
        x = tfreq
        ' Math.Abs picks the range, so negative values get the same suffix with a minus sign.
        If Math.Abs(tfreq) <= 1000.0! Then
            sfreq = (x)
            tstr = Format(sfreq, "##0.00") & "Hz"
        Else
            If Math.Abs(x) <= 1000000.0! Then
                sfreq = x / 1000.0!
                tstr = Format(sfreq, "##0.00") & "kHz"
            Else
                If Math.Abs(x) <= 1000000000.0! Then
                    sfreq = x / 1000000.0!
                    tstr = Format(sfreq, "##0.00") & "MHz"
                Else
                    sfreq = x / 1000000000.0!
                    tstr = Format(sfreq, "##0.00") & "GHz"
                End If
            End If
        End If
        Return tstr
    End Function

    ''' <summary>
    ''' Formats a value with one decimal and an SI prefix from n up to G, and no suffix for
    ''' magnitudes from 1 to 1000. For example, 0.5 gives "500.0m", 2500 gives "2.5k" and 0 gives
    ''' "0.0n".
    ''' </summary>
    Public Function GetLevelStr(tfreq As Single) As String
        Dim sfreq As Single
        Dim tstr As String
        Dim x As Single
        x = tfreq
        ' The first two limits are Double literals, so the Single argument is widened before it is
        ' compared against them.
        If Math.Abs(tfreq) <= 0.000001 Then
            sfreq = x * 1000000000.0!
            tstr = Format(sfreq, "##0.0") & "n"
        Else
            If Math.Abs(tfreq) <= 0.001 Then
                sfreq = x * 1000000.0!
                tstr = Format(sfreq, "##0.0") & "u"
            Else
                If Math.Abs(tfreq) <= 1.0! Then
                    sfreq = x * 1000.0!
                    tstr = Format(sfreq, "##0.0") & "m"
                Else
                    If Math.Abs(tfreq) <= 1000.0! Then
                        sfreq = x
                        tstr = Format(sfreq, "##0.0")
                    Else
                        If Math.Abs(x) <= 1000000.0! Then
                            sfreq = x / 1000.0!
                            tstr = Format(sfreq, "##0.0") & "k"
                        Else
                            If Math.Abs(x) <= 1000000000.0! Then
                                sfreq = x / 1000000.0!
                                tstr = Format(sfreq, "##0.0") & "M"
                            Else
                                sfreq = x / 1000000000.0!
                                tstr = Format(sfreq, "##0.0") & "G"
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return tstr
    End Function

    ''' <summary>
    ''' Rebuilds the X trigger from the per-wave trigger settings. It clears the combination flags
    ''' and every X sub-trigger flag, then scans the 32 wave slots.
    ''' </summary>
    Public Sub SetSimpleTrigger()
        SavedVariable.TrigXEnabled = False
        SavedVariable.TrigYEnabled = False
        SavedVariable.TrigXorYEnabled = False
        SavedVariable.TrigXandYEnabled = False
        SavedVariable.TrigXthenYEnabled = False
        SavedVariable.TrigYthenXEnabled = False
        SavedVariable.TrigX_DigitalEdgeEnabled = False
        SavedVariable.TrigX_AnalogEdgeEnabled = False
        SavedVariable.TrigX_QualifyDigitalEnabled = False
        SavedVariable.TrigX_QualifyAnalogEnabled = False
        SavedVariable.TrigX_QualifyTimeEnabled = False
        SavedVariable.TrigX_InvertDigitalQualifierEnabled = False
        SavedVariable.TrigX_InvertAnalogQualifierEnabled = False
        SavedVariable.TrigX_InvertTimeQualifierEnabled = False

        For n As Integer = 0 To 31
            ' Only slots in use whose BusType is 0 or 100 are considered.
            If (SavedVariable.WaveInUse(n) = False) Then
                Continue For

            End If
            If ((SavedVariable.BusType(n) = 0) Or (SavedVariable.BusType(n) = 100)) Then
                ' Settings 2 and 3 select analog channel 1, rising or falling. Settings 4 and 5
                ' select channel 2. All four take GlobalTriggerLevel, and the scan continues, so a
                ' later slot can overwrite them.
                If (SavedVariable.TriggerSetting(n) = 2) Then
                    SavedVariable.TrigX_AnalogEdgeEnabled = True
                    SavedVariable.TrigX_AnalogEdgeChannel = 1
                    SavedVariable.TrigX_AnalogEdgeRising = 1
                    SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
                ElseIf (SavedVariable.TriggerSetting(n) = 3) Then
                    SavedVariable.TrigX_AnalogEdgeEnabled = True
                    SavedVariable.TrigX_AnalogEdgeChannel = 1
                    SavedVariable.TrigX_AnalogEdgeRising = 0
                    SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
                ElseIf (SavedVariable.TriggerSetting(n) = 4) Then
                    SavedVariable.TrigX_AnalogEdgeEnabled = True
                    SavedVariable.TrigX_AnalogEdgeChannel = 2
                    SavedVariable.TrigX_AnalogEdgeRising = 1
                    SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
                ElseIf (SavedVariable.TriggerSetting(n) = 5) Then
                    SavedVariable.TrigX_AnalogEdgeEnabled = True
                    SavedVariable.TrigX_AnalogEdgeChannel = 2
                    SavedVariable.TrigX_AnalogEdgeRising = 0
                    SavedVariable.TrigX_AnalogTriggerLevel = GlobalTriggerLevel
                ElseIf (SavedVariable.TriggerSetting(n) = 0) Then
                    ' Settings 0 and 1 choose a digital edge on the slot's signal and end the
                    ' scan. A digital trigger therefore stops the search, while an analog one set
                    ' earlier stays enabled alongside it.
                    SavedVariable.TrigX_DigitalEdgeEnabled = True
                    SavedVariable.TrigX_DigitalEdgeChannel = SavedVariable.WaveSignals(n)
                    SavedVariable.TrigX_DigitalEdgeRising = 1
                    Exit For
                ElseIf (SavedVariable.TriggerSetting(n) = 1) Then
                    SavedVariable.TrigX_DigitalEdgeEnabled = True
                    SavedVariable.TrigX_DigitalEdgeChannel = SavedVariable.WaveSignals(n)
                    SavedVariable.TrigX_DigitalEdgeRising = 0
                    Exit For


                End If
            End If
        Next

        ' The X trigger is always enabled at the end, even when no slot matched and every
        ' sub-trigger flag is still False.
        SavedVariable.TrigXEnabled = True

    End Sub

    ''' <summary>
    ''' Packs the trigger flags in SavedVariable into registers: register 12 holds the combination,
    ''' then the X block, then the Y block.
    ''' </summary>
    Public Sub SetTriggersNew()
        Dim XQualFrom As Integer
        Dim XQualTo As Integer
        Dim XTimeStart As Integer
        Dim XTimeEnd As Integer
        Dim YQualFrom As Integer
        Dim YQualTo As Integer
        Dim YTimeStart As Integer
        Dim YTimeEnd As Integer
        Dim Cmd As Integer
        Cmd = 0
        ' Bits &H1 to &H20 in register 12 are X, Y, X or Y, X and Y, X then Y, and Y then X.
        If SavedVariable.TrigXEnabled Then Cmd = Cmd Or &H1
        If SavedVariable.TrigYEnabled Then Cmd = Cmd Or &H2
        If SavedVariable.TrigXorYEnabled Then Cmd = Cmd Or (&H4)
        If SavedVariable.TrigXandYEnabled Then Cmd = Cmd Or (&H8)
        If SavedVariable.TrigXthenYEnabled Then Cmd = Cmd Or (&H10)
        If SavedVariable.TrigYthenXEnabled Then Cmd = Cmd Or (&H20)

        WriteRXReg(12, Cmd)

        Cmd = 0
        ' In register 13, bits 0 to 4 enable the digital edge, analog edge, digital qualifier,
        ' analog qualifier and time qualifier. Bits 5 to 7 invert the three qualifiers.
        If SavedVariable.TrigX_DigitalEdgeEnabled Then Cmd = Cmd Or &H1
        If SavedVariable.TrigX_AnalogEdgeEnabled Then Cmd = Cmd Or &H2
        If SavedVariable.TrigX_QualifyDigitalEnabled Then Cmd = Cmd Or &H4
        If (SavedVariable.TrigX_QualifyAnalogEnabled) Then Cmd = Cmd Or &H8
        If (SavedVariable.TrigX_QualifyTimeEnabled) Then Cmd = Cmd Or &H10
        If (SavedVariable.TrigX_InvertDigitalQualifierEnabled) Then Cmd = Cmd Or &H20
        If SavedVariable.TrigX_InvertAnalogQualifierEnabled Then Cmd = Cmd Or &H40
        If SavedVariable.TrigX_InvertTimeQualifierEnabled Then Cmd = Cmd Or &H80
        WriteRXReg(13, Cmd)

        'digital edgeX
        Cmd = 0
        ' The channel number takes the low bits and bit 7 marks a rising edge, so channel 5 rising
        ' gives &H85. Any nonzero Rising value counts as True.
        Cmd = SavedVariable.TrigX_DigitalEdgeChannel
        If (SavedVariable.TrigX_DigitalEdgeRising) Then Cmd = Cmd Or &H80
        WriteRXReg(14, Cmd)

        'analog edge
        Cmd = 0
        ' Analog channels are numbered from 1 in SavedVariable but from 0 in the register, so
        ' channel 2 rising gives &H81.
        Cmd = SavedVariable.TrigX_AnalogEdgeChannel - 1
        If (SavedVariable.TrigX_AnalogEdgeRising) Then Cmd = Cmd Or &H80
        WriteRXReg(15, Cmd And &HFF)

        'qualifier channel
        WriteRXReg(26, SavedVariable.TrigX_AnalogQualifierChannel - 0)

        'qualifier from
        WriteRXReg(27, SavedVariable.TrigX_AnalogQualifierFrom - 0)
        WriteRXReg(28, SavedVariable.TrigX_AnalogQualifierTo - 0)

        'triggerlevel
        WriteRXReg(16, CountGivenVolts(SavedVariable.TrigX_AnalogTriggerLevel, SavedVariable.TrigX_AnalogEdgeChannel))

        ' The 16-bit digital qualifier mask is written high byte first into registers 20 and 21.
        WriteRXReg(20, (SavedVariable.TrigX_DigitalQualifierChannelMask >> 8) And &HFF)
        '20 = digital qualifier mask
        WriteRXReg(20 + 1, (SavedVariable.TrigX_DigitalQualifierChannelMask >> 0) And &HFF)
        'qualifier from
        XQualFrom = SavedVariable.TrigX_DigitalQualifierChannelMask And SavedVariable.TrigX_DigitalQualifierFrom
        WriteRXReg(22, (XQualFrom >> 8) And &HFF)
        WriteRXReg(22 + 1, (XQualFrom >> 0) And &HFF)



        'qualifier to
        XQualTo = SavedVariable.TrigX_DigitalQualifierChannelMask And SavedVariable.TrigX_DigitalQualifierTo
        WriteRXReg(24, (XQualTo >> 8) And &HFF)
        WriteRXReg(24 + 1, (XQualTo >> 0) And &HFF)


        'time from
        XTimeStart = SavedVariable.TrigX_TimeQualifierStart
        ' Time bounds are written as 32-bit values, most significant byte first: the start in
        ' registers 29 to 32 and the end in 33 to 36.
        WriteRXReg(29, (XTimeStart >> 24) And &HFF)
        WriteRXReg(29 + 1, (XTimeStart >> 16) And &HFF)
        WriteRXReg(29 + 2, (XTimeStart >> 8) And &HFF)
        WriteRXReg(29 + 3, (XTimeStart >> 0) And &HFF)

        'time to
        XTimeEnd = SavedVariable.TrigX_TimeQualifierEnd
        WriteRXReg(33, (XTimeEnd >> 24) And &HFF)
        WriteRXReg(33 + 1, (XTimeEnd >> 16) And &HFF)
        WriteRXReg(33 + 2, (XTimeEnd >> 8) And &HFF)
        WriteRXReg(33 + 3, (XTimeEnd >> 0) And &HFF)


        '========
        ' write Y
        Cmd = 0
        ' The Y registers mirror the X layout 24 higher: 37 enables, 38 digital edge, 39 analog
        ' edge, 40 level, 44..49 digital qualifier, 50..52 analog qualifier, 53..60 time
        ' qualifier.
        If SavedVariable.TrigY_DigitalEdgeEnabled Then Cmd = Cmd Or &H1
        ' Y has no register of its own for the combination bits, because register 12 already
        ' carries them for both X and Y.
        If SavedVariable.TrigY_AnalogEdgeEnabled Then Cmd = Cmd Or &H2
        If SavedVariable.TrigY_QualifyDigitalEnabled Then Cmd = Cmd Or &H4
        If (SavedVariable.TrigY_QualifyAnalogEnabled) Then Cmd = Cmd Or &H8
        If (SavedVariable.TrigY_QualifyTimeEnabled) Then Cmd = Cmd Or &H10
        If (SavedVariable.TrigY_InvertDigitalQualifierEnabled) Then Cmd = Cmd Or &H20
        If SavedVariable.TrigY_InvertAnalogQualifierEnabled Then Cmd = Cmd Or &H40
        If SavedVariable.TrigY_InvertTimeQualifierEnabled Then Cmd = Cmd Or &H80
        WriteRXReg(37, Cmd)

        'digital edge
        Cmd = 0
        Cmd = SavedVariable.TrigY_DigitalEdgeChannel
        If (SavedVariable.TrigY_DigitalEdgeRising) Then Cmd = Cmd Or &H80
        WriteRXReg(38, Cmd)

        'analog edge
        Cmd = 0
        Cmd = SavedVariable.TrigY_AnalogEdgeChannel - 1
        If (SavedVariable.TrigY_AnalogEdgeRising) Then Cmd = Cmd Or &H80
        WriteRXReg(39, Cmd And &HFF)

        'qualifier channel
        WriteRXReg(50, SavedVariable.TrigY_AnalogQualifierChannel - 0)

        'qualifier from
        WriteRXReg(51, SavedVariable.TrigY_AnalogQualifierFrom - 0)
        WriteRXReg(52, SavedVariable.TrigY_AnalogQualifierTo - 0)

        'triggerlevel
        WriteRXReg(40, CountGivenVolts(SavedVariable.TrigY_AnalogTriggerLevel, SavedVariable.TrigY_AnalogEdgeChannel))

        ' The same masking as for X applies, so From and To bits outside the Y mask are written as
        ' 0.
        WriteRXReg(44, (SavedVariable.TrigY_DigitalQualifierChannelMask >> 8) And &HFF)
        WriteRXReg(44 + 1, (SavedVariable.TrigY_DigitalQualifierChannelMask >> 0) And &HFF)
        'qualifier from
        YQualFrom = SavedVariable.TrigY_DigitalQualifierChannelMask And SavedVariable.TrigY_DigitalQualifierFrom
        WriteRXReg(46, (YQualFrom >> 8) And &HFF)
        WriteRXReg(46 + 1, (YQualFrom >> 0) And &HFF)
        'qualifier to
        YQualTo = SavedVariable.TrigY_DigitalQualifierChannelMask And SavedVariable.TrigY_DigitalQualifierTo
        WriteRXReg(48, (YQualTo >> 8) And &HFF)
        WriteRXReg(48 + 1, (YQualTo >> 0) And &HFF)

        'time from
        YTimeStart = SavedVariable.TrigY_TimeQualifierStart
        ' The Y time bounds use the same 32-bit, high-byte-first split as X.
        WriteRXReg(53, (YTimeStart >> 24) And &HFF)
        WriteRXReg(53 + 1, (YTimeStart >> 16) And &HFF)
        WriteRXReg(53 + 2, (YTimeStart >> 8) And &HFF)
        WriteRXReg(53 + 3, (YTimeStart >> 0) And &HFF)

        'time to
        YTimeEnd = SavedVariable.TrigY_TimeQualifierEnd
        WriteRXReg(57, (YTimeEnd >> 24) And &HFF)
        WriteRXReg(57 + 1, (YTimeEnd >> 16) And &HFF)
        WriteRXReg(57 + 2, (YTimeEnd >> 8) And &HFF)
        WriteRXReg(57 + 3, (YTimeEnd >> 0) And &HFF)

    End Sub


End Module
