' Builds the two text views of decoded traffic and a few display helpers. FillDecodeList merges
' the per-bus decode lists into at most 80 rows in time order. PlaceCursorsOnDecodeList then
' outlines the rows where the X1, X2 and trigger times fall. DrawAllPackets lays out filtered
' packets as clickable stacks in columns, with the same cursor markers. Clicking a packet runs
' PacketDown, which moves a cursor, recentres the waveform through CenterScreenAroundSample and
' redraws the packets from the stored HighlightedPacket; the remaining routines set the window
' background, refresh the analog scale legends and clear the spectrum buffers, all through shared
' state in Globals.SavedVariable and Globals.Form1.
Option Strict Off
Option Explicit On
Imports ZennoFen
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports Controls = System.Windows.Controls

Partial Module Draw


    ''' <summary>
    ''' Carried in each packet panel's Tag, so PacketDown can recover which packet was clicked and
    ''' the sample time to move a cursor to.
    ''' </summary>
    Public Class PacketInfo
        ''' <summary>
        ''' Sample time of the packet, parsed from entry 1 of its comma-separated packet string.
        ''' </summary>
        Public Sample As Long
        ''' <summary>
        ''' Index of the packet in PacketStrings.
        ''' </summary>
        Public Packet As Integer
    End Class


    ''' <summary>
    ''' Lists decode events from StartSample onward. It merges each in-use bus's two decode lists by
    ''' start sample, so rows come out in time order. Each row is a coloured label whose Tag holds
    ''' its sample, which PlaceCursorsOnDecodeList reads back at the end.
    ''' </summary>
    Public Sub FillDecodeList(ByVal StartSample As Long)

        Dim DecodeListBoxLabel As Controls.Label
        Dim DecodeListBoxString As String
        Dim TimeOfLastEvent As Long = 0
        ' The loop stops as soon as the 80th label has been added.
        Dim MaxDecodeListBoxItems As Integer = 80
        Dim ListBoxItems As Integer = 0
        Dim BoxHeight As Integer = 25
        Dim LineSpacing As Integer = 5
        Dim Margin1 As Integer = 0
        Dim AspectRatio As Single = 0.0!
        Dim NameControlWidth As Integer = NAME_CONTROL_WIDTH 'This control display the Name of the signal ("Clock", "Data", etc.)
        Dim ControlWidth As Integer 'This control displays the bit and field information
        Dim NameRGB As System.Drawing.Color
        Dim RGB As System.Drawing.Color
        Dim ControlLeft1 As Integer = 10
        Dim ControlLeft2 As Integer

        Dim CurrentBus As Integer = -1
        Dim CurrentSig As Integer = -1
        Dim AnyMemberOfDecodeListHasRun(,) As Boolean
        Dim DecodeListEnumerator(,) As List(Of Globals.Element).Enumerator
        Dim TimeSig, Timebase, TimeOfText As Long
        Dim ThisTime As Long = -1
        Dim Packet As Integer = 0
        Dim PacketIndex As Integer
        Dim BusNum As Integer
        Dim SigNum As Integer
        Dim SigType As Byte = 0
        Dim AsyncBaud As Integer = 0
        Dim AsyncBit As Byte = 0
        Dim BytesDisplayed() As String
        Dim ControlHeight As Integer
        Dim NameControlHeight As Integer
        Dim SignalName As String
        Dim BinaryString As String
        Dim BitStringLength As Integer
        Dim LastClockEdge As String
        Dim TotalFieldText As String
        Dim Title As String
        Dim ThisSig As String
        Dim PrevClockEdge As Boolean


        ' Old rows are removed first, so each call rebuilds the whole list.
        Globals.Form1.DecodeListBox.Children.Clear()

        'Fill a list of enumerators for each signal in the decode so the X1/X2 cursor will be accurate
        ReDim DecodeListEnumerator(32, 1)

        'AnyMemberOfDecodeListHasRun tells you if you have moved past the end of a DecodeList.  Move your enumerator if AnyMemberOfDecodeListHasRun=false
        ReDim AnyMemberOfDecodeListHasRun(32, 1)

        ' Buses 0 to 31 each have two decode lists, 0 and 1, with one enumerator and one exhausted
        ' flag per list. List(Of T).Enumerator is a structure, so it is advanced through the array
        ' element itself; a copy in a local would move only the copy. A flag of True means Current
        ' no longer holds a valid element.
        For BusNum = 0 To 31
            If Globals.SavedVariable.WaveInUse(BusNum) = True Then
                AnyMemberOfDecodeListHasRun(BusNum, 0) = False
                AnyMemberOfDecodeListHasRun(BusNum, 1) = False
                ' MoveNext is called once up front so Current points at the first element; an
                ' empty list is flagged exhausted at once.
                DecodeListEnumerator(BusNum, 0) = DecodeList(BusNum, 0).GetEnumerator
                If DecodeListEnumerator(BusNum, 0).MoveNext = False Then 'We already ran past the end of the decode with .movenext
                    AnyMemberOfDecodeListHasRun(BusNum, 0) = True
                End If

                DecodeListEnumerator(BusNum, 1) = DecodeList(BusNum, 1).GetEnumerator
                If DecodeListEnumerator(BusNum, 1).MoveNext = False Then 'We already ran past the end of the decode with .movenext
                    AnyMemberOfDecodeListHasRun(BusNum, 1) = True
                End If

            End If
        Next

        'Now garbage out the DecodeList entries before the start sample
        For BusNum = 0 To 31
            If Globals.SavedVariable.WaveInUse(BusNum) = True Then
                'Skip the buses whose type has no entries in this list
                If Globals.SavedVariable.BusType(BusNum) <> 0 AndAlso Globals.SavedVariable.BusType(BusNum) <> 100 Then
                    ' Advances the list to its first element starting at or after StartSample. For
                    ' example, with StartSample 1000 and elements at 400, 900 and 1200, the
                    ' enumerator stops on 1200; if no element reaches 1000, the list is flagged
                    ' exhausted.
                    Do Until DecodeListEnumerator(BusNum, 0).Current.StartSample >= StartSample
                        If DecodeListEnumerator(BusNum, 0).MoveNext = False Then
                            AnyMemberOfDecodeListHasRun(BusNum, 0) = True
                            Exit Do
                        End If
                    Loop
                    Do Until DecodeListEnumerator(BusNum, 1).Current.StartSample >= StartSample
                        If DecodeListEnumerator(BusNum, 1).MoveNext = False Then
                            AnyMemberOfDecodeListHasRun(BusNum, 1) = True
                            Exit Do
                        End If
                    Loop
                End If
            End If
        Next

        'do through each element in DecodeList if there is room
        'Make sure you start in the right place
        'load Decode_List_Box with exactly as many characters as the width of the box will display
        PrevClockEdge = True

        ' Merge step: each pass picks the earliest current element across all unexhausted lists,
        ' emits one row for it and then advances only that list.
        While True

            ' Starts above any expected sample value, so the first available element always
            ' replaces it.
            Dim NextTime As Long = 300000000000000
            Dim NextBus As Integer
            Dim NextSig As Integer
            Dim NewFound As Boolean = False
            Dim ThisLabel As Controls.Label

            Dim TimeStampString As Long
            ' The comparison is strict, so on equal start samples the lower bus wins and, within
            ' one bus, list 0 beats list 1. Example: bus 3 list 1 and bus 5 list 0, both at 500,
            ' give bus 3.
            For SigNum = 0 To 31

                If Globals.SavedVariable.WaveInUse(SigNum) = True Then

                    If (Globals.SavedVariable.BusType(SigNum) <> 0) AndAlso (Globals.SavedVariable.BusType(SigNum) <> 100) Then

                        'If this sig is not in a Decode_List bus then you don't want to fill it

                        If AnyMemberOfDecodeListHasRun(SigNum, 0) = False And DecodeListEnumerator(SigNum, 0).Current.StartSample < NextTime Then
                            NewFound = True
                            NextBus = SigNum
                            NextSig = 0
                            NextTime = DecodeListEnumerator(SigNum, 0).Current.StartSample
                        End If

                        If AnyMemberOfDecodeListHasRun(SigNum, 1) = False And DecodeListEnumerator(SigNum, 1).Current.StartSample < NextTime Then
                            NewFound = True
                            NextBus = SigNum
                            NextSig = 1
                            NextTime = DecodeListEnumerator(SigNum, 1).Current.StartSample
                        End If

                    End If
                End If

            Next

            'If we are done with the entire Decode_List box...
            If NewFound = False Then 'No element was found to add
                Exit While
            End If


            ' The first row always shows an absolute time. Later rows show the gap from the row
            ' above, prefixed with "+", unless the Absolute menu item is checked. Example: events
            ' at 1000 and 1250 give the time of 1000, then "+ " and AbsoluteTimeString of 250.
            ' TimeOfLastEvent is updated in both branches so each gap is measured from the
            ' previous row.
            If Globals.Form1.AbsoluteMenu.IsChecked = True Or PrevClockEdge = True Then
                DecodeListBoxString = "  " & SampleTimeValueString(DecodeListEnumerator(NextBus, NextSig).Current.StartSample) & "  " & Globals.SavedVariable.WaveName(NextBus) & "  " & Globals.SavedVariable.BusSignalName(NextBus, NextSig) & "  " & DecodeListEnumerator(NextBus, NextSig).Current.Label
                TimeOfLastEvent = DecodeListEnumerator(NextBus, NextSig).Current.StartSample
                PrevClockEdge = False
            Else
                DecodeListBoxString = "+ " & AbsoluteTimeString(DecodeListEnumerator(NextBus, NextSig).Current.StartSample - TimeOfLastEvent) & "  " & Globals.SavedVariable.WaveName(NextBus) & "  " & Globals.SavedVariable.BusSignalName(NextBus, NextSig) & "  " & DecodeListEnumerator(NextBus, NextSig).Current.Label
                TimeOfLastEvent = DecodeListEnumerator(NextBus, NextSig).Current.StartSample
            End If

            'Some buses need work for their signal colors
            'This changes the color from AliceBlue (default) to a color that must be calculated on the fly.
            If DecodeListEnumerator(NextBus, NextSig).Current.RGB <> System.Drawing.Color.AliceBlue Then
                RGB = DecodeListEnumerator(NextBus, NextSig).Current.RGB
            ElseIf Globals.SavedVariable.BusType(NextBus) = 4 Then
                If NextSig = 0 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.TxAsyncSignal(NextBus))
                End If
                If NextSig = 1 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.RxAsyncSignal(NextBus))
                End If
            ElseIf Globals.SavedVariable.BusType(NextBus) = 5 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.OneWireSignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 2 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.CanSignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 6 Then
                If NextSig = 0 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.MOSISignal(NextBus))
                End If
                If NextSig = 1 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.MISOSignal(NextBus))
                End If
            ElseIf Globals.SavedVariable.BusType(NextBus) = 12 Then
                If NextSig = 0 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.SDIO_CMDsignal(NextBus))
                End If
                If NextSig = 1 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.SDIO_DAT0signal(NextBus))
                End If
            ElseIf Globals.SavedVariable.BusType(NextBus) = 3 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.SDASignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 7 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.SDASignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 8 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.I2SDataSignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 1 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.DPlusSignal(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 9 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.SerialChannel(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 10 Then
                RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.ClockSignals(NextBus))
            ElseIf Globals.SavedVariable.BusType(NextBus) = 11 Then
                If NextSig = 0 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.PS2DataSignal(NextBus))
                End If
                If NextSig = 1 Then
                    RGB = Globals.SavedVariable.SigColor(Globals.SavedVariable.PS2DataSignal(NextBus))
                End If
            Else
                RGB = System.Drawing.Color.DarkCyan 'Set to the odd color that reminds us to set it
            End If

            ThisLabel = New Controls.Label
            ThisLabel.Content = DecodeListBoxString
            ThisLabel.Foreground = System.Windows.Media.Brushes.White
            ThisLabel.Height = 15
            ThisLabel.Padding = New Thickness(0)
            ' Converts the System.Drawing colour into a WPF colour for the brush.
            ThisLabel.Background = New SolidColorBrush(Utils.MediaColorFromDrawingColor(RGB))
            ' PlaceCursorsOnDecodeList reads this back with CLng to decide which rows get a cursor
            ' outline.
            ThisLabel.Tag = DecodeListEnumerator(NextBus, NextSig).Current.StartSample 'This stores the time of this signal.

            Globals.Form1.DecodeListBox.Children.Add(ThisLabel)

            ListBoxItems = ListBoxItems + 1

            ' The limit check comes before the advance, so the list that gave the last row is left
            ' where it is; the enumerators are rebuilt from scratch on the next call anyway.
            If ListBoxItems >= MaxDecodeListBoxItems Then Exit While

            ' When a list runs out, its flag is set so the selection loop stops reading its
            ' Current.
            If Not DecodeListEnumerator(NextBus, NextSig).MoveNext Then
                AnyMemberOfDecodeListHasRun(NextBus, NextSig) = True
            End If


        End While

        ' Outlines are applied only after all rows exist, since each mark depends on the time of
        ' the row before it.
        PlaceCursorsOnDecodeList()

    End Sub


    ''' <summary>
    ''' Example: rows at 100, 200 and 300 with X1 at 150 outline the 200 row. A cursor at 50 or 350
    ''' outlines nothing, because the first row's predecessor is the Long maximum and no row follows
    ''' the last.
    ''' </summary>
    Public Sub PlaceCursorsOnDecodeList()
        ' As DrawAllPackets marks its packets: a cursor's colour goes on the first row whose time
        ' (its Tag) is at or after the cursor, the row before it being earlier. Marks are redone
        ' on each call, since the cursor handlers call this on rows already built.
        Dim PrevRowTime As Long = &H7FFFFFFFFFFFFFFF
        Dim RowTime As Long
        For Each Row As Controls.Label In Globals.Form1.DecodeListBox.Children
            RowTime = CLng(Row.Tag)
            Row.BorderThickness = New Thickness(0)
            ' When two or three times fall on the same row, the later checks overwrite the brush,
            ' so the trigger colour shows over X2, and X2 over X1.
            If PrevRowTime < Globals.SavedVariable.TXCursor And RowTime >= Globals.SavedVariable.TXCursor Then
                Row.BorderBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.XCursorColor))
                Row.BorderThickness = New Thickness(1)
            End If
            If PrevRowTime < Globals.SavedVariable.TOCursor And RowTime >= Globals.SavedVariable.TOCursor Then
                Row.BorderBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.OCursorColor))
                Row.BorderThickness = New Thickness(1)
            End If
            If PrevRowTime < Globals.SavedVariable.TTrigger And RowTime >= Globals.SavedVariable.TTrigger Then
                Row.BorderBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.TriggerColor))
                Row.BorderThickness = New Thickness(1)
            End If
            PrevRowTime = RowTime
        Next
    End Sub

    ''' <summary>
    ''' Sets the first visible sample so that Sample lands at the horizontal middle of PaintGrid,
    ''' with TScale turning pixels into samples. Example: width 800, TScale 4, Sample 10000 give
    ''' TStartingSample 10000 - 400 * 4 = 8400.
    ''' </summary>
    Public Sub CenterScreenAroundSample(ByRef Sample As Long)
        '   Sample: The Sample you want to be in the center of the screen.
        If Globals.Form1.PaintGrid.ActualWidth = 0 Then
            Globals.SavedVariable.TCenterSample = 0
            Exit Sub
        End If
        ' CInt rounds halves to even, so a width of 801 halves to 400.5 and becomes 400.
        Globals.SavedVariable.TStartingSample = Sample - CInt(Globals.Form1.PaintGrid.ActualWidth / 2) * Globals.SavedVariable.TScale
        Globals.SavedVariable.TCenterSample = Sample
    End Sub


    ''' <summary>
    ''' Uses the glass frame when the saved config enables it. If ExtendGlass throws, or glass is
    ''' off, the window gets the same light gray to dim gray gradient instead.
    ''' </summary>
    Public Sub MakeGlassOnForm1()
        If Globals.SavedConfig.GlassOn = True Then
            Try
                VistaGlassHelper.ExtendGlass(Globals.Form1, -1, -1, -1, -1)
                ' The background is made transparent so the extended glass shows through the
                ' client area.
                Globals.Form1.Background = Media.Brushes.Transparent
            Catch ex As Exception
                Dim contGradient As New LinearGradientBrush
                ' Start and end points are in relative units, (0,0) to (1,0), so the gradient runs
                ' left to right across the full width.
                contGradient.StartPoint = New System.Windows.Point(0, 0)
                contGradient.EndPoint = New System.Windows.Point(1, 0)
                contGradient.GradientStops.Clear()
                contGradient.GradientStops.Add(New GradientStop(Colors.LightGray, 0.0))
                contGradient.GradientStops.Add(New GradientStop(Colors.DimGray, 1.0))
                ' Freezing makes the brush unmodifiable, which lets WPF skip change tracking for
                ' it.
                contGradient.Freeze()
                Globals.Form1.Background = contGradient
            End Try
        Else
            Dim cont2ndGradient As New LinearGradientBrush
            cont2ndGradient.StartPoint = New System.Windows.Point(0, 0)
            cont2ndGradient.EndPoint = New System.Windows.Point(1, 0)
            cont2ndGradient.GradientStops.Clear()
            cont2ndGradient.GradientStops.Add(New GradientStop(Colors.LightGray, 0.0))
            cont2ndGradient.GradientStops.Add(New GradientStop(Colors.DimGray, 1.0))
            cont2ndGradient.Freeze()
            Globals.Form1.Background = cont2ndGradient
        End If


    End Sub


    ''' <summary>
    ''' Stores both analog channels' units, scale slope and offset from the settings window. It then
    ''' rewrites each channel's legends for -6, 0 and +6 volts through AnalogChannelValue, whose
    ''' second argument picks channel 1 or 2.
    ''' </summary>
    Public Sub PrintSamples()

        Globals.SavedVariable.CH1Units = Globals.AnalogSettings.CH1UnitsText.Text
        Globals.SavedVariable.CH2Units = Globals.AnalogSettings.CH2UnitsText.Text
        ' Val reads the leading number of the text and gives 0 when there is none, so a blank or
        ' non-numeric field stores 0.
        Globals.SavedVariable.CH1ScaleSlope = Val(Globals.AnalogSettings.CH1ScaleText.Text)
        Globals.SavedVariable.CH2ScaleSlope = Val(Globals.AnalogSettings.CH2ScaleText.Text)
        Globals.SavedVariable.CH1ScaleOffset = Val(Globals.AnalogSettings.CH1OffsetText.Text)
        Globals.SavedVariable.CH2ScaleOffset = Val(Globals.AnalogSettings.CH2OffsetText.Text)
        Globals.AnalogSettings.CH1LowLegend.Text = "-6V = " & AnalogChannelValue(-6, 1)
        Globals.AnalogSettings.CH1ZeroLegend.Text = "  0V = " & AnalogChannelValue(0, 1)
        Globals.AnalogSettings.CH1HighLegend.Text = "+6V = " & AnalogChannelValue(6, 1)
        Globals.AnalogSettings.CH2LowLegend.Text = "-6V = " & AnalogChannelValue(-6, 2)
        Globals.AnalogSettings.CH2ZeroLegend.Text = "  0V = " & AnalogChannelValue(0, 2)
        Globals.AnalogSettings.CH2HighLegend.Text = "+6V = " & AnalogChannelValue(6, 2)

    End Sub




    ''' <summary>
    ''' MouseDown handler that DrawAllPackets attaches to each packet panel; the sender's Tag is the
    ''' PacketInfo set there. Option Strict Off lets Tag be read from an Object through late
    ''' binding.
    ''' </summary>
    Public Sub PacketDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Input.MouseEventArgs)


        Dim ThisPacketInfo As PacketInfo = eventSender.Tag
        Dim ThisTime As Long = ThisPacketInfo.Sample

        ' LeftButton and RightButton are MouseButtonState values converted to Boolean, so only
        ' Pressed counts as True. Left moves the X1 cursor (TXCursor) and right the X2 cursor
        ' (TOCursor); each then recentres the waveform on the packet and redraws it.
        If eventArgs.LeftButton Then
            Globals.SavedVariable.TXCursor = ThisTime
            CenterScreenAroundSample(Globals.SavedVariable.TXCursor)
            DrawWaves()
        ElseIf eventArgs.RightButton Then
            Globals.SavedVariable.TOCursor = ThisTime
            CenterScreenAroundSample(Globals.SavedVariable.TOCursor)
            DrawWaves()
        End If

        ' Redraws from HighlightedPacket, the start that DrawAllPackets stored last, so the list
        ' keeps its position while its markers move. This also runs when neither button matched,
        ' such as a middle click.
        DrawAllPackets(HighlightedPacket)

    End Sub


    ''' <summary>
    ''' Fills PPWindow with up to 1000 packets from StartPacket, each chosen by NextMatch under
    ''' filter set 0, and lays them out in columns until finished columns pass the viewport width.
    ''' Each packet panel gets a PacketInfo Tag and the PacketDown handler.
    ''' </summary>
    Public Sub DrawAllPackets(ByVal StartPacket As Integer)
        Dim PrevPacketTime As Long = &H7FFFFFFFFFFFFFFF
        Dim ControlWidth As Integer
        Dim PacketString As String = ""
        Dim PacketLabel As Controls.Label
        Dim NumberOfPacketsDisplayed As Integer = 1000
        Dim ThisPacketTime As Long
        Dim PacketStringArray() As String
        ' The panel is made twice the viewport width and laid out at once, so ActualWidth already
        ' holds that width when the scroll bar maximum is read from it.
        Globals.Form1.PPWindow.Width = Globals.Form1.PPScrollViewer.ViewportWidth * 2
        Globals.Form1.PPWindow.UpdateLayout()
        Globals.Form1.PPHScroll.Minimum = 0
        Globals.Form1.PPHScroll.Maximum = Globals.Form1.PPWindow.ActualWidth

        Dim i As Integer
        Dim k As Integer
        Dim m As Integer
        Dim j As Integer = 0
        Dim PacketNum As Integer
        Dim H As Integer
        Dim W As Integer
        Dim CH As Integer
        Dim CW As Integer
        Dim W_total As Integer
        Dim TotalWidth As Single
        Dim Cur_Col_Height, Cur_Col_Width As Single
        Dim Start_time As Integer


        ' Stored so PacketDown can redraw from the same start after moving a cursor.
        HighlightedPacket = StartPacket
        Globals.SavedVariable.StartPacket(0) = StartPacket

        CRCInit()

        ControlWidth = NAME_CONTROL_WIDTH 'This is the width of the leftmost subsignal
        CW = 20 * VScroll2 / 12
        CH = 2 * VScroll2 / 12

        'Get packet information

        PacketNum = StartPacket

        ' A negative start is treated as packet 0.
        If PacketNum < 0 Then
            PacketNum = 0
        End If

        m = 0

        H = W
        Start_time = GetTickCount

        'Clear the packet control array
        Globals.Form1.PPWindow.Children.Clear()



        ' Seeds PrevPacketTime with the time of the packet just before the start, so a cursor
        ' falling between it and the first drawn packet is marked on that first packet. For a
        ' start of 0 the packet's own time is used, so no marker can land on packet 0.
        If PacketNum < TotalNumberOfPackets Then
            k = PacketNum - 1
            If k < 0 Then k = 0
            PacketStringArray = PacketStrings(k).Split({","c})
            ' Val parses the time text and gives 0 for text that does not start with a number.
            PrevPacketTime = CLng(Val(PacketStringArray(1)))
        End If

        PacketString &= "PacketNum  tPacketStack.ActualHeight  tPacketStack.ActualWidth  ThisColumnHeight  ThisColumnWidth  TotalWidth" & vbNewLine
        Cur_Col_Height = 0 'keeps track of height of current column (reset after each column)
        Cur_Col_Width = 0 'keeps track of width of current column  for spacing (reset after each column)
        TotalWidth = 0 'keeps track of width of all finished columns for clipping (never reset)
        ' NextMatch is handed the index one below the start; its return value becomes the packet
        ' to draw, or -1 to stop.
        PacketNum = PacketNum - 1

        For j = 0 To NumberOfPacketsDisplayed - 1

            ' Filter set 0 is always used here. With its filter off, NextMatch gets empty labels
            ' and values and operators of 0.
            FORMSET = 0
            'Finding the next matching sample
            If Globals.SavedVariable.FilterOn(FORMSET) Then
                PacketNum = NextMatch(FORMSET, PacketNum, Globals.SavedVariable.FilterLabel1(FORMSET), Globals.SavedVariable.FilterValue1(FORMSET), Globals.SavedVariable.FilterOp1(FORMSET), Globals.SavedVariable.FilterLabel2(FORMSET), Globals.SavedVariable.FilterValue2(FORMSET), Globals.SavedVariable.FilterOp2(FORMSET), Globals.SavedVariable.FilterLabel3(FORMSET), Globals.SavedVariable.FilterValue3(FORMSET), Globals.SavedVariable.FilterOp3(FORMSET), Globals.SavedVariable.FilterLabel4(FORMSET), Globals.SavedVariable.FilterValue4(FORMSET), Globals.SavedVariable.FilterOp4(FORMSET), Globals.SavedVariable.FilterOperator(FORMSET))
            Else
                PacketNum = NextMatch(FORMSET, PacketNum, "", "", 0, "", "", 0, "", "", 0, "", "", 0, 0)
            End If

            ' Stops at -1 or at an index at or past the packet count.
            If PacketNum >= TotalNumberOfPackets Or PacketNum = -1 Then Exit For
            PacketStringArray = PacketStrings(PacketNum).Split({","c})

            Dim control1Col As Integer
            Dim ThisPacketStack As StackPanel
            Dim Layer As Controls.TextBlock
            Dim ThisLayer As StackPanel
            Dim ThisField As Controls.TextBlock
            Dim ThisValue As Controls.TextBlock

            control1Col = 0
            ThisPacketStack = New StackPanel
            ThisPacketStack.Margin = New Thickness(0)
            ThisPacketTime = CLng(Val(PacketStringArray(1)))

            Dim DictateCursorsLabel As Controls.Label

            'Now make sure the X1 tags are next to the packet that occurred before the x1,x2 time
            If PrevPacketTime < Globals.SavedVariable.TXCursor And ThisPacketTime >= Globals.SavedVariable.TXCursor Then
                ' A marker is added when the cursor lies after the previous packet's time and at
                ' or before this one's. For example, packets at 100 and 200 with X1 at 150 put X1
                ' on the 200 packet. Markers stack in the order X1, X2, T.
                DictateCursorsLabel = New Controls.Label
                DictateCursorsLabel.Content = "X1"
                DictateCursorsLabel.Background = System.Windows.Media.Brushes.Transparent
                DictateCursorsLabel.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.XCursorColor))
                DictateCursorsLabel.Padding = New Thickness(0)
                DictateCursorsLabel.Margin = New Thickness(0)
                DictateCursorsLabel.FontFamily = New Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
                DictateCursorsLabel.FontSize = 10
                ThisPacketStack.Children.Add(DictateCursorsLabel)
            End If

            If PrevPacketTime < Globals.SavedVariable.TOCursor And ThisPacketTime >= Globals.SavedVariable.TOCursor Then
                DictateCursorsLabel = New Controls.Label
                DictateCursorsLabel.Content = "X2"
                DictateCursorsLabel.Background = System.Windows.Media.Brushes.Transparent
                DictateCursorsLabel.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.OCursorColor))
                DictateCursorsLabel.Padding = New Thickness(0)
                DictateCursorsLabel.Margin = New Thickness(0)
                DictateCursorsLabel.FontFamily = New Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
                DictateCursorsLabel.FontSize = 10
                ThisPacketStack.Children.Add(DictateCursorsLabel)
            End If

            If PrevPacketTime < Globals.SavedVariable.TTrigger And ThisPacketTime >= Globals.SavedVariable.TTrigger Then
                DictateCursorsLabel = New Controls.Label
                DictateCursorsLabel.Content = "T"
                DictateCursorsLabel.Background = System.Windows.Media.Brushes.Transparent
                DictateCursorsLabel.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.TriggerColor))
                DictateCursorsLabel.Padding = New Thickness(0)
                DictateCursorsLabel.Margin = New Thickness(0)
                DictateCursorsLabel.FontFamily = New Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")
                DictateCursorsLabel.FontSize = 10
                ThisPacketStack.Children.Add(DictateCursorsLabel)
            End If


            ' Updated after the checks, so each packet's window starts at the packet drawn before
            ' it, which under a filter may not be the adjacent index.
            PrevPacketTime = ThisPacketTime

            'Make a layer for the first stack and all its sub-labels
            Dim ThisPacketLayer As New StackPanel
            ThisPacketLayer.Orientation = Controls.Orientation.Horizontal
            ThisPacketLayer.Margin = New Thickness(2)
            ThisPacketLayer.Visibility = Visibility.Visible

            ' The panel is added before its fields exist; its size is read only after the later
            ' UpdateLayout.
            Globals.Form1.PPWindow.Children.Add(ThisPacketLayer)

            Dim ThisPacketInfo As New PacketInfo
            ThisPacketInfo.Sample = ThisPacketTime
            ThisPacketInfo.Packet = PacketNum
            ThisPacketLayer.Tag = ThisPacketInfo

            AddHandler ThisPacketLayer.MouseDown, AddressOf PacketDown


            'Make two layers of the packet to add a shadow to the packet and give the impression that the packet is separated from the background
            ' http://www.codeproject.com/Articles/13896/Creating-3D-effect-in-Windows-Forms-using-GDI

            Dim PacketMnemonicLabel As New Controls.Label ' mnemonic desplayed
            ' This narrow label hosts ThisPacketStack, so any X1, X2 and T markers appear at the
            ' left edge of the packet.
            PacketMnemonicLabel.Width = 25 'Holds one packet character
            PacketMnemonicLabel.FontSize = 18
            PacketMnemonicLabel.FontWeight = FontWeights.ExtraBold
            PacketMnemonicLabel.Content = ThisPacketStack
            ThisPacketLayer.Children.Add(PacketMnemonicLabel)

            ' Fields come in label/value pairs, and the last four entries are not drawn. For
            ' example, 8 entries give 4 here and draw pairs (0,1) and (2,3); fewer than 6 entries
            ' draw none.
            NumberOfFields = PacketStringArray.Length - 4

            For i = 0 To NumberOfFields - 1 Step 2

                ThisLayer = New StackPanel
                ThisLayer.Orientation = Controls.Orientation.Vertical
                ThisLayer.Margin = New Thickness(1)
                ThisLayer.Visibility = Visibility.Visible

                'Add layer to the packet stack

                ThisPacketLayer.Children.Add(ThisLayer)

                Layer = New Controls.TextBlock
                ' The first pair is the packet header. Its label gets a "Layer " prefix, and its
                ' value is replaced by the packet number and the formatted time from entry 1.
                If i = 0 Then
                    Layer.Text = "Layer "
                Else
                    Layer.Text = ""
                End If
                Layer.Text = Layer.Text & PacketStringArray(i)
                Layer.TextAlignment = TextAlignment.Center
                Layer.FontFamily = New Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")

                Dim TheValue As New Controls.TextBlock
                If i = 0 Then
                    TheValue.Text = "Packet:" & PacketNum & "  Time:" & TimeString_Renamed(CLng(Val(PacketStringArray(i + 1))))
                Else
                    TheValue.Text = PacketStringArray(i + 1)
                End If
                TheValue.TextWrapping = System.Windows.TextWrapping.Wrap
                TheValue.MaxWidth = 700
                TheValue.TextAlignment = TextAlignment.Center
                TheValue.FontFamily = New Media.FontFamily("Bitstream Vera Sans Mono, Lucida Console, Consolas, Global Monospace")

                'Set colors
                If TheValue.Text = " " Then
                    ' A value of a single space leaves the label without a background, in black
                    ' text. Any other value gets a label colour computed from the label text and
                    ' black-on-white value text.
                    Layer.Foreground = Media.Brushes.Black
                Else
                    Layer.Background = CalcUniqueColor(Layer.Text)
                    Layer.Foreground = Media.Brushes.White
                    TheValue.Background = Media.Brushes.White
                    TheValue.Foreground = Media.Brushes.Black
                End If

                'Add shadow
                Dim MyShadow As New Media.Effects.DropShadowEffect
                If control1Col <> 0 Then
                    'for field layer
                    MyShadow.Opacity = 1.0
                    MyShadow.ShadowDepth = 5
                    MyShadow.BlurRadius = 3
                Else
                    'for packet layer
                    MyShadow.Opacity = 0.5
                    MyShadow.ShadowDepth = 3
                    MyShadow.BlurRadius = 3
                End If

                ' Frozen before it is assigned, so the effect cannot change once applied.
                MyShadow.Freeze()

                ' PPFontSize sizes both the label and the value text.
                Layer.FontSize = PPFontSize
                TheValue.FontSize = PPFontSize
                ThisLayer.Effect = MyShadow
                ThisLayer.Effect.Freeze()
                Layer.Padding = New Thickness(1)
                TheValue.Padding = New Thickness(1)
                Layer.Margin = New Thickness(0)
                TheValue.Margin = New Thickness(0)
                ThisLayer.Children.Add(Layer)
                ThisLayer.Children.Add(TheValue)


            Next i

            ' Forces a layout pass so the new panel's ActualHeight and ActualWidth are measured
            ' before they are summed.
            Globals.Form1.UpdateLayout()
            ' Heights, margins included, add up until they pass the window's height. Then this
            ' packet starts a new column, and the finished column's width, taken from its last
            ' packet, joins TotalWidth. Example: in a window 300 high with packets 100 high each,
            ' the fourth packet makes 400 and so starts column two at height 100.
            Cur_Col_Height = Cur_Col_Height + (ThisPacketLayer.ActualHeight + ThisPacketLayer.Margin.Top + ThisPacketLayer.Margin.Bottom)
            If Cur_Col_Height > Globals.Form1.PPWindow.ActualHeight Then
                'Start a new column
                Cur_Col_Height = ThisPacketLayer.ActualHeight + ThisPacketLayer.Margin.Top + ThisPacketLayer.Margin.Bottom
                TotalWidth = TotalWidth + Cur_Col_Width
                Cur_Col_Width = ThisPacketLayer.ActualWidth + ThisPacketLayer.Margin.Left + ThisPacketLayer.Margin.Right
            Else
                Cur_Col_Width = ThisPacketLayer.ActualWidth + ThisPacketLayer.Margin.Left + ThisPacketLayer.Margin.Right
            End If
            ' Only finished columns count toward TotalWidth, so the column being filled may reach
            ' past the viewport until another column starts.
            If TotalWidth > Globals.Form1.PPScrollViewer.ViewportWidth Then
                Globals.Form1.PPWindow.Children.Remove(ThisPacketLayer) 'Do not let the packet overhang the box
                Exit For
            End If

            PacketString = PacketString & PacketNum & " " & ThisPacketLayer.ActualHeight & ", " & ThisPacketLayer.ActualWidth & " " & Cur_Col_Height & ", " & Cur_Col_Width & ", " & TotalWidth & vbNewLine
            m = m + 1
        Next j

    End Sub


    ''' <summary>
    ''' Clears spectrum state for 32 channels of 4096 bins each. Averages and counts go to 0, and
    ''' the maximum buffer starts at -1e9, a floor far below ordinary levels.
    ''' </summary>
    Public Sub ResetSpectrumAveraging()

        Dim i As Integer
        Dim j As Integer

        For j = 0 To 31
            For i = 0 To 4095
                Globals.SavedVariable.SpectrumAverageOutputBuffer(j, i) = 0.0!
            Next
            Globals.SavedVariable.SpectrumAverageCount(j) = 0
            For i = 0 To 4095
                Globals.SavedVariable.SpectrumMaxOutputBuffer(j, i) = -1.0E+09!
            Next
        Next

    End Sub


End Module
