' Connects the desktop UI to a USB HID board. A timer polls the board, decodes each input report
' into this module's shared fields, and refreshes labels, sliders and indicators on Form1.
' SetProtolyzerData packs the same fields back into an output report. Both directions use the
' HID_* constants as byte offsets into the report buffers, and the *Old copies let each poll
' redraw only what changed. DontSendOut stays True for the whole of a poll, so SetProtolyzerData
' does nothing while a poll is running. GlobalIgnore lets ProtoReconfigure keep polling alive
' while the board is switched to another configuration.
Imports System.Threading
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls

Module Proto
    ' Only one RawHID interface is allowed, and only one device with that interface!
    Public HidDevices As USBDeviceList
    ''' <summary>
    ''' Nothing means no board. Every routine that touches the reports checks this first, and
    ''' HIDTimer_Tick resets it to Nothing after any failed poll.
    ''' </summary>
    Public HidDev As CyHidDevice
    ''' <summary>
    ''' Nonzero makes GetProtolyzerData stop right after its request and read, so no UI or shared
    ''' field is updated. ProtoReconfigure raises it around a configuration change.
    ''' </summary>
    Public GlobalIgnore As Int32 = 0
    ''' <summary>
    ''' True from the start of each poll until its last line. A poll that exits early (ignored, no
    ''' device, or an exception) leaves it True, so writes stay blocked until a later full poll
    ''' completes.
    ''' </summary>
    Public DontSendOut As Boolean = False

    ''' <summary>
    ''' Current board state as last read or as changed by the GUI or the board's keys.
    ''' SetProtolyzerData sends these values and GetProtolyzerData overwrites them.
    ''' </summary>
    Public DACOut As Int32
    Public EdgeDetector1 As Int32
    Public EdgeDetector2 As Int32
    Public EdgeDetector3 As Int32
    Public EdgeDetector4 As Int32
    Public TriangleNotSine As Int32
    Public FreqOut As Int32
    Public LED1Color As Int32
    Public LED2Color As Int32
    Public BuzzerFrequency As Int32
    Public BuzzerDuration As Int32
    Public AXDigitalInputs As Int32
    Public ADCInput1 As Int32
    Public ADCInput2 As Int32
    Public ADCInput3 As Int32
    Public ADCInput4 As Int32
    Public Vdd As Int32

    ''' <summary>
    ''' Values from the previous full poll. They start at -1 so the first comparison differs from
    ''' the first readings and every control is drawn once.
    ''' </summary>
    Public DACOutOld As Int32 = -1
    Public EdgeDetector1Old As Int32 = -1
    Public EdgeDetector2Old As Int32 = -1
    Public EdgeDetector3Old As Int32 = -1
    Public EdgeDetector4Old As Int32 = -1
    Public TriangleNotSineOld As Int32 = -1
    Public FreqOutOld As Int32 = -1
    Public LED1ColorOld As Int32 = -1
    Public LED2ColorOld As Int32 = -1
    Public BuzzerFrequencyOld As Int32 = -1
    Public BuzzerDurationOld As Int32 = -1
    Public AXDigitalInputsOld As Int32 = -1
    Public ADCInput1Old As Int32 = -1
    Public ADCInput2Old As Int32 = -1
    Public ADCInput3Old As Int32 = -1
    Public ADCInput4Old As Int32 = -1
    Public VddOld As Int32 = -1

    ''' <summary>
    ''' Byte offsets into both HidDev.Outputs.DataBuf and HidDev.Inputs.DataBuf. Multi-byte values
    ''' are stored most significant byte first, at ascending offsets.
    ''' </summary>
    Public Const HID_REPORT_ID As Int32 = 0 ' Not really used
    Public Const HID_SET_THEM As Int32 = 1 ' Not really used
    Public Const HID_DAC_VALUE As Int32 = 2 ' DAC value for this sample, 0 to 255, 0=0V, 255=4.0V
    Public Const HID_EDGE_LED_1 As Int32 = 3 ' if lease significant bit is 1, turn LED on
    Public Const HID_EDGE_LED_2 As Int32 = 4 ' if lease significant bit is 1, turn LED on
    Public Const HID_EDGE_LED_3 As Int32 = 5 ' if lease significant bit is 1, turn LED on
    Public Const HID_EDGE_LED_4 As Int32 = 6 ' if lease significant bit is 1, turn LED on
    Public Const HID_TRI_NOTSINE As Int32 = 7 ' if even, it's a sine wave. If odd, it's a triangle wave
    ' frequency is a 32 bit unsigned integer in Hz. 65 Hz is about the minimum
    ' 32 bit integers are 4.29 Billion, but limited to that of the DAC itself.
    Public Const HID_FREQ_MSB As Int32 = 8 ' freq D31..D24 (confusing, I know)
    Public Const HID_FREQ_2 As Int32 = 9 ' freq D23.D16
    Public Const HID_FREQ_3 As Int32 = 10 ' freq D15..D8
    Public Const HID_FREQ_LSB As Int32 = 11 ' freq D7..D0
    Public Const HID_LED_COLOR_1 As Int32 = 12 ' value between 0 and 7 0=White, 1=Magenta, 2=Yellow, 3=Red, 4=Cyan, 5=Blue, 6=Green, 7=off
    Public Const HID_LED_COLOR_2 As Int32 = 13 ' value between 0 and 7 0=White, 1=Magenta, 2=Yellow, 3=Red, 4=Cyan, 5=Blue, 6=Green, 7=off
    Public Const HID_BUZZER_FREQ As Int32 = 14 ' not available
    Public Const HID_BUZZER_TIME_MSB As Int32 = 15 ' target frequency MSB
    Public Const HID_BUZZER_TIME_LSB As Int32 = 16 ' target frequency LSB
    Public Const HID_PROBE_INPUTS As Int32 = 17 ' digital values must be latched
    Public Const HID_ADC1_MSB As Int32 = 18 ' digital values must be latched
    Public Const HID_ADC1_LSB As Int32 = 19 ' digital values must be latched
    Public Const HID_ADC2_MSB As Int32 = 20 ' digital values must be latched
    Public Const HID_ADC2_LSB As Int32 = 21 ' digital values must be latched
    Public Const HID_ADC3_MSB As Int32 = 22 ' digital values must be latched
    Public Const HID_ADC3_LSB As Int32 = 23 ' digital values must be latched
    Public Const HID_ADC4_MSB As Int32 = 24 ' digital values must be latched
    Public Const HID_ADC4_LSB As Int32 = 25 ' digital values must be latched
    Public Const HID_CAPTURE_KEY As Int32 = 26
    Public Const HID_PAN_LEFT_KEY As Int32 = 27
    Public Const HID_PAN_RIGHT_KEY As Int32 = 28
    Public Const HID_ZOOM_IN_KEY As Int32 = 29
    Public Const HID_ZOOM_OUT_KEY As Int32 = 30
    Public Const HID_MACRO_KEY As Int32 = 31
    Public Const HID_CLEAR_KEY As Int32 = 32
    Public Const HID_FREQ_UP_KEY As Int32 = 33
    Public Const HID_FREQ_DOWN_KEY As Int32 = 34
    Public Const HID_VOLT_UP_KEY As Int32 = 35
    Public Const HID_VOLT_DOWN_KEY As Int32 = 36
    Public Const HID_VDD As Int32 = 37
    Public Const HID_BOOTLOADER As Int32 = 38
    Public Const HID_CLEAR As Int32 = 39
    Public Const HID_BAUD_MSB As Int32 = 40
    Public Const HID_BAUD_2 As Int32 = 41
    Public Const HID_BAUD_3 As Int32 = 42
    Public Const HID_BAUD_LSB As Int32 = 43
    Public Const HID_CONFIG_MSB As Int32 = 44
    Public Const HID_CONFIG_LSB As Int32 = 45

    ''' <summary>
    ''' Values sent in the HID_BOOTLOADER and HID_CLEAR bytes. Only BOOTLOAD makes SetProtolyzerData
    ''' skip its read-back.
    ''' </summary>
    Public Const DONT_BOOTLOAD As Int32 = 0
    Public Const BOOTLOAD As Int32 = 123
    Public Const NO_CLEAR As Int32 = 0
    Public Const CLEAR As Int32 = 1

    ''' <summary>
    ''' Drives polling on the UI thread. It is started only once a board is found and is stopped
    ''' again when a poll throws.
    ''' </summary>
    Friend WithEvents HIDTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' The COM port label is filled even when no HID board is present, but polling starts only when
    ''' HidDev was found.
    ''' </summary>
    Sub InitProtolyzer()
        Dim PortNum As Integer
        HidDevices = New USBDeviceList(CyConst.DEVICES_HID)
        ' The list's indexer takes the two IDs and returns the matching device.
        HidDev = HidDevices(&H8A9, &H20A) ' the board, or Nothing when it isn't plugged in
        PortNum = FindComPort()
        ' FindComPort returns -1 when no port is found, and then the label is left as it was.
        If PortNum <> -1 Then Form1.ComPortName.Content = "COM" & CStr(PortNum)
        If HidDev Is Nothing Then Exit Sub
        DontSendOut = False
        HIDTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Skips polling while the expander is collapsed, so the board is not queried while its panel
    ''' is hidden.
    ''' </summary>
    Private Sub HIDTimer_Tick(sender As Object, e As System.EventArgs) Handles HIDTimer.Tick
        If Form1.ProtolyzerExpander.IsExpanded = False Then Exit Sub ' Don't bother if it's not being seen
        Try
            GetProtolyzerData(GlobalIgnore) ' Get the last one, the present one, and the next one
        Catch ex As Exception
            HidDev = Nothing
            HIDTimer.Enabled = False
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole output report from the shared fields and sends it. It returns silently
    ''' while a poll holds DontSendOut or when no board is connected.
    ''' </summary>
    Public Sub SetProtolyzerData(BootLoad As Int32, ClearValue As Int32)
        If DontSendOut = True Then
            Exit Sub
        End If
        If HidDev Is Nothing Then Exit Sub
        ' A 1 in this byte marks the report as a set request. GetProtolyzerData writes 0 here to
        ' request a read.
        HidDev.Outputs.DataBuf(HID_SET_THEM) = 1
        HidDev.Outputs.DataBuf(HID_DAC_VALUE) = DACOut
        HidDev.Outputs.DataBuf(HID_EDGE_LED_1) = EdgeDetector1
        HidDev.Outputs.DataBuf(HID_EDGE_LED_2) = EdgeDetector2
        HidDev.Outputs.DataBuf(HID_EDGE_LED_3) = EdgeDetector3
        HidDev.Outputs.DataBuf(HID_EDGE_LED_4) = EdgeDetector4
        HidDev.Outputs.DataBuf(HID_TRI_NOTSINE) = TriangleNotSine
        ' FreqOut is split big-endian over four bytes. For example, 11185 = &H2BB1 goes out as 0,
        ' 0, &H2B, &HB1.
        HidDev.Outputs.DataBuf(HID_FREQ_MSB) = (FreqOut >> 24) And &HFF
        HidDev.Outputs.DataBuf(HID_FREQ_2) = (FreqOut >> 16) And &HFF
        HidDev.Outputs.DataBuf(HID_FREQ_3) = (FreqOut >> 8) And &HFF
        HidDev.Outputs.DataBuf(HID_FREQ_LSB) = (FreqOut >> 0) And &HFF
        HidDev.Outputs.DataBuf(HID_LED_COLOR_1) = LED1Color
        HidDev.Outputs.DataBuf(HID_LED_COLOR_2) = LED2Color
        HidDev.Outputs.DataBuf(HID_BUZZER_FREQ) = BuzzerFrequency
        ' Only the low 16 bits of BuzzerDuration are sent.
        HidDev.Outputs.DataBuf(HID_BUZZER_TIME_MSB) = (BuzzerDuration >> 8) And &HFF
        HidDev.Outputs.DataBuf(HID_BUZZER_TIME_LSB) = (BuzzerDuration >> 0) And &HFF
        HidDev.Outputs.DataBuf(HID_BOOTLOADER) = BootLoad
        HidDev.Outputs.DataBuf(HID_CLEAR) = ClearValue
        ' The baud rate goes out in the same big-endian four-byte layout as the frequency.
        HidDev.Outputs.DataBuf(HID_BAUD_MSB) = (GlobalBaudRate >> 24) And &HFF
        HidDev.Outputs.DataBuf(HID_BAUD_2) = (GlobalBaudRate >> 16) And &HFF
        HidDev.Outputs.DataBuf(HID_BAUD_3) = (GlobalBaudRate >> 8) And &HFF
        HidDev.Outputs.DataBuf(HID_BAUD_LSB) = (GlobalBaudRate >> 0) And &HFF
        HidDev.WriteOutput() ' Write output data to USB device (Function 4)

        ' BuzzerFrequency is a one-shot value: the next report carries 0 unless something sets it
        ' again.
        BuzzerFrequency = 0 ' reset this so it doesn't buzz repeatedly
        ' After a BOOTLOAD request the read-back is skipped, and ProtoReconfigure goes straight on
        ' to InitBootloader.
        If BootLoad = DONT_BOOTLOAD Then
            HidDev.ReadInput() ' Read latest input data from USB device (Function 3)
        End If

    End Sub


    ''' <summary>
    ''' Maps DAC counts 0..255 to volts on a 4.0 V full scale, counting from 1. For example, 255
    ''' gives 4.0 V, 127 gives 2.0 V and 0 gives 0.015625 V.
    ''' </summary>
    Public Function VoltsGivenDACCounts(Counts As Int32) As Single
        VoltsGivenDACCounts = CSng(4.0# * (CSng(Counts + 1) / 256.0#))
    End Function

    ''' <summary>
    ''' Inverse of VoltsGivenDACCounts, clamped to 0..255. For example, 2.0 V gives 2/4*256-1 = 127,
    ''' and 5 V would give 319, which is clamped to 255.
    ''' </summary>
    Public Function DACCountsGivenVolts(volts As Single) As Int32
        DACCountsGivenVolts = CInt((volts / 4.0#) * 256.0# - 1.0#)

        If DACCountsGivenVolts < 0 Then
            DACCountsGivenVolts = 0
        End If
        If DACCountsGivenVolts > 255 Then
            DACCountsGivenVolts = 255
        End If
    End Function

    ''' <summary>
    ''' True only when the .png, .upcf and .rtf files for this configuration all exist under
    ''' Configs. Names are padded to five digits, so 42 checks Config00042.png, Config00042.upcf and
    ''' Config00042.rtf.
    ''' </summary>
    Public Function ifDebugCenterConfigExists(tConfig As Int32) As Boolean
        Dim FName As String
        FName = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".png"
        If System.IO.File.Exists(FName) = True Then
            FName = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".upcf"
            If System.IO.File.Exists(FName) = True Then
                FName = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".rtf"
                If System.IO.File.Exists(FName) = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns a decoded, frozen picture of the configuration, using Default.png when the
    ''' configuration's own image is missing.
    ''' </summary>
    Public Function GetDebugCenterBitmapImage(tConfig As Int32) As BitmapImage
        Dim FName As String
        FName = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".png"
        GetDebugCenterBitmapImage = New BitmapImage()
        GetDebugCenterBitmapImage.BeginInit()
        If System.IO.File.Exists(FName) = True Then
            GetDebugCenterBitmapImage.UriSource = New Uri(FName)
        Else
            GetDebugCenterBitmapImage.UriSource = (New Uri(System.Windows.Forms.Application.StartupPath & "\Configs\Default.png"))
        End If
        ' Decodes at the control's current height to save memory. If the control has not been laid
        ' out yet, the height is 0 and the image decodes at its natural size.
        GetDebugCenterBitmapImage.DecodePixelHeight = CInt(Form1.DebugCenterImage.ActualHeight)
        GetDebugCenterBitmapImage.EndInit()
        ' Freeze is only allowed after EndInit, and it makes the image usable from threads other
        ' than the one that built it.
        GetDebugCenterBitmapImage.Freeze() ' no cross threading
    End Function

    ''' <summary>
    ''' Builds the five-digit .rtf path without checking that the file exists.
    ''' </summary>
    Public Function GetDebugCenterTextFilename(tConfig As Int32) As String
        GetDebugCenterTextFilename = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".rtf"
    End Function

    ''' <summary>
    ''' Builds the five-digit .upcf path without checking that the file exists.
    ''' </summary>
    Public Function GetDebugCenterDataFilename(tConfig As Int32) As String
        GetDebugCenterDataFilename = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".upcf"
    End Function

    ''' <summary>
    ''' Same lookup and fallback as GetDebugCenterBitmapImage, but the image is not frozen and is
    ''' assigned straight to the control, so this must run on the UI thread.
    ''' </summary>
    Public Sub SetDebugCenterImage(tConfig As Int32)
        Dim FName As String
        Dim newImage As BitmapImage

        FName = System.Windows.Forms.Application.StartupPath & "\Configs\Config" & Format(tConfig, "00000") & ".png"
        newImage = New BitmapImage()
        newImage.BeginInit()
        If System.IO.File.Exists(FName) = True Then
            newImage.UriSource = New Uri(FName)
        Else
            newImage.UriSource = (New Uri(System.Windows.Forms.Application.StartupPath & "\Configs\Default.png"))
        End If
        newImage.DecodePixelHeight = CInt(Form1.DebugCenterImage.ActualHeight)
        newImage.EndInit()
        Form1.DebugCenterImage.Source = newImage

    End Sub


    ''' <summary>
    ''' One poll: send a read request, read the reply, decode every field into the shared variables,
    ''' update only the controls whose value changed, then handle any board keys reported as
    ''' pressed.
    ''' </summary>
    Public Sub GetProtolyzerData(Ignore As Int32)
        ' Persists across polls, so the configuration image is reloaded only when the
        ' configuration number changes. -1 forces a load on the first full poll.
        Static PrevConfig As Int32 = -1
        Dim tADC0, tADC1, tADC2, tADC3 As UInt64
        Dim ADC0, ADC1, ADC2, ADC3 As Single
        Dim bRes As Boolean
        Dim BatteryVoltage As Single
        Dim sFreq As Single

        ' Raised before anything else so SetProtolyzerData cannot run during the poll. An early
        ' exit below leaves it raised.
        DontSendOut = True

        If HidDev Is Nothing Then Exit Sub
        HidDev.Outputs.DataBuf(HID_SET_THEM) = 0
        HidDev.WriteOutput() ' Write "get them" output data to protolyzer device (Function 4)

        bRes = HidDev.ReadInput() ' Read latest input data from USB device (Function 3)
        ' The request and read still happen while ignored, so the board keeps being queried during
        ' a reconfiguration without any field or control changing.
        If Ignore Then
            Exit Sub
        End If

        Vdd = HidDev.Inputs.DataBuf(HID_VDD) ' reads DAC data 0 to 255
        ' The reading is doubled for the divider. For example, Vdd 127 gives 2.0 V, shown as
        ' "4.0V". BatteryVoltage also scales the DAC limit and the ADC readings below.
        BatteryVoltage = VoltsGivenDACCounts(Vdd) * 2 ' Voltage Divider, so x2
        If Vdd <> VddOld Then
            Form1.VddLabel.Content = Format(BatteryVoltage, "#0.0") & "V"
        End If

        DACOut = HidDev.Inputs.DataBuf(HID_DAC_VALUE) ' reads DAC data 0 to 255
        If DACOut <> DACOutOld Then
            Dim LimitedDACOut As Single
            LimitedDACOut = VoltsGivenDACCounts(DACOut) ' This is to bound as Percent of battery voltage
            ' Above 92% of the battery voltage the shown value is compressed. With a 3.0 V battery
            ' the limit is 2.76 V; DAC 200 gives 3.140625 V, so 2.76 + (2.889375 - 2.76) * 0.2 =
            ' 2.785875, shown as "2.79V".
            If LimitedDACOut > (BatteryVoltage * 0.92) Then LimitedDACOut = CSng((BatteryVoltage * 0.92) + ((LimitedDACOut * 0.92) - (BatteryVoltage * 0.92)) * 0.2)
            Form1.DACLabel.Content = Format(LimitedDACOut, "#0.00") & "V"
            ' The slider gets the raw counts, not the adjusted volts.
            Form1.DACSlider.Value = DACOut
        End If

        EdgeDetector1 = HidDev.Inputs.DataBuf(HID_EDGE_LED_1)
        EdgeDetector2 = HidDev.Inputs.DataBuf(HID_EDGE_LED_2)
        EdgeDetector3 = HidDev.Inputs.DataBuf(HID_EDGE_LED_3)
        EdgeDetector4 = HidDev.Inputs.DataBuf(HID_EDGE_LED_4)
        ' A value of 0 shows a dimmed black indicator. Any nonzero value, not just an odd one,
        ' shows it lime green at full opacity.
        If EdgeDetector1 <> EdgeDetector1Old Then
            If EdgeDetector1 = 0 Then
                Form1.Edge0.Background = Brushes.Black
                Form1.Edge0.Opacity = 0.5
            Else
                Form1.Edge0.Background = Brushes.LimeGreen
                Form1.Edge0.Opacity = 1.0

            End If
        End If
        If EdgeDetector2 <> EdgeDetector2Old Then
            If EdgeDetector2 = 0 Then
                Form1.Edge1.Background = Brushes.Black
                Form1.Edge1.Opacity = 0.5
            Else
                Form1.Edge1.Background = Brushes.LimeGreen
                Form1.Edge1.Opacity = 1.0
            End If
        End If
        If EdgeDetector3 <> EdgeDetector3Old Then
            If EdgeDetector3 = 0 Then
                Form1.Edge2.Background = Brushes.Black
                Form1.Edge2.Opacity = 0.5
            Else
                Form1.Edge2.Background = Brushes.LimeGreen
                Form1.Edge2.Opacity = 1.0
            End If
        End If
        If EdgeDetector4 <> EdgeDetector4Old Then
            If EdgeDetector4 = 0 Then
                Form1.Edge3.Background = Brushes.Black
                Form1.Edge3.Opacity = 0.5
            Else
                Form1.Edge3.Background = Brushes.LimeGreen
                Form1.Edge3.Opacity = 1.0
            End If
        End If

        TriangleNotSine = HidDev.Inputs.DataBuf(HID_TRI_NOTSINE)
        If TriangleNotSine <> TriangleNotSineOld Then
            ' Any nonzero value selects the triangle button and 0 selects sine. The label and
            ' slider only change when this value differs from the previous poll.
            If TriangleNotSine <> 0 Then
                Form1.TriangleRadioButton.IsChecked = True
            Else
                Form1.SineRadioButton.IsChecked = True
            End If
        End If


        FreqOut = (CUInt(HidDev.Inputs.DataBuf(HID_FREQ_MSB)) << 24) +
                        (CUInt(HidDev.Inputs.DataBuf(HID_FREQ_2)) << 16) +
                        (CUInt(HidDev.Inputs.DataBuf(HID_FREQ_3)) << 8) +
                        (CUInt(HidDev.Inputs.DataBuf(HID_FREQ_LSB)) << 0)
        ' The tuning word converts to Hz by 24,000,000 / 2^28. For example, 11185 gives about
        ' 1000.02 Hz. SetSliderFromFrequency keeps the user's chosen range.
        If FreqOut <> FreqOutOld Then  ' only set this if it's changed, otherwise it distrubs tuning
            sFreq = FreqOut * 24000000.0# / 268435456.0#
            SetSliderFromFrequency(sFreq)
        End If

        LED1Color = HidDev.Inputs.DataBuf(HID_LED_COLOR_1)
        LED2Color = HidDev.Inputs.DataBuf(HID_LED_COLOR_2)
        ' Codes 0..7 map to fixed brushes, with 7 shown as black. Any other code leaves the
        ' indicator's previous colour.
        If LED1Color <> LED1ColorOld Then
            If LED1Color = 0 Then Form1.LED1.Background = Brushes.White
            If LED1Color = 1 Then Form1.LED1.Background = Brushes.Magenta
            If LED1Color = 2 Then Form1.LED1.Background = Brushes.Yellow
            If LED1Color = 3 Then Form1.LED1.Background = Brushes.Red
            If LED1Color = 4 Then Form1.LED1.Background = Brushes.Cyan
            If LED1Color = 5 Then Form1.LED1.Background = Brushes.Blue
            If LED1Color = 6 Then Form1.LED1.Background = Brushes.Green
            If LED1Color = 7 Then Form1.LED1.Background = Brushes.Black
        End If
        If LED2Color <> LED2ColorOld Then
            If LED2Color = 0 Then Form1.LED2.Background = Brushes.White
            If LED2Color = 1 Then Form1.LED2.Background = Brushes.Magenta
            If LED2Color = 2 Then Form1.LED2.Background = Brushes.Yellow
            If LED2Color = 3 Then Form1.LED2.Background = Brushes.Red
            If LED2Color = 4 Then Form1.LED2.Background = Brushes.Cyan
            If LED2Color = 5 Then Form1.LED2.Background = Brushes.Blue
            If LED2Color = 6 Then Form1.LED2.Background = Brushes.Green
            If LED2Color = 7 Then Form1.LED2.Background = Brushes.Black
        End If

        AXDigitalInputs = HidDev.Inputs.DataBuf(HID_PROBE_INPUTS)
        ' Bits 0..7 drive Probe0..Probe7 in order: a set bit shows a dark red "1" and a clear bit
        ' shows a green "0".
        If AXDigitalInputs <> AXDigitalInputsOld Then
            If (AXDigitalInputs And &H1) <> 0 Then
                Form1.Probe0.Content = "1"
                Form1.Probe0.Foreground = Brushes.DarkRed
            Else
                Form1.Probe0.Content = "0"
                Form1.Probe0.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H2) <> 0 Then
                Form1.Probe1.Content = "1"
                Form1.Probe1.Foreground = Brushes.DarkRed
            Else
                Form1.Probe1.Content = "0"
                Form1.Probe1.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H4) <> 0 Then
                Form1.Probe2.Content = "1"
                Form1.Probe2.Foreground = Brushes.DarkRed
            Else
                Form1.Probe2.Content = "0"
                Form1.Probe2.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H8) <> 0 Then
                Form1.Probe3.Content = "1"
                Form1.Probe3.Foreground = Brushes.DarkRed
            Else
                Form1.Probe3.Content = "0"
                Form1.Probe3.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H10) <> 0 Then
                Form1.Probe4.Content = "1"
                Form1.Probe4.Foreground = Brushes.DarkRed
            Else
                Form1.Probe4.Content = "0"
                Form1.Probe4.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H20) <> 0 Then
                Form1.Probe5.Content = "1"
                Form1.Probe5.Foreground = Brushes.DarkRed
            Else
                Form1.Probe5.Content = "0"
                Form1.Probe5.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H40) <> 0 Then
                Form1.Probe6.Content = "1"
                Form1.Probe6.Foreground = Brushes.DarkRed
            Else
                Form1.Probe6.Content = "0"
                Form1.Probe6.Foreground = Brushes.Green
            End If
            If (AXDigitalInputs And &H80) <> 0 Then
                Form1.Probe7.Content = "1"
                Form1.Probe7.Foreground = Brushes.DarkRed
            Else
                Form1.Probe7.Content = "0"
                Form1.Probe7.Foreground = Brushes.Green
            End If
        End If


        ' Each ADC channel is two bytes, MSB first, giving 0..65535.
        tADC0 = (CUInt(HidDev.Inputs.DataBuf(HID_ADC1_MSB)) << 8) + CUInt(HidDev.Inputs.DataBuf(HID_ADC1_LSB))
        tADC1 = (CUInt(HidDev.Inputs.DataBuf(HID_ADC2_MSB)) << 8) + CUInt(HidDev.Inputs.DataBuf(HID_ADC2_LSB))
        tADC2 = (CUInt(HidDev.Inputs.DataBuf(HID_ADC3_MSB)) << 8) + CUInt(HidDev.Inputs.DataBuf(HID_ADC3_LSB))
        tADC3 = (CUInt(HidDev.Inputs.DataBuf(HID_ADC4_MSB)) << 8) + CUInt(HidDev.Inputs.DataBuf(HID_ADC4_LSB))
        ADCInput1 = CInt(tADC0)
        ADCInput2 = CInt(tADC1)
        ADCInput3 = CInt(tADC2)
        ADCInput4 = CInt(tADC3)
        ' &HFFFF is shown as 0 V instead of as a reading.
        If tADC0 = &HFFFF Then ADCInput1 = &H0
        If tADC1 = &HFFFF Then ADCInput2 = &H0
        If tADC2 = &HFFFF Then ADCInput3 = &H0
        If tADC3 = &HFFFF Then ADCInput4 = &H0

        If ADCInput1 <> ADCInput1Old Then
            ' Scaled against the battery voltage rather than the DAC's 4.0 V. For example, with a
            ' 4.0 V battery a reading of 127 gives 4.0 * 128 / 256 = 2.00 V.
            ADC0 = CType(BatteryVoltage * (CType(ADCInput1 + 1, Single) / 256.0), Single)
            Form1.ADC0Label.Content = Format(ADC0, "#0.00") & "V"
        End If
        If ADCInput2 <> ADCInput2Old Then
            ADC1 = CType(BatteryVoltage * (CType(ADCInput2 + 1, Single) / 256.0), Single)
            Form1.ADC1Label.Content = Format(ADC1, "#0.00") & "V"
        End If
        If ADCInput3 <> ADCInput3Old Then
            ADC2 = CType(BatteryVoltage * (CType(ADCInput3 + 1, Single) / 256.0), Single)
            Form1.ADC2Label.Content = Format(ADC2, "#0.00") & "V"
        End If
        If ADCInput4 <> ADCInput4Old Then
            ADC3 = CType(BatteryVoltage * (CType(ADCInput4 + 1, Single) / 256.0), Single)
            Form1.ADC3Label.Content = Format(ADC3, "#0.00") & "V"
        End If

        ' Unlike the other fields, the baud rate and its label are refreshed on every full poll,
        ' whether or not the value changed.
        GlobalBaudRate =
                    (CInt(HidDev.Inputs.DataBuf(HID_BAUD_MSB)) << 24) +
                    (CInt(HidDev.Inputs.DataBuf(HID_BAUD_2)) << 16) +
                    (CInt(HidDev.Inputs.DataBuf(HID_BAUD_3)) << 8) +
                    (CInt(HidDev.Inputs.DataBuf(HID_BAUD_LSB)) << 0)
        Form1.BaudRate.Content = Str(GlobalBaudRate) & " Baud"
        ' The configuration number is two bytes, MSB first. It picks the files used by
        ' SetDebugCenterImage and is shown padded to five digits.
        GlobalConfiguration =
                    (CInt(HidDev.Inputs.DataBuf(HID_CONFIG_MSB)) << 8) +
                    (CInt(HidDev.Inputs.DataBuf(HID_CONFIG_LSB)) << 0)
        If PrevConfig <> GlobalConfiguration Then
            SetDebugCenterImage(GlobalConfiguration)
            Form1.ConfigNumber.Content = Format(GlobalConfiguration, "00000")
            PrevConfig = GlobalConfiguration
        End If
        ' Each key byte below acts on every full poll in which it is nonzero.
        If HidDev.Inputs.DataBuf(HID_CAPTURE_KEY) <> 0 Then
            Form1.Command22_Click(Nothing, Nothing)
        End If
        If HidDev.Inputs.DataBuf(HID_PAN_LEFT_KEY) <> 0 Then
            Dim PanSeconds As Double
            Dim dLeft As Int64
            ' Pans by a quarter of the grid width times TScale. Left moves TriggerOffset up and
            ' the centre sample down, and right does the opposite.
            PanSeconds = (Form1.PaintGrid.ActualWidth / 4.0#) * SavedVariable.TScale
            SavedVariable.TriggerOffset += PanSeconds
            dLeft = CType(SavedVariable.TCenterSample - PanSeconds, Int64)
            CenterScreenAroundSample(dLeft)
            DrawWaves()
        End If
        If HidDev.Inputs.DataBuf(HID_PAN_RIGHT_KEY) <> 0 Then
            Dim PanSeconds As Double
            Dim dRight As Int64
            PanSeconds = (Form1.PaintGrid.ActualWidth / 4.0#) * SavedVariable.TScale
            SavedVariable.TriggerOffset -= PanSeconds
            dRight = CType(SavedVariable.TCenterSample + PanSeconds, Int64)
            CenterScreenAroundSample(dRight)
            DrawWaves()
        End If
        If HidDev.Inputs.DataBuf(HID_ZOOM_IN_KEY) <> 0 Then
            Dim Multiple As Double
            ' Both zoom keys pass half the grid width along with TimerScrollScaleValue; zoom out
            ' rounds it to an integer first.
            Multiple = Form1.PaintGrid.ActualWidth / 2.0#
            ZoomIn(Multiple, TimerScrollScaleValue)
        End If
        If HidDev.Inputs.DataBuf(HID_ZOOM_OUT_KEY) <> 0 Then
            Dim Multiple As Double
            Multiple = Form1.PaintGrid.ActualWidth / 2.0#
            ZoomOut(CType(Multiple, Int32), TimerScrollScaleValue)
        End If
        If HidDev.Inputs.DataBuf(HID_MACRO_KEY) <> 0 Then
            Dim ChildHandle As Integer
            Dim ChildWindowSource As HwndSource
            ' Gets the window's native handle so the macro is launched with Form1 as its owner.
            Dim helper As WindowInteropHelper = New WindowInteropHelper(Form1)
            Dim handle As IntPtr = helper.Handle
            ChildWindowSource = HwndSource.FromHwnd(handle)
            ChildWindowSource.CompositionTarget.BackgroundColor = System.Windows.Media.Colors.Transparent
            ' Failures here are swallowed so that a bad macro path does not reach HIDTimer_Tick's
            ' handler, which would drop the board.
            Try
                ChildHandle =
                    ShellExecuteAny(ChildWindowSource.Handle.ToInt32,
                                    "open", Form1.MacroName.Text, CStr(0), CStr(0), 1)
            Catch ex As Exception
            End Try
        End If
        ' Only the shared fields are zeroed. The indicators keep what this poll drew, and the
        ' board sees the zeros only when SetProtolyzerData next sends them.
        If HidDev.Inputs.DataBuf(HID_CLEAR_KEY) <> 0 Then
            EdgeDetector1 = 0
            EdgeDetector2 = 0
            EdgeDetector3 = 0
            EdgeDetector4 = 0
        End If
        If HidDev.Inputs.DataBuf(HID_FREQ_UP_KEY) <> 0 Then
            ' The bound 2^30-1 keeps FreqOut*1.1 inside Int32. For example, 11185 becomes
            ' CInt(12303.5) = 12304 by banker's rounding. Going down stops at 255 or below.
            If FreqOut < (1073741823) Then
                FreqOut = CInt(FreqOut * 1.1)
            End If
        End If
        If HidDev.Inputs.DataBuf(HID_FREQ_DOWN_KEY) <> 0 Then
            If FreqOut > (255) Then
                FreqOut = CInt(FreqOut / 1.1)
            End If
        End If
        If HidDev.Inputs.DataBuf(HID_VOLT_UP_KEY) <> 0 Then
            ' Steps of 10 counts kept inside the byte range: up stops at 254 and down stops at 1.
            If DACOut < (245) Then
                DACOut += 10
            End If
        End If
        If HidDev.Inputs.DataBuf(HID_VOLT_DOWN_KEY) <> 0 Then
            If DACOut > (10) Then
                DACOut -= 10
            End If
        End If

        ' Saved after the key handling, so a key-changed DACOut or FreqOut counts as already shown
        ' and is not redrawn from the board on the next poll unless the board reports something
        ' else.
        DACOutOld = DACOut
        FreqOutOld = FreqOut
        EdgeDetector4Old = EdgeDetector4
        EdgeDetector3Old = EdgeDetector3
        EdgeDetector2Old = EdgeDetector2
        EdgeDetector1Old = EdgeDetector1
        TriangleNotSineOld = TriangleNotSine
        ADCInput1Old = ADCInput1
        ADCInput2Old = ADCInput2
        ADCInput3Old = ADCInput3
        ADCInput4Old = ADCInput4
        VddOld = Vdd
        AXDigitalInputsOld = AXDigitalInputs
        DontSendOut = False
    End Sub

    ''' <summary>
    ''' The order matters. Polls are muted and the timer stopped, the board is told to enter its
    ''' bootloader (the read-back is skipped for that request), a configuration is picked, and then
    ''' polling restarts. Reads stay muted for another 500 ms before the UI resumes.
    ''' </summary>
    Public Sub ProtoReconfigure(ChosenConfig As Int32)
        GlobalIgnore = 1
        HIDTimer.Stop()
        Splash.Show()
        ' Has no effect if DontSendOut was left True by an earlier early-exit poll, or if no board
        ' is connected.
        SetProtolyzerData(BOOTLOAD, NO_CLEAR)
        InitBootloader()
        DelayMS(275)
        PickConfig(ChosenConfig)
        CloseBootloader()
        Splash.Hide()
        HIDTimer.Start()
        DelayMS(500)
        GlobalIgnore = 0
    End Sub

    ''' <summary>
    ''' Formats the label in Hz, kHz, MHz or GHz by magnitude, then picks the range button and
    ''' multiplier so the slider value tFreq/multiplier falls in [1,10) for 1 Hz and above. For
    ''' example, 2500 Hz shows "2.500kHz", checks X10K and sets the slider to 2.5.
    ''' </summary>
    Public Sub SetScreenFromFrequency(tFreq As Single)
        Dim multiplier, MakeUnits As Single
        Dim MakeUnitsString As String
        MakeUnits = tFreq ' because of a bug in VS
        ' Above 1 MHz the range is always X10M, so the slider can exceed 10.
        If Math.Abs(tFreq) <= 1000.0# Then
            MakeUnits = (MakeUnits)
            MakeUnitsString = Format(MakeUnits, "##0.00") & "Hz"
        ElseIf Math.Abs(MakeUnits) <= 1000000.0# Then
            MakeUnits = (MakeUnits / 1000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.000") & "kHz"
        ElseIf Math.Abs(MakeUnits) <= 1000000000.0# Then
            MakeUnits = (MakeUnits / 1000000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.000000") & "MHz"
        Else
            MakeUnits = (MakeUnits / 1000000000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.0###") & "GHz"
        End If
        Form1.FreqLabel.Content = MakeUnitsString

        If tFreq < 1.0 Then
            multiplier = 0.1
            Form1.X1.IsChecked = True
        ElseIf tFreq < 10.0 Then
            multiplier = 1.0
            Form1.X10.IsChecked = True
        ElseIf tFreq < 100.0 Then
            multiplier = 10.0
            Form1.X100.IsChecked = True
        ElseIf tFreq < 1000.0 Then
            multiplier = 100.0
            Form1.X1K.IsChecked = True
        ElseIf tFreq < 10000.0 Then
            multiplier = 1000.0
            Form1.X10K.IsChecked = True
        ElseIf tFreq < 100000.0 Then
            multiplier = 10000.0
            Form1.X100K.IsChecked = True
        ElseIf tFreq < 1000000.0 Then
            multiplier = 100000.0
            Form1.X1M.IsChecked = True
        Else
            multiplier = 1000000.0
            Form1.X10M.IsChecked = True
        End If
        Form1.FreqSlider.Value = tFreq / multiplier
    End Sub

    ''' <summary>
    ''' Same label formatting as SetScreenFromFrequency, but it keeps whichever range is checked
    ''' instead of choosing one. For example, 1000 Hz gives slider 1.0 under X10K and 10 under X1K.
    ''' </summary>
    Public Sub SetSliderFromFrequency(tFreq As Single)
        Dim multiplier, MakeUnits As Single
        Dim MakeUnitsString As String

        MakeUnits = tFreq ' because of a bug in VS
        If Math.Abs(tFreq) <= 1000.0# Then
            MakeUnits = (MakeUnits)
            MakeUnitsString = Format(MakeUnits, "##0.00") & "Hz"
        ElseIf Math.Abs(MakeUnits) <= 1000000.0# Then
            MakeUnits = (MakeUnits / 1000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.000") & "kHz"
        ElseIf Math.Abs(MakeUnits) <= 1000000000.0# Then
            MakeUnits = (MakeUnits / 1000000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.000000") & "MHz"
        Else
            MakeUnits = (MakeUnits / 1000000000.0#)
            MakeUnitsString = Format(MakeUnits, "##0.0###") & "GHz"
        End If
        Form1.FreqLabel.Content = MakeUnitsString
        If Form1.X1.IsChecked Then
            multiplier = 0.1
        ElseIf Form1.X10.IsChecked Then
            multiplier = 1.0
        ElseIf Form1.X100.IsChecked Then
            multiplier = 10.0

        ElseIf Form1.X1K.IsChecked Then
            multiplier = 100.0
        ElseIf Form1.X10K.IsChecked Then
            multiplier = 1000.0
        ElseIf Form1.X100K.IsChecked Then
            multiplier = 10000.0
        ElseIf Form1.X1M.IsChecked Then
            multiplier = 100000.0
        ElseIf Form1.X10M.IsChecked Then
            multiplier = 1000000.0
        Else
            ' With no range checked it falls back to X1K and checks it, so the slider and the
            ' buttons agree.
            Form1.X1K.IsChecked = True
            multiplier = 100.0
        End If
        Form1.FreqSlider.Value = tFreq / multiplier
    End Sub

    ''' <summary>
    ''' Inverse of the decoding in GetProtolyzerData: slider value times the range multiplier in Hz,
    ''' times 2^28 / 24,000,000. For example, slider 10 under X1K gives 11184.8, stored as 11185
    ''' (about 1000.02 Hz).
    ''' </summary>
    Public Sub SetFreqFromGUI()
        Dim tFreqOut As Single
        Try
            tFreqOut = CType(Form1.FreqSlider.Value / 24000000.0# * 268435456.0#, Single)
            ' With no range checked the slider value is used unscaled, unlike
            ' SetSliderFromFrequency's X1K default.
            If Form1.X1.IsChecked Then
                tFreqOut *= 0.1
            ElseIf Form1.X10.IsChecked Then
                tFreqOut *= 1.0
            ElseIf Form1.X100.IsChecked Then
                tFreqOut *= 10.0
            ElseIf Form1.X1K.IsChecked Then
                tFreqOut *= 100.0
            ElseIf Form1.X10K.IsChecked Then
                tFreqOut *= 1000.0
            ElseIf Form1.X100K.IsChecked Then
                tFreqOut *= 10000.0
            ElseIf Form1.X1M.IsChecked Then
                tFreqOut *= 100000.0
            ElseIf Form1.X10M.IsChecked Then
                tFreqOut *= 1000000.0
            End If
            FreqOut = CInt(tFreqOut)
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

End Module
