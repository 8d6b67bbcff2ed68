' Turns filtered packets into aligned two-row text (an RTF string or a plain-text file read back
' as a string), keeps the back/forward history of view positions, and also handles the window
' title, stopwatch profiling, analog channel scaling and loading a CSV of integers. The packet
' dumps repeatedly ask NextMatch for the next packet that passes the filter in SavedVariable for
' the given Index, then lay out each field's label above its value, padding the shorter one so
' both are centred in the same width. The navigation routines share NavigationCurrent,
' NavigationMax and the NavigationPoint arrays, and every change ends by recolouring the two
' buttons through ColorNavigateButtons. The profiler needs ProfileReset, then ProfileStart before
' each run's ProfileTick calls, with PrintProfile reporting per-run averages.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media

Partial Module Utils

    ''' <summary>
    ''' Builds an RTF document of up to 200 matching packets. For each packet it writes a row of
    ''' labels and a row of values, reading NumberOfFields, FieldLabel and FieldValue as they stand
    ''' after NextMatch returns. Each field gets a colour index from 1 to 12 from its label.
    ''' </summary>
    Public Function ConvertPacketsToRTFold(ByRef Index As Byte) As String

        Dim PacketText(512) As String
        Dim pl As Integer
        Dim pv As Integer
        Dim t As Integer
        Dim n As Integer

        Dim Temp1 As Integer
        Dim Temp2 As Integer
        Dim Temp3 As Integer

        Dim LeadingSpaces As Integer
        Dim TrailingSpaces As Integer

        Dim linestr As String

        ' The colour table holds the 16 QBColor colours at RTF indices 0 to 15, so \cf15 and
        ' \highlight15 refer to QBColor(15), and the per-field indices 1 to 12 pick from the same
        ' table.
        linestr = "{\rtf1\ansi{\fonttbl\f0\fmodern Courier New;}\f0\pard\fs16{\colortbl"
        Dim c As Integer
        c = 0
        Do
            n = QBColor(c)
            ' QBColor returns the colour as an integer with red in the low byte, green in the next
            ' byte and blue in the third, so the three masks pull out the channels in RTF order.
            Temp1 = n And &HFF
            Temp2 = (Int(n / 256) And &HFF)
            Temp3 = (Int(n / 65536) And &HFF)

            ' Str puts a leading space before positive numbers, and Mid(..., 2) removes it, so 128
            ' becomes "128" rather than " 128".
            linestr &= "\red" & Mid(Str(Temp1), 2) & "\green" & Mid(Str(Temp2), 2) & "\blue" & Mid(Str(Temp3), 2) & ";"
            c += 1
        Loop While c <= 15
        linestr &= "}"

        Dim lastsample As Integer
        lastsample = 2000000000

        Dim packetcount As Integer
        packetcount = 200
        Dim startpacket As Integer
        startpacket = 0

        ' filter parameters
        Dim startsample As Integer
        startsample = -1

        Dim x As Integer
        c = 0
        For t = 0 To packetcount - 1
            System.Windows.Forms.Application.DoEvents()
            If SavedVariable.FilterOn(Index) = True Then
                startpacket = NextMatch(Index, startpacket,
                                                                SavedVariable.FilterLabel1(Index), SavedVariable.FilterValue1(Index), SavedVariable.FilterOp1(Index),
                                                                SavedVariable.FilterLabel2(Index), SavedVariable.FilterValue2(Index), SavedVariable.FilterOp2(Index),
                                                                SavedVariable.FilterLabel3(Index), SavedVariable.FilterValue3(Index), SavedVariable.FilterOp3(Index),
                                                                SavedVariable.FilterLabel4(Index), SavedVariable.FilterValue4(Index), SavedVariable.FilterOp4(Index),
                                                                SavedVariable.FilterOperator(Index))
            Else
                startpacket = NextMatch(Index, startpacket,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               0)
            End If

            ' A result of -1 means no further packet matches, so the dump ends early with fewer
            ' than packetcount packets.
            If startpacket = -1 Then Exit For
            ' need to convert the comma list into a rtf
            linestr &= "\par " & vbCr

            ' The last two fields are left out, because the loop stops at NumberOfFields - 3.
            For x = 0 To NumberOfFields - 3
                pl = Len(FieldLabel(x))
                pv = Len(FieldValue(x))
                ' For a non-negative OLE colour, Mod 12 gives 0 to 11, and adding 1 keeps the
                ' index clear of entry 0 in the colour table.
                n = (System.Drawing.ColorTranslator.ToOle(CalcUniqueColorDrawing(FieldLabel(x))) Mod 12) + 1

                ' A label at least as long as its value is written in colour 15 on a
                ' field-coloured highlight. A shorter label is centred between tildes drawn in the
                ' field colour on the same highlight, so the padding blends into the background.
                If pl >= pv Then
                    linestr &= "{\cf15\highlight" & Mid(Str(n), 2) & " "
                    linestr &= ReplaceSpaces(FieldLabel(x), n)
                Else
                    ' Padding example: label "ID" (2 characters) over value "0x1A3" (5 characters)
                    ' gives 1 leading and 2 trailing tildes. Any odd leftover goes to the trailing
                    ' side.
                    LeadingSpaces = (Int((pv - pl) / 2))
                    TrailingSpaces = pv - pl - LeadingSpaces
                    linestr &= "{\cf" & Mid(Str(n), 2) & "\highlight" & Mid(Str(n), 2) & " "
                    linestr &= New String("~", LeadingSpaces)
                    linestr &= "\cf15\highlight" & Mid(Str(n), 2) & " "
                    linestr &= ReplaceSpaces(FieldLabel(x), n)
                    linestr &= "\cf" & Mid(Str(n), 2) & "\highlight" & Mid(Str(n), 2) & " "
                    linestr &= New String("~", TrailingSpaces)
                End If
                linestr &= "} "
            Next

            linestr &= "\par " & vbCr

            For x = 0 To NumberOfFields - 3
                pl = Len(FieldLabel(x))
                pv = Len(FieldValue(x))
                n = (System.Drawing.ColorTranslator.ToOle(CalcUniqueColorDrawing(FieldLabel(x))) Mod 12) + 1
                ' The value row reverses the scheme: the value is in the field colour on a colour
                ' 15 highlight, and the padding is colour 15 on colour 15, so each value lines up
                ' under its label.
                If pl <= pv Then
                    linestr &= "{\highlight15\cf" & Mid(Str(n), 2) & " "
                    linestr &= ReplaceSpaces(FieldValue(x), 15)
                Else
                    LeadingSpaces = (Int((pl - pv) / 2))
                    TrailingSpaces = pl - pv - LeadingSpaces
                    linestr &= "{\highlight15\cf15 "
                    linestr &= New String("~", LeadingSpaces)
                    linestr &= "\highlight15\cf" & Mid(Str(n), 2) & " "
                    linestr &= ReplaceSpaces(FieldValue(x), 15)
                    linestr &= "\highlight15\cf15 "
                    linestr &= New String("~", TrailingSpaces)
                End If
                linestr &= "} "
            Next
            linestr &= "\par " & vbCr
            lastsample = SavedVariable.PacketSample
            startpacket += 1
        Next

        linestr &= "}"

        Return linestr

    End Function

    ''' <summary>
    ''' Writes every matching packet as plain text to rtf.txt in DefaultDataPath, then returns that
    ''' file's whole contents. Here each packet's fields come straight from its entry in
    ''' PacketStrings, not from the shared field arrays.
    ''' </summary>
    Public Function ConvertPacketsToText(ByRef Index As Byte) As String

        Dim PacketText(512) As String
        Dim pl As Integer
        Dim pv As Integer
        Dim t As Integer
        Dim n As Integer
        Dim line As Integer

        Dim Temp1 As Integer
        Dim Temp2 As Integer
        Dim Temp3 As Integer

        Dim LeadingSpaces As Integer
        Dim TrailingSpaces As Integer

        Dim linestr As String
        line = 0
        linestr = ""
        ' File number 1 stays open until FileClose after the loop, and every Print and PrintLine
        ' in this function writes to it.
        FileOpen(1, DefaultDataPath & "rtf.txt", OpenMode.Output)

        Dim lastsample As Long
        lastsample = 2000000000

        Dim packetcount As Integer
        ' This count is only an upper bound; the loop really ends when NextMatch returns -1.
        packetcount = 800000000
        Dim startpacket As Integer
        ' NextMatch searches from the packet after the one it is given, so -1 starts at packet 0.
        startpacket = -1

        ' filter parameters
        Dim startsample As Integer
        startsample = -1

        Dim x As Integer
        Dim p As Integer
        Dim c As Integer

        For p = 0 To packetcount - 1
            System.Windows.Forms.Application.DoEvents()
            If SavedVariable.FilterOn(Index) = True Then
                startpacket = NextMatch(Index, startpacket,
                                                                SavedVariable.FilterLabel1(Index), SavedVariable.FilterValue1(Index), SavedVariable.FilterOp1(Index),
                                                                SavedVariable.FilterLabel2(Index), SavedVariable.FilterValue2(Index), SavedVariable.FilterOp2(Index),
                                                                SavedVariable.FilterLabel3(Index), SavedVariable.FilterValue3(Index), SavedVariable.FilterOp3(Index),
                                                                SavedVariable.FilterLabel4(Index), SavedVariable.FilterValue4(Index), SavedVariable.FilterOp4(Index),
                                                                SavedVariable.FilterOperator(Index))
            Else
                startpacket = NextMatch(Index, startpacket,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               "", "", 0,
                                                               0)
            End If

            If startpacket = -1 Then Exit For

            PrintLine(1, vbCrLf)

            Dim A1 As String()
            ' A packet string holds alternating label,value items, so pair x sits at indexes 2x
            ' and 2x+1. For example, 10 items give 5 pairs, and the loops print pairs 0 to 2.
            A1 = PacketStrings(startpacket).Split(",")
            NumberOfFields = (A1.Count / 2)

            Dim label As String
            Dim value As String

            For x = 0 To NumberOfFields - 3

                ' The first pair is relabelled as the layer, and its value becomes the packet
                ' number plus a time string built from that pair's numeric value.
                If x = 0 Then
                    label = "Layer: " + A1(x * 2)
                    value = "Packet:" & startpacket & "  Time:" & TimeString_Renamed(Val(A1(x * 2 + 1)))
                Else
                    label = A1(x * 2)
                    value = A1(x * 2 + 1)
                End If

                pl = Len(label)
                pv = Len(value)
                n = (System.Drawing.ColorTranslator.ToOle(CalcUniqueColorDrawing(label)) Mod 12) + 1

                ' Spaces centre the shorter of label and value in the same way as the RTF
                ' version's tildes. The single space written after each field separates the
                ' columns.
                If pl >= pv Then
                    Print(1, label)
                Else
                    LeadingSpaces = (Int((pv - pl) / 2))
                    TrailingSpaces = pv - pl - LeadingSpaces
                    Print(1, New String(" ", LeadingSpaces))
                    Print(1, label)
                    Print(1, New String(" ", TrailingSpaces))
                End If

                Print(1, " ")
            Next

            ' PrintLine adds its own line ending after vbCrLf, so this both ends the label row and
            ' leaves a blank line.
            PrintLine(1, vbCrLf)
            For x = 0 To NumberOfFields - 3

                If x = 0 Then
                    label = "Layer: " + A1(x * 2)
                    value = "Packet:" & startpacket & "  Time:" & TimeString_Renamed(Val(A1(x * 2 + 1)))
                Else
                    label = A1(x * 2)
                    value = A1(x * 2 + 1)
                End If
                pl = Len(label)
                pv = Len(value)
                n = (System.Drawing.ColorTranslator.ToOle(CalcUniqueColorDrawing(label)) Mod 12) + 1
                If pl <= pv Then
                    Print(1, value)
                Else
                    LeadingSpaces = (Int((pl - pv) / 2))
                    TrailingSpaces = pl - pv - LeadingSpaces
                    Print(1, New String(" ", LeadingSpaces))
                    Print(1, value)
                    Print(1, New String(" ", TrailingSpaces))
                End If
                Print(1, " ")
            Next
            PrintLine(1, vbCrLf)
            lastsample = SavedVariable.PacketSample
        Next

        FileClose(1)
        Return My.Computer.FileSystem.ReadAllText(DefaultDataPath & "rtf.txt")

    End Function

    ''' <summary>
    ''' Paints the back button DarkCyan when there is an earlier point to return to and the forward
    ''' button DarkCyan when a later point exists. Otherwise each button is LightGray.
    ''' </summary>
    Public Sub ColorNavigateButtons()

        Dim brush As LinearGradientBrush

        Dim Mcolor1 As Color
        Dim Mcolor2 As Color

        If NavigationCurrent > 0 Then
            Mcolor1 = System.Windows.Media.Colors.DarkCyan
        Else
            Mcolor1 = System.Windows.Media.Colors.LightGray
        End If

        ' The diagonal gradient stays solid up to the midpoint, then fades to white at the
        ' bottom-right corner.
        brush = New LinearGradientBrush()
        brush.StartPoint = New System.Windows.Point(0, 0)
        brush.EndPoint = New System.Windows.Point(1, 1)
        brush.GradientStops.Clear()

        ' Create start color. 
        brush.GradientStops.Add(
               New GradientStop(Mcolor1, 0.0))

        ' Create middle color. 
        brush.GradientStops.Add(
               New GradientStop(Mcolor1, 0.5))

        ' Create end color. 
        brush.GradientStops.Add(
               New GradientStop(System.Windows.Media.Colors.White, 1.0))

        brush.Opacity = 1.0
        ' Freezing makes the brush read-only, and a fresh brush is built for each button.
        brush.Freeze()

        Form1.BackButtonBack.Background = brush


        If NavigationCurrent < NavigationMax Then
            Mcolor2 = System.Windows.Media.Colors.DarkCyan
        Else
            Mcolor2 = System.Windows.Media.Colors.LightGray
        End If

        brush = New LinearGradientBrush()
        brush.StartPoint = New System.Windows.Point(0, 0)
        brush.EndPoint = New System.Windows.Point(1, 1)
        brush.GradientStops.Clear()

        ' Create start color. 
        brush.GradientStops.Add(
               New GradientStop(Mcolor2, 0.0))

        ' Create middle color. 
        brush.GradientStops.Add(
               New GradientStop(Mcolor2, 0.5))

        ' Create end color. 
        brush.GradientStops.Add(
               New GradientStop(System.Windows.Media.Colors.White, 1.0))

        brush.Opacity = 1.0
        brush.Freeze()

        Form1.ForeButtonBack.Background = brush

        Form1.BackButton.Content = "  <<<  "
        Form1.ForwardButton.Content = "  >>>  "

    End Sub

    ''' <summary>
    ''' Records the current centre sample and scroll scale as a new history point. Moving the index
    ''' forward and setting NavigationMax to it drops any forward history, just as a browser does
    ''' after going back.
    ''' </summary>
    Public Sub AddNavigationPoint()

        Dim NavigationSteps As Integer = 5
        NavigationCurrent = NavigationCurrent + 1
        NavigationMax = NavigationCurrent
        NavigationPointSample(NavigationCurrent) = SavedVariable.TCenterSample
        NavigationPointScale(NavigationCurrent) = Form1.HScroll1.Value
        ColorNavigateButtons()

        ' When the history fills up, the oldest NavigationSteps (5) entries are dropped by
        ' shifting the rest down. With MaxNavigationPoints = 50, entries 5 to 49 move to 0 to 44,
        ' and both Current and Max become 44.
        If NavigationCurrent >= MaxNavigationPoints - 1 Then

            For t As Integer = 0 To MaxNavigationPoints - NavigationSteps - 1
                NavigationPointSample(t) = NavigationPointSample(t + NavigationSteps)
                NavigationPointScale(t) = NavigationPointScale(t + NavigationSteps)
            Next

            NavigationCurrent = MaxNavigationPoints - NavigationSteps - 1
            NavigationMax = MaxNavigationPoints - NavigationSteps - 1
            ColorNavigateButtons()
        End If

    End Sub

    ''' <summary>
    ''' An index of -1 marks an empty history, so the next AddNavigationPoint writes slot 0 and both
    ''' buttons show as unavailable.
    ''' </summary>
    Public Sub ClearNavigationPoints()

        Dim NavigationSteps As Integer = 20
        NavigationCurrent = -1
        NavigationMax = -1
        ColorNavigateButtons()

    End Sub

    ''' <summary>
    ''' Steps back one point only if one exists. It restores that point's scroll value and scale,
    ''' centres the view on the point's sample, then redraws. The buttons are recoloured even when
    ''' nothing moved.
    ''' </summary>
    Public Sub GoBackwards()


        If NavigationCurrent > 0 Then
            NavigationCurrent = NavigationCurrent - 1
            Form1.HScroll1.Value = NavigationPointScale(NavigationCurrent)
            SetHorizontalScale(Form1.HScroll1.Value)
            CenterScreenAroundSample(NavigationPointSample(NavigationCurrent))

            DrawWaves()
        End If

        ColorNavigateButtons()

    End Sub

    ''' <summary>
    ''' Mirrors GoBackwards, moving forward only while there are later points up to NavigationMax.
    ''' </summary>
    Public Sub GoForwards()

        If NavigationCurrent < NavigationMax Then
            NavigationCurrent = NavigationCurrent + 1
            Form1.HScroll1.Value = NavigationPointScale(NavigationCurrent)
            SetHorizontalScale(Form1.HScroll1.Value)
            CenterScreenAroundSample(NavigationPointSample(NavigationCurrent))

            DrawWaves()
        End If

        ColorNavigateButtons()

    End Sub

    ''' <summary>
    ''' The title reads "name - PodString", and " - SaveFilename" is added once a file name is set.
    ''' The name becomes "GalmeVio Pro" when the check returns True.
    ''' </summary>
    Public Sub SetTitle()

        AppNameString = "GalmeVio"
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() = True Then AppNameString = "GalmeVio Pro"
        If SaveFilename = "" Then
            Form1.Title = AppNameString & " - " & PodString
        Else
            Form1.Title = AppNameString & " - " & PodString & " - " & SaveFilename
        End If

    End Sub

    ''' <summary>
    ''' Clears the 100 timing slots and the run count, so later averages start from zero.
    ''' </summary>
    Public Sub ProfileReset()
        Dim t As Integer

        For t = 0 To 99
            ProfilePoint(t) = 0
            ProfilePointString(t) = ""
        Next
        ProfileIndex = 0
        ProfileCount = 0
    End Sub

    ''' <summary>
    ''' Each call counts one more run so PrintProfile can average over runs, and it takes the
    ''' current stopwatch reading as the baseline for the first tick.
    ''' </summary>
    Public Sub ProfileStart()

        ProfileLastTick = 0
        ProfileIndex = 0
        ProfileCount = ProfileCount + 1

        _stopwatch.Start()
        ProfileLastTick = _stopwatch.ElapsedMilliseconds

    End Sub

    ''' <summary>
    ''' Adds the time since the previous tick, or since ProfileStart, to slot ProfileIndex. Slot k
    ''' therefore sums the k-th interval over all runs. Only the first label given for a slot is
    ''' kept.
    ''' </summary>
    Public Sub ProfileTick(pStr As String)
        Dim DeltaTick As Long
        Dim currenttick As Long

        ' Recording stops once the index passes 1000.
        If ProfileIndex > 1000 Then Exit Sub

        currenttick = _stopwatch.ElapsedMilliseconds
        DeltaTick = currenttick - ProfileLastTick

        ProfilePoint(ProfileIndex) += DeltaTick
        If ProfilePointString(ProfileIndex) = "" Then ProfilePointString(ProfileIndex) = pStr
        ProfileLastTick = currenttick
        ProfileIndex += 1


    End Sub

    ''' <summary>
    ''' Shows each labelled slot's average time per run, their total, a frame rate derived from that
    ''' total, and the WPF rendering tier.
    ''' </summary>
    Public Sub PrintProfile()
        Dim s As String = ""
        Dim t As Integer
        Dim buildup As Double = 0
        Dim f As Double

        ' Running a full collection before building the report keeps pending garbage from skewing
        ' what follows.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()

        For t = 0 To 99
            If ProfilePointString(t) <> "" Then
                ' Averages are cut down to one decimal place. For example, 257 ms over 10 runs
                ' gives 25.7.
                f = Int((ProfilePoint(t) / ProfileCount) * 10) / 10
                s = s & ProfilePointString(t) & "  " & Str(f) & vbCrLf
                buildup += f
            End If
        Next
        s = s & "Total  " & Str(buildup) & vbCrLf
        ' The frame rate is 1000 divided by the total in milliseconds, truncated: a total of 25.7
        ' gives Int(38.9) = 38.
        s = s & "FPS  " & Str(Int((1 / buildup) * 1000)) & vbCrLf
        ' The tier value is kept in the high word of RenderCapability.Tier, so shifting right by
        ' 16 gives 0, 1 or 2.
        s &= "Render Tier  " & Str(System.Windows.Media.RenderCapability.Tier >> 16) & vbCrLf
        MessageBox.Show(s)
    End Sub

    ''' <summary>
    ''' Channel 1 uses the CH1 slope and offset, and any other channel number falls through to CH2.
    ''' </summary>
    Function AnalogChannelValueSingle(Volts As Single, channel As Integer) As Single
        If channel = 1 Then
            Return (AnalogValueScaled(Volts, SavedVariable.CH1ScaleSlope, SavedVariable.CH1ScaleOffset))
        Else
            Return (AnalogValueScaled(Volts, SavedVariable.CH2ScaleSlope, SavedVariable.CH2ScaleOffset))
        End If

    End Function

    ''' <summary>
    ''' The format "##0.0#" keeps at least one and at most two decimals, so 3.14159 shows as "3.14"
    ''' and 2 as "2.0". The units are appended directly with no space.
    ''' </summary>
    Function AnalogChannelValue(Volts As Single, channel As Integer) As String
        If channel = 1 Then
            Return (Format(AnalogValueScaled(Volts, SavedVariable.CH1ScaleSlope, SavedVariable.CH1ScaleOffset), "##0.0#") & SavedVariable.CH1Units)
        Else
            Return (Format(AnalogValueScaled(Volts, SavedVariable.CH2ScaleSlope, SavedVariable.CH2ScaleOffset), "##0.0#") & SavedVariable.CH2Units)
        End If

    End Function


    Function AnalogChannelValueWithoutUnits(Volts As Single, channel As Integer) As String
        If channel = 1 Then
            Return (Format(AnalogValueScaled(Volts, SavedVariable.CH1ScaleSlope, SavedVariable.CH1ScaleOffset), "##0.0#"))
        Else
            Return (Format(AnalogValueScaled(Volts, SavedVariable.CH2ScaleSlope, SavedVariable.CH2ScaleOffset), "##0.0#"))
        End If

    End Function

    ''' <summary>
    ''' Reads the first field of each CSV row as a UInt32 into buffer and returns how many values
    ''' were stored. The buffer is filled from index 0 and is not resized here.
    ''' </summary>
    Function ParseDigitalSignalGenerator(fname As String, ByRef buffer() As UInt32) As Integer
        Dim i As Integer = 0

        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(fname)

            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(",")
            Dim currentRow As String()

            ' Loop through all fields in the file. 
            ' If any lines are corrupt, skip them and continue parsing. 
            While Not MyReader.EndOfData
                Try

                    currentRow = MyReader.ReadFields()

                    ' Only a successfully converted row advances i, so a skipped row leaves no gap
                    ' in the buffer.
                    buffer(i) = Convert.ToUInt32(currentRow.GetValue(0))
                    i += 1
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                Catch ex1 As FileNotFoundException
                Catch ex2 As Security.SecurityException
                Catch ex3 As PathTooLongException
                Catch ex4 As UnauthorizedAccessException

                Catch
                    ' Any exception not listed above ends the parse with -1. This includes a
                    ' non-numeric or negative field rejected by Convert.ToUInt32, or a row count
                    ' that runs past the end of buffer.
                    Return -1
                End Try
            End While
        End Using

        Return (i)
    End Function
End Module
