' Handles clicks, presses and pointer moves from per-waveline controls and draws the spectrum grid
' and labels for a waveline. Each handler finds its waveline by comparing the sender against the
' 32-slot control arrays. It then updates shared SavedVariable state, such as trigger settings,
' display order or the insert position, and calls ArrangeScreen and DrawWaves to redraw. Label
' dragging needs LabelDown, LabelMove and LabelClick in that order, sharing LabelDownFlag,
' LabelMoveFlag and SelectedWaveline. The search handlers re-center the view on an edge or decoded
' element. The spectrum helpers turn FFT output into magnitudes in place and map bins and pixels
' to screen positions and frequencies.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects

Partial Module Draw


    ''' <summary>
    ''' Advances the clicked waveline's trigger through a cycle and clears every other line's
    ''' trigger, so only the clicked line or its linked group keeps a trigger. BusType 100 lines
    ''' cycle -1, 2, 3, 4, 5, -1, going from 3 straight back to -1 when WaveSignals is zero. Other
    ''' lines cycle -1, 0, 1, -1. A setting outside the line's cycle matches no branch and is left
    ''' as it is.
    ''' </summary>
    Public Sub TriggerClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rindex As Integer
        Dim index As Integer

        ' Maps the sender back to its slot; if no control matches, rindex keeps its default of 0
        ' and slot 0 is changed.
        index = 0
        Do Until (index > 31)
            If (sender Is WaveTriggerControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        ' Clearing the other lines first means the group copies below start clean, so a line keeps
        ' a trigger only if it was clicked or is linked to the clicked line.
        For index = 0 To 31
            If index <> rindex Then
                SavedVariable.TriggerSetting(index) = -1
            End If
        Next


        If (SavedVariable.BusType(rindex) = 100) Then
            If (SavedVariable.TriggerSetting(rindex) = -1) Then
                SavedVariable.TriggerSetting(rindex) = 2
            ElseIf (SavedVariable.TriggerSetting(rindex) = 2) Then
                SavedVariable.TriggerSetting(rindex) = 3
            ElseIf (SavedVariable.TriggerSetting(rindex) = 3) Then
                ' Not 0 is -1 with all bits set, so the And yields WaveSignals itself and the test
                ' is true for any nonzero value.
                If (SavedVariable.WaveSignals(rindex) And Not 0) Then      'For now, counting as not super
                    SavedVariable.TriggerSetting(rindex) = 4
                Else
                    SavedVariable.TriggerSetting(rindex) = -1
                End If
            ElseIf (SavedVariable.TriggerSetting(rindex) = 4) Then
                SavedVariable.TriggerSetting(rindex) = 5
            ElseIf (SavedVariable.TriggerSetting(rindex) = 5) Then
                SavedVariable.TriggerSetting(rindex) = -1
            End If
            'now, if this is a repreated bus transitions, we'll go ahead and mark all other repeated busses too
            For index = 0 To 31
                ' Every BusType 100 line, including the clicked one, gets the same setting, so
                ' these lines always trigger together.
                If (SavedVariable.BusType(index) = 100) Then
                    SavedVariable.TriggerSetting(index) = SavedVariable.TriggerSetting(rindex)
                End If
            Next
        Else
            If (SavedVariable.TriggerSetting(rindex) = -1) Then
                SavedVariable.TriggerSetting(rindex) = 0
            ElseIf (SavedVariable.TriggerSetting(rindex) = 0) Then
                SavedVariable.TriggerSetting(rindex) = 1
            ElseIf (SavedVariable.TriggerSetting(rindex) = 1) Then
                SavedVariable.TriggerSetting(rindex) = -1
            End If
            'now, if this is a repreated bus transitions, we'll go ahead and mark all other repeated busses too
            For index = 0 To 31
                ' Only BusType 0 lines with exactly the same WaveSignals value share the new
                ' setting; e.g. two lines with WaveSignals 5 change together, while a line with 4
                ' stays at -1.
                If (SavedVariable.BusType(index) = 0) Then
                    If (SavedVariable.WaveSignals(index) = SavedVariable.WaveSignals(rindex)) Then
                        SavedVariable.TriggerSetting(index) = SavedVariable.TriggerSetting(rindex)
                    End If
                End If
            Next
        End If

        ' SetSimpleTrigger is called with the updated TriggerSetting array before ArrangeScreen
        ' and DrawWaves redraw the display.
        RxControlPanel.SetSimpleTrigger()
        ArrangeScreen()
        DrawWaves()

    End Sub


    Public Sub AutoCH1_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rindex As Integer
        Dim index As Integer

        ' Same sender-to-slot lookup as TriggerClick, here against the WaveAutoCH1 controls.
        index = 0
        Do Until (index > 31)
            If (sender Is WaveAutoCH1(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        If (SavedVariable.WaveSignals(rindex) And 1 And (SavedVariable.WaveSignals(rindex) And 2)) Then
            'this bus is only CH2, so autozero CH1



        Else


        End If

    End Sub

    Public Sub AutoCH2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rindex As Integer
        Dim index As Integer

        ' Same sender-to-slot lookup as TriggerClick, here against the WaveAutoCH2 controls.
        index = 0
        Do Until (index > 31)
            If (sender Is WaveAutoCH2(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        If (SavedVariable.WaveSignals(rindex) And 1 And (SavedVariable.WaveSignals(rindex) And 2)) Then

            'this bus is only CH2, so autozero CH1

        Else


        End If

    End Sub


    ''' <summary>
    ''' Paints a strong vertical gradient behind the waveline whose display position equals
    ''' CurrentWaveline; the slot is chosen by CurrentWaveline, not by the Index argument.
    ''' </summary>
    Public Sub HighlightWaveline(Index As Integer)
        'This will highlight the waveline in the display
        Dim WavelineIndex As Integer
        Dim loopIndex As Integer
        Dim TopColor, BottomColor As Media.Color
        Dim myLinearGradientBrush As LinearGradientBrush

        'first, I need to find the graph to change
        WavelineIndex = -1
        'The waveline in the selected one
        For loopIndex = 0 To 31
            ' Only in-use slots are compared; WaveOrder holds each slot's display position, and if
            ' several slots match, the last one in slot order wins.
            If (SavedVariable.WaveInUse(loopIndex) = False) Then
                Continue For
            ElseIf ((SavedVariable.WaveOrder(loopIndex)) = CurrentWaveline) Then
                WavelineIndex = loopIndex
            End If
        Next

        ' When no in-use slot sits at that position, the display is left untouched.
        If (WavelineIndex = -1) Then
            ' error
            Exit Sub
        End If

        myLinearGradientBrush = New LinearGradientBrush()
        ' Relative points (0,0) to (0,1) run the gradient from top to bottom over the control's
        ' height.
        myLinearGradientBrush.StartPoint = New Point(0, 0)
        myLinearGradientBrush.EndPoint = New Point(0, 1)
        myLinearGradientBrush.GradientStops.Clear()

        ' Lines holding any of the first 16 signals use the digital background color; lines
        ' holding none use the analog one.
        TopColor = Utils.MediaColorFromDrawingColor(SavedConfig.AnalogBackground)
        For loopIndex = 0 To 15
            If (SavedVariable.SignalsInWave(WavelineIndex, loopIndex) = True) Then
                TopColor = Utils.MediaColorFromDrawingColor(SavedConfig.DigitalBackground)
            End If
        Next

        ' Stops outside 0..1 stretch the gradient beyond the control, so only part of it shows.
        ' With stops at 0 and 3, the bottom edge is a third of the way from white to black. With
        ' stops at -3 and 1, the top already starts three quarters of the way to black.
        If (TopColor = Colors.White) Then
            BottomColor = Colors.Black
            myLinearGradientBrush.GradientStops.Add(New GradientStop(Colors.White, 0.0R))
            myLinearGradientBrush.GradientStops.Add(New GradientStop(Colors.Black, 3.0R))
        Else
            BottomColor = Colors.White
            myLinearGradientBrush.GradientStops.Add(New GradientStop(Colors.White, -3.0R))
            myLinearGradientBrush.GradientStops.Add(New GradientStop(Colors.Black, 1.0R))
        End If

        myLinearGradientBrush.Opacity = 1
        ' Freezing makes the brush unmodifiable, so WPF can use it without tracking changes.
        myLinearGradientBrush.Freeze()
        WaveGraphControl(WavelineIndex).Background = myLinearGradientBrush
        WaveGraphControl(WavelineIndex).Opacity = 1
    End Sub

    ''' <summary>
    ''' Restores the normal background of the line at CurrentWaveline, using the same lookup and
    ''' color choice as HighlightWaveline but a gentler gradient.
    ''' </summary>
    Public Sub RemoveHighlightWaveline(Index As Integer)
        Dim WavelineIndex As Integer
        Dim loopIndex As Integer
        Dim TopColor, BottomColor As Media.Color
        Dim myLinearGradientBrush As LinearGradientBrush

        'first, I need to find the graph to change
        WavelineIndex = -1
        'The waveline in the selected one
        For loopIndex = 0 To 31
            If (SavedVariable.WaveInUse(loopIndex) = False) Then
                Continue For
            ElseIf ((SavedVariable.WaveOrder(loopIndex)) = CurrentWaveline) Then
                WavelineIndex = loopIndex
            End If
        Next

        If (WavelineIndex = -1) Then
            ' error
            Exit Sub
        End If

        myLinearGradientBrush = New LinearGradientBrush()
        myLinearGradientBrush.StartPoint = New Point(0, 0)
        myLinearGradientBrush.EndPoint = New Point(0, 1)
        myLinearGradientBrush.GradientStops.Clear()

        TopColor = Utils.MediaColorFromDrawingColor(SavedConfig.AnalogBackground)
        For loopIndex = 0 To 15
            If (SavedVariable.SignalsInWave(WavelineIndex, loopIndex) = True) Then
                TopColor = Utils.MediaColorFromDrawingColor(SavedConfig.DigitalBackground)
            End If
        Next

        ' With stops at 0 and 8, the bottom reaches only one eighth of the way from white to
        ' black. With stops at -7 and 1, the top starts seven eighths of the way from white to the
        ' background color. Both fades are much shallower than the highlight's stops at 3 and -3.
        If (TopColor = Colors.White) Then
            BottomColor = Colors.Black
            myLinearGradientBrush.GradientStops.Add(New GradientStop(TopColor, 0.0R))
            myLinearGradientBrush.GradientStops.Add(New GradientStop(BottomColor, 8.0R))
        Else
            BottomColor = Colors.White
            myLinearGradientBrush.GradientStops.Add(New GradientStop(BottomColor, -7.0R))
            myLinearGradientBrush.GradientStops.Add(New GradientStop(TopColor, 1.0R))
        End If


        myLinearGradientBrush.Opacity = 1
        myLinearGradientBrush.Freeze()
        WaveGraphControl(WavelineIndex).Background = myLinearGradientBrush
        WaveGraphControl(WavelineIndex).Opacity = 1
    End Sub


    ''' <summary>
    ''' Moves the view to an earlier edge or decoded element on waveline Index. The search starts
    ''' from the sample under a point 20 percent across the paint grid, not from the center; e.g. on
    ''' a 1000-pixel grid it starts at pixel 200. It beeps when nothing is found.
    ''' </summary>
    Public Sub SearchLeft(Index As Integer)
        Dim Signals As Object
        Dim bit As Integer
        Dim ldb As Long
        Dim rx As Long
        Dim testx As Double
        Dim cx As Integer
        Dim elm As Element

        cx = Form1.PaintGrid.ActualWidth * 0.2
        testx = Utils.SampleGivenPixel(cx)

        ldb = SavedVariable.TCenterSample                               'center sample in sample index
        rx = SavedVariable.TCenterSample
        ' rx starts at -1, so an empty decode list, or no element before testx, ends in the beep
        ' below.
        rx = -1

        If (SavedVariable.BusType(Index) = 0) Then
            Signals = 0
            ' Builds a bit mask with bit n set for each member signal n; flags 16 and 17 are read
            ' but left out of the mask. Example: signals 0 and 3 give 1 + 8 = 9.
            For bit = 0 To 17
                If (SavedVariable.SignalsInWave(Index, bit) = True) Then
                    If (bit < 16) Then
                        Signals = Signals + (1 << bit)
                    End If
                End If
            Next
            ' The third argument is 0 here and 1 in SearchRight; a result of -1 is treated below
            ' as nothing found.
            rx = FindNextEdge(testx, Signals, 0)

        Else

            ' rx is overwritten on each match, so the result is the last element in list order
            ' whose StartSample lies before testx.
            For Each elm In Decode.DecodeList(Index, 0)
                If elm.StartSample < testx Then
                    rx = elm.StartSample
                End If
            Next

        End If

        If (rx = -1) Then
            Beep()
        Else
            'So now we have the new place where we should center the screen around
            CenterScreenAroundSample(rx)
            DrawWaves()
        End If

    End Sub


    ''' <summary>
    ''' Resolves which row's left-search button was clicked and runs the search on that row.
    ''' </summary>
    Public Sub SearchLeftClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rindex As Integer
        Dim index As Integer
        index = 0
        Do Until (index > 31)
            If (sender Is WaveSearchLeftControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        SearchLeft(rindex)

    End Sub

    ''' <summary>
    ''' Mirror of SearchLeft that looks forward from the sample under the point 80 percent across
    ''' the grid, e.g. pixel 800 on a 1000-pixel grid.
    ''' </summary>
    Public Sub SearchRight(Index As Integer)
        Dim Signals As Object
        Dim bit As Integer
        Dim newx As Long
        Dim ldx As Long
        Dim testx As Double
        Dim cx As Integer
        Dim elm As Element

        '///first, we need to find out where the cursor is
        cx = Form1.PaintGrid.ActualWidth * 0.8
        testx = Utils.SampleGivenPixel(cx)

        ldx = SavedVariable.TCenterSample                               'center sample in sample index

        If (SavedVariable.BusType(Index) = 0) Then

            Signals = 0
            For bit = 0 To 17
                If (SavedVariable.SignalsInWave(Index, bit) = True) Then
                    If (bit < 16) Then
                        Signals = Signals + (1 << bit)
                    End If
                End If
            Next
            newx = FindNextEdge(testx, Signals, 1)

            If newx = -1 Then                               'if going right, we did not find any new edged, so beep
                Beep()
                Exit Sub
            End If
            CenterScreenAroundSample(newx)            'Now, use this as a new center point
            DrawWaves()

        Else

            ' Takes the first element in list order that starts after testx and returns at once;
            ' leaving the loop means none did, so it beeps.
            For Each elm In Decode.DecodeList(Index, 0)

                If elm.StartSample > testx Then
                    CenterScreenAroundSample(elm.StartSample)
                    DrawWaves()
                    Exit Sub
                End If

            Next

            Beep()


        End If

    End Sub

    ''' <summary>
    ''' Resolves which row's right-search button was clicked and runs the search on that row.
    ''' </summary>
    Public Sub SearchRightClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rindex As Integer
        Dim index As Integer
        index = 0
        Do Until (index > 31)
            If (sender Is WaveSearchRightControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        SearchRight(rindex)

    End Sub

    ''' <summary>
    ''' Tracks the pointer over a row backdrop, stores the chosen insert slot in InsertIndex and
    ''' marks that slot's backdrop with a yellow glow.
    ''' </summary>
    Public Sub BorderBox_Hightlight(sender As Object, e As System.Windows.Input.MouseEventArgs)

        Dim rindex As Integer
        Dim index As Integer
        Dim bx As DropShadowEffect

        ' Removes the glow from every in-use backdrop first, so a single glow is set at the end of
        ' this handler.
        For index = 0 To 31
            If SavedVariable.WaveInUse(index) = False Then
                Continue For
            Else
                bx = New DropShadowEffect()
                bx.ShadowDepth = 0
                bx.BlurRadius = 0
                bx.Opacity = 0
                bx.Color = Colors.Transparent
                bx.Freeze()
                WaveBackdropHighlightControl(index).Effect = bx
            End If
        Next

        'Get X or Y component of the location.
        Dim aPoint As Point = e.GetPosition(DirectCast(sender, IInputElement))
        Dim X As Double = aPoint.X
        Dim Y As Double = aPoint.Y


        For index = 0 To 31
            If sender Is WaveBackdropHighlightControl(index) Then
                rindex = index
            End If
        Next

        ' A pointer in the lower half selects the slot below. Example: Y of 30 on a 40-pixel-high
        ' backdrop in slot 5 is past 20, so InsertIndex becomes 6 and backdrop 6 glows.
        If Y > (WaveBackdropHighlightControl(rindex).ActualHeight / 2) Then
            rindex = rindex + 1
        End If

        InsertIndex = rindex



        '///insert into current spot.

        Dim button As DropShadowEffect = New DropShadowEffect()                 ' Set a glow to it
        button.ShadowDepth = 0
        button.BlurRadius = 2
        button.Opacity = 1.0
        button.Color = Colors.Yellow
        button.Freeze()
        WaveBackdropHighlightControl(rindex).Effect = button

    End Sub

    ''' <summary>
    ''' Clears the glow on every in-use backdrop when the pointer leaves.
    ''' </summary>
    Public Sub BorderBox_MouseLeave(sender As Object, e As RoutedEventArgs)

        Dim index As Integer
        Dim bx As DropShadowEffect

        For index = 0 To 31
            If SavedVariable.WaveInUse(index) = False Then
                Continue For
            Else
                bx = New DropShadowEffect()
                bx.ShadowDepth = 0
                bx.BlurRadius = 0
                bx.Opacity = 0
                bx.Color = Colors.Transparent
                WaveBackdropHighlightControl(index).Effect = bx
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs when a label is released. Together with LabelDown and LabelMove, it separates a drag,
    ''' which reorders lines, from a plain click, which opens ChannelSettings for that line.
    ''' </summary>
    Public Sub LabelClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim index As Integer
        Dim rindex As Integer
        Dim thisForm As ChannelSettings

        LabelDownFlag = False
        ' Capture is released on SelectedWaveline, the label LabelDown captured, whichever label
        ' raised this event.
        WaveLabelControl(SelectedWaveline).ReleaseMouseCapture()

        ' A release that ends a drag that moved the line only clears the flag, and no dialog
        ' opens.
        If LabelMoveFlag Then
            LabelMoveFlag = False
            Exit Sub
        End If

        LabelMoveFlag = False
        LabelDownFlag = False

        index = 0

        'Get the wave number
        Do Until (index > 31)
            If (sender Is WaveLabelControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        ' ChangingChannel holds the chosen slot while the modal dialog is open; ShowDialog blocks
        ' until the dialog closes.
        ChangingChannel = rindex



        thisForm = New ChannelSettings
        thisForm.WindowStartupLocation = WindowStartupLocation.CenterScreen
        thisForm.ShowDialog()


    End Sub

    ''' <summary>
    ''' Starts a possible drag; the LabelDownFlag guard ignores further presses until LabelClick
    ''' clears it.
    ''' </summary>
    Public Sub LabelDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim index As Integer
        Dim rindex As Integer
        If LabelDownFlag Then Exit Sub
        LabelDownFlag = True
        LabelMoveFlag = False

        index = 0
        Do Until (index > 31)
            If (sender Is WaveLabelControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        SelectedWaveline = rindex
        ' Capturing the mouse keeps move and release events coming to this label after the pointer
        ' leaves it, which lets LabelMove see Y outside the label.
        WaveLabelControl(rindex).CaptureMouse()

    End Sub
    ''' <summary>
    ''' While a label is held, moving the pointer above or below it swaps its WaveOrder with the
    ''' adjacent in-use line, one step per event.
    ''' </summary>
    Public Sub LabelMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim index As Integer

        If Not LabelDownFlag Then
            Exit Sub
        End If

        'Get the X-Y coordinates of the mouse
        Dim aPoint As Point = e.GetPosition(WaveLabelControl(SelectedWaveline))
        Dim X As Double = aPoint.X
        Dim Y As Double = aPoint.Y


        ' Above the label, order 0 is already at the top, so nothing moves. Example: if the
        ' selected line is at order 3, it swaps with the line at order 2, giving 2 and 3.
        If (Y < 0) Then
            If (SavedVariable.WaveOrder(SelectedWaveline) < 1) Then
                Exit Sub
            End If
            For index = 0 To 31
                If (SavedVariable.WaveInUse(index) = False) Then
                    Continue For
                ElseIf (SavedVariable.WaveOrder(index) = SavedVariable.WaveOrder(SelectedWaveline) - 1) Then
                    SavedVariable.WaveOrder(index) = SavedVariable.WaveOrder(index) + 1 'Move this one down
                    SavedVariable.WaveOrder(SelectedWaveline) = SavedVariable.WaveOrder(SelectedWaveline) - 1
                    LabelMoveFlag = True
                    Exit For
                End If
            Next
        ElseIf (Y > WaveLabelControl(SelectedWaveline).ActualHeight) Then
            ' Below the label, no bound check is needed: if no in-use line has the next order, the
            ' loop finds nothing and the orders stay as they are.
            For index = 0 To 31
                If (SavedVariable.WaveInUse(index) = False) Then
                    Continue For
                ElseIf (SavedVariable.WaveOrder(index) = SavedVariable.WaveOrder(SelectedWaveline) + 1) Then
                    SavedVariable.WaveOrder(index) = SavedVariable.WaveOrder(index) - 1 'Move this one up
                    SavedVariable.WaveOrder(SelectedWaveline) = SavedVariable.WaveOrder(SelectedWaveline) + 1
                    LabelMoveFlag = True
                    Exit For
                End If
            Next
        End If

        ' Layout and waves are redrawn on every move event while the label is held, even when no
        ' swap happened.
        ArrangeScreen()
        DrawWaves()

    End Sub


    ''' <summary>
    ''' Forwards a press on a row's graph to WaveMouseDown with the pointer position relative to
    ''' that graph and a button code.
    ''' </summary>
    Public Sub GraphMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim rindex As Integer
        Dim index As Integer
        Dim Point As Point
        Dim Y As Double
        Dim X As Double

        index = 0
        Do Until (index > 31)
            If (sender Is WaveGraphControl(index)) Then
                rindex = index
            End If
            index += 1
        Loop

        'Get X or Y component of the location.
        Point = e.GetPosition(WaveGraphControl(rindex))

        Y = Point.Y
        X = Point.X


        ' Button codes are 1 for left, 2 for right, 4 for middle and 0 for none; when several
        ' buttons are held, left wins, then right.
        WaveButton = 0
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            WaveButton = 1
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            WaveButton = 2
        ElseIf e.MiddleButton = Input.MouseButtonState.Pressed Then
            WaveButton = 4
        End If

        WaveMouseDown(WaveButton, X, Y, rindex)

    End Sub

    ''' <summary>
    ''' x = index * HScale + HOffset; e.g. index 10, scale 2 and offset 5 give 25.
    ''' </summary>
    Function SpectrumPointToXPixel(index As Single) As Single
        Dim rx As Single

        rx = (index * SavedVariable.SpectrumHScale) + SavedVariable.SpectrumHOffset

        Return rx
    End Function

    ''' <summary>
    ''' Maps a spectrum value to a y pixel, with larger values higher and VOffset at mid-height.
    ''' Example: height 200, value -20, offset -40 and scale 2 give 100 - 40 = 60.
    ''' </summary>
    Function SpectrumPointToYPixel(waveline As Integer, index As Single) As Single
        Dim data As Single
        Dim rx As Single
        Dim center As Double

        data = SavedVariable.SpectrumOutputBuffer(waveline, index)
        center = WaveGraphControl(waveline).ActualHeight / 2
        rx = (WaveGraphControl(waveline).ActualHeight / 2) - ((data - SavedVariable.SpectrumAnalyzerVOffset(waveline)) * SavedVariable.SpectrumAnalyzerVScale(waveline))

        Return rx
    End Function

    ''' <summary>
    ''' Converts a waveline's interleaved real and imaginary FFT output, in place, into per-bin
    ''' magnitudes in the first half of the buffer, then zeroes the second half.
    ''' </summary>
    Sub SpectrumToAmplitude(waveline As Integer, Length As Integer, ch As Integer)
        Dim data As Single
        Dim frequency As Single
        Dim imaginary As Single
        Dim index As Integer
        Dim PreviousMagnitude As Single
        Dim temp As Single
        Dim BinIndex As Double
        Dim Was_High As Boolean

        frequency = 0

        ' Pair k sits at index 2k and 2k+1, and its magnitude goes to slot k; since k is at most
        ' 2k, no pair is overwritten before it is read.
        For index = 0 To Length - 1 Step 2

            'get the frequency first
            frequency = GetFrequencyFromFFTIndex(0, index / 2)

            ' Each part is divided by Length. Example: Length 8 with pair (3, 4) at index 2 gives
            ' 0.375 and 0.5, magnitude 0.625, doubled to 1.25 and stored in slot 1.
            data = SavedVariable.SpectrumOutputBuffer(waveline, index) / Length
            imaginary = SavedVariable.SpectrumOutputBuffer(waveline, index + 1) / Length

            'This is an amplitude calculation - the square root of sum of squares
            temp = (Math.Sqrt(data * data + imaginary * imaginary))
            ' A zero magnitude becomes 1e-8, so every stored value is strictly positive.
            If (temp = 0) Then temp = 0.00000001
            ' Every bin except index 0 is doubled.
            If (index > 0) And (index < Length - 1) Then temp = temp * 2      'I don't know why I have to do this - this is for a real valued function only

            'Here are instances where I need to remove spurious signals - only if I'm in a range where I know it's spurious
            If (temp > 0.0001) And (temp < 0.009) Then
                BinIndex = index / 2
                Was_High = False
                If (BinIndex < 4) Then
                    temp = 0.000754  'this is my noise floor
                Else
                    If (Was_High) Then
                        If (temp - PreviousMagnitude > 0.0003) Then

                            temp = (SavedVariable.SpectrumOutputBuffer(waveline, BinIndex - 1) + SavedVariable.SpectrumOutputBuffer(waveline, BinIndex - 2) + SavedVariable.SpectrumOutputBuffer(waveline, BinIndex - 3)) / 3
                        End If
                        'we have two out of range samples on a 1meg filter, something is wrong.
                    End If
                End If
            End If
            ' index / 2 is exact here, since index is always even.
            SavedVariable.SpectrumOutputBuffer(waveline, index / 2) = temp  'divide by 2 only on the output assuming a real signal

            PreviousMagnitude = temp
        Next
        ' Clears slots from Length/2 upward, so leftover FFT data there is not read as magnitudes.
        For index = Length / 2 To Length - 1
            SavedVariable.SpectrumOutputBuffer(waveline, index) = 0
        Next

    End Sub

    ''' <summary>
    ''' Maps a pixel column linearly from 0 at the left edge to half the effective rate at the right
    ''' edge, where the effective rate is GetSampleRate(Rate_Renamed) / TScale. Example: a rate of
    ''' 1,000,000 with TScale 1 gives 500,000 at full width and 250,000 at half width.
    ''' </summary>
    Function GetFrequencyFromIndex(waveline As Integer, index As Single) As Single
        'Here, we are going to get the frequency for an index number
        Dim frequency As Single
        Dim SamplesPerSecond, rate As Single

        SamplesPerSecond = GetSampleRate(SavedVariable.Rate_Renamed)
        rate = SavedVariable.TScale / SamplesPerSecond

        Dim lim As Single = 1 / rate

        lim = lim / 2


        frequency = (lim * index) / WaveGraphControl(waveline).ActualWidth

        Return (frequency)
    End Function

    ''' <summary>
    ''' Uses the same mapping as GetFrequencyFromIndex, but by FFT bin spread over GraphLength bins
    ''' instead of over the graph's pixel width.
    ''' </summary>
    Function GetFrequencyFromFFTIndex(waveline As Integer, index As Single) As Single
        'Here, we are going to get the frequency for an index number
        Dim frequency As Single
        Dim SamplesPerSecond, rate As Single

        SamplesPerSecond = GetSampleRate(SavedVariable.Rate_Renamed)
        rate = SavedVariable.TScale / SamplesPerSecond

        Dim lim As Single = 1 / rate
        lim = lim / 2

        frequency = lim * index / GraphLength

        Return (frequency)
    End Function

    ''' <summary>
    ''' Draws the spectrum grid and level labels between StartDrawing and FinishDrawing: ten
    ''' vertical divisions first, then horizontal lines and their labels at fixed levels.
    ''' </summary>
    Sub DrawSpectrumGraph(ByVal dBOn As Boolean, ByVal Units As String, waveline As Integer)
        Dim lPixelsVertical As Single
        Dim PixelsHorz As Single
        Dim line As Integer
        Dim dBLevel As Integer
        Dim dBLevelD As Double

        'Here, I want to set number of vertical divs at 10
        lPixelsVertical = 10
        PixelsHorz = WaveGraphControl(waveline).ActualWidth

        ' A zero width must exit here, because the step below would be zero and the For loop would
        ' never end.
        If PixelsHorz = 0 Then Exit Sub
        StartDrawing()

        SetBrushes(System.Windows.Media.Brushes.DimGray, System.Windows.Media.Brushes.DimGray, 1)

        For index As Single = 0 To PixelsHorz Step PixelsHorz / lPixelsVertical
            DrawLine(index, 0, index, WaveGraphControl(waveline).ActualHeight)
        Next

        SetBrushes(System.Windows.Media.Brushes.DimGray, System.Windows.Media.Brushes.DimGray, 1)
        If dBOn = True Then
            ' The dB range is 200. Lines are drawn every 10 from
            ' +200 to -200, 41 in all, using the same mapping as SpectrumPointToYPixel so the grid
            ' lines up with the trace.
            For dBLevel = 200 To -200 Step -10
                ' line is an Integer, so each grid y is rounded to a whole pixel.
                line = (WaveGraphControl(waveline).ActualHeight / 2) - ((dBLevel - SavedVariable.SpectrumAnalyzerVOffset(waveline)) * SavedVariable.SpectrumAnalyzerVScale(waveline))
                ' Horizontal lines span the full PaintGrid width, not only this graph's width.
                DrawLine(0, line, Form1.PaintGrid.ActualWidth, line)       'Here, we're going to use the main Left edge as the all beginning
            Next
        Else
            ' Linear mode draws a line every 0.1 from 6 to -6, about 121 lines; the Double step
            ' can drift, so the last value may not land exactly on -6.
            For dBLevelD = 6 To -6 Step -0.1
                line = (WaveGraphControl(waveline).ActualHeight / 2) - ((dBLevelD - SavedVariable.SpectrumAnalyzerVOffset(waveline)) * SavedVariable.SpectrumAnalyzerVScale(waveline))
                DrawLine(0, line, Form1.PaintGrid.ActualWidth, line)       'Here, we're going to use the main Left edge as the all beginning
            Next
        End If

        'Second, draw the numbers
        SetBrushes(System.Windows.Media.Brushes.White, System.Windows.Media.Brushes.White, 1)
        If dBOn = True Then
            For dBLevel = 200 To -200 Step -10
                line = (WaveGraphControl(waveline).ActualHeight / 2) - ((dBLevel - SavedVariable.SpectrumAnalyzerVOffset(waveline)) * SavedVariable.SpectrumAnalyzerVScale(waveline))
                ' Labels sit 5 pixels from the left and 6 pixels above each line, so 12-point text
                ' centers on it.
                DrawText(RxControlPanel.GetLevelStr(dBLevel) & Units, 5, line - 6, 12, System.Windows.Media.Brushes.White, FontWeights.Normal)
            Next
        Else
            For dBLevelD = 6 To -6 Step -0.1
                line = (WaveGraphControl(waveline).ActualHeight / 2) - ((dBLevelD - SavedVariable.SpectrumAnalyzerVOffset(waveline)) * SavedVariable.SpectrumAnalyzerVScale(waveline))
                DrawText(RxControlPanel.GetLevelStr(dBLevelD) & Units, 5, line - 6, 12, System.Windows.Media.Brushes.White, FontWeights.Normal)
            Next
        End If

        FinishDrawing(WaveGraphControl(waveline).Children, 0.3, Nothing)
    End Sub
    ''' <summary>
    ''' Writes frequency labels 20 pixels above the bottom edge at each tenth of the width, taking
    ''' each column's frequency from GetFrequencyFromIndex.
    ''' </summary>
    Sub DrawSpectrumFrequencies(waveline As Integer)
        Dim lPixelsVertical As Single
        Dim PixelsHorz As Single
        Dim Cx As Single
        Dim frequency As Single
        Dim Level_increment As Double

        lPixelsVertical = 10
        PixelsHorz = WaveGraphControl(waveline).ActualWidth
        Level_increment = PixelsHorz / lPixelsVertical
        ' Level_increment is zero when the width is zero; exiting here keeps the For below from
        ' looping with a zero step.
        If PixelsHorz = 0 Then Exit Sub
        StartDrawing()

        SetBrushes(System.Windows.Media.Brushes.White, System.Windows.Media.Brushes.White, 1)
        For Cx = 0 To PixelsHorz Step Level_increment
            frequency = GetFrequencyFromIndex(waveline, Cx)                'Gets the frequency for a screen location on the scope
            DrawText(RxControlPanel.GetFreqStr(frequency), Cx, WaveGraphControl(waveline).ActualHeight - 20, 12, System.Windows.Media.Brushes.White, FontWeights.Normal)
        Next

        FinishDrawingLeave(WaveGraphControl(waveline).Children, 1.0, Nothing)

    End Sub


End Module
