' Renders a frequency spectrum for one graph line and turns mouse input on the wave graphs into
' zoom, cursor and marker actions. DrawSpectrum draws the grid, calls DrawOneSpectrum once per
' enabled channel, then labels frequencies. Each DrawOneSpectrum call fills the line's output
' buffer, can fold it into running average or peak-hold buffers, finds up to three highest peaks
' and draws the trace with marked peaks. The mouse handlers find which of the 32 graph controls
' raised the event, track the pressed button in WaveButton and WaveDown, and pass pixel positions
' on to WaveMouseMove, WaveMouseUp, ZoomIn and ZoomOut. Zooming changes the horizontal scroll
' value, rescales, and then moves the start sample so the sample under the pointer stays at the
' same pixel.
Imports System
Imports System.Math
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Documents
Partial Module Draw
    'Series 1: Wave line drawing Subs

    Sub DrawOneSpectrum(ByVal dbOn As Boolean, ByVal waveline As Integer, ByVal Channel As Integer)
        ' Computes one channel's spectrum into this line's row of SpectrumOutputBuffer, converts
        ' it to dB when asked, applies averaging or peak hold, then draws the trace and peak
        ' markers with level and frequency labels. The peak search keeps its state in locals:
        ' averagingy is the running high while rising, averagingx the running low while falling,
        ' and Crossing the bin of the current high.
        Dim count, Crossing As Integer
        Dim i As Single
        Dim increasingDirection2 As Boolean
        Dim fullscalex, averagingy, averagingx As Single
        Dim y0, y, slope, leftx As Single
        Dim rightx, xcross, ycross As Single

        Dim i1, i2, i1x, i2x As Single
        Dim pointSize As Integer
        Dim ypoints() As Integer
        Dim maxlevelx() As Single
        Dim maxlevelIndent As Single
        Dim ycross2 As Integer
        Dim levelmax As Integer
        Dim levelnum As Integer
        Dim pointon As Integer
        Dim UnitsString As String

        'Clear the spectrum output buffer
        count = 1
        ' The whole row is zeroed, not just the part about to be drawn, so bins beyond the new
        ' length start from zero.
        For i = 0 To MAX_SPECTRUM_SAMPLES - 1
            SavedVariable.SpectrumOutputBuffer(waveline, i) = 0
        Next
        ' count becomes the largest power of two that is below the PaintGrid width and not above
        ' MAX_SPECTRUM_SAMPLES. Example: a width of 700 passes 1, 2, ... 512, and 1024 is not
        ' below 700, so count is 512 and GraphLength is 256.
        i = 1
        Do While i <= MAX_SPECTRUM_SAMPLES
            If i < Form1.PaintGrid.ActualWidth Then 'largest power of two below the window width
                count = i
            End If
            i *= 2
        Loop

        ' Only the first half of the analyzer output is plotted, so GraphLength bins span the
        ' graph.
        GraphLength = count / 2

        Dim FrameLength As Integer
        FrameLength = SavedVariable.SpectrumWindow(waveline)
        ' The analyzer gets the frame length from SpectrumWindow, the channel, count and the first
        ' element of this line's row; SpectrumToAmplitude then runs over the same line and count.
        Call Globals.CreateSpectrumAnalyzer(FrameLength, Channel, count, SavedVariable.SpectrumOutputBuffer(waveline, 0))
        Call SpectrumToAmplitude(waveline, count, Channel)
        UnitsString = "V"
        If dbOn Then
            UnitsString = "dB"
            ' Bin 0 takes bin 1's value before the log, so the first plotted point matches its
            ' neighbour instead of the separate value held at index 0.
            SavedVariable.SpectrumOutputBuffer(waveline, 0) = SavedVariable.SpectrumOutputBuffer(waveline, 1)
            For i = 0 To (GraphLength - 1)
                fullscalex = SavedVariable.SpectrumOutputBuffer(waveline, i)
                ' Amplitude becomes decibels as 20 times log10: 1 V gives 0 dB and 0.1 V gives -20
                ' dB. A zero amplitude yields negative infinity, which falls outside the range
                ' tested on the next line.
                SavedVariable.SpectrumOutputBuffer(waveline, i) = 20 * Log10(SavedVariable.SpectrumOutputBuffer(waveline, i))
                If ((SavedVariable.SpectrumOutputBuffer(waveline, i) < -1000000000) Or (SavedVariable.SpectrumOutputBuffer(waveline, i) > 1000000000)) Then
                    increasingDirection2 = True
                End If
            Next

        End If

        ' The average buffer and count are kept between calls and only added to here, so each
        ' redraw adds one more frame. The shown value is sum over count: frames of -40 and -20
        ' give -30. When dB is on, the dB values are what get averaged. Both channels of a line
        ' feed the same buffers.
        If SavedVariable.SpectrumAverageOn(waveline) Then 'If averaging is ON add this waveline to the average
            For i = 0 To (GraphLength - 1)
                SavedVariable.SpectrumAverageOutputBuffer(waveline, i) += SavedVariable.SpectrumOutputBuffer(waveline, i)
            Next
            SavedVariable.SpectrumAverageCount(waveline) += 1

            For i = 0 To (GraphLength - 1)
                SavedVariable.SpectrumOutputBuffer(waveline, i) = SavedVariable.SpectrumAverageOutputBuffer(waveline, i) / SavedVariable.SpectrumAverageCount(waveline)
            Next
        End If

        ' Peak hold keeps, per bin, the highest value seen across calls and shows that instead of
        ' the current frame. As with averaging, both channels share this line's buffer.
        If SavedVariable.SpectrumMaxOn(waveline) Then 'If overlay is ON store max
            For i = 0 To (GraphLength - 1)
                If SavedVariable.SpectrumMaxOutputBuffer(waveline, i) < SavedVariable.SpectrumOutputBuffer(waveline, i) Then
                    SavedVariable.SpectrumMaxOutputBuffer(waveline, i) = SavedVariable.SpectrumOutputBuffer(waveline, i)
                End If
            Next
            For i = 0 To (GraphLength - 1)
                SavedVariable.SpectrumOutputBuffer(waveline, i) = SavedVariable.SpectrumMaxOutputBuffer(waveline, i)
            Next
        End If

        ' Pixels per bin: a 700-pixel grid with 256 bins gives about 2.73.
        SavedVariable.SpectrumHScale = Form1.PaintGrid.ActualWidth / (GraphLength)
        ' number of peaks.  Can be adjusted

        pointSize = 3
        ' ypoints holds each found peak's bin index and maxlevelx its level, ranked highest first.
        ' The -1000000000 start value marks a slot as empty, so the drawing loop skips it.
        ReDim ypoints(pointSize) ' size of ypoints
        ReDim maxlevelx(pointSize)
        For i = 0 To pointSize - 1 ' ypointsmax is same as point Size
            maxlevelx(i) = -1000000000
            ypoints(i) = 0
        Next i
        ' Hysteresis for the peak search: the trace must fall 3 dB, or 0.001 in linear units,
        ' below its last high before that high counts as a peak. This keeps small ripple from
        ' making extra peaks.
        If dbOn Then
            maxlevelIndent = 3
        Else
            maxlevelIndent = 0.001
        End If
        increasingDirection2 = True
        ' Starting one below bin 0 makes the first sample a new high, so the scan begins in the
        ' rising state with bin 0 as the candidate.
        averagingy = SavedVariable.SpectrumOutputBuffer(waveline, 0) - 1  'used for finding averaged local max - and min-ima.
        averagingx = SavedVariable.SpectrumOutputBuffer(waveline, 0) - 1

        Crossing = 0
        fullscalex = SavedVariable.SpectrumOutputBuffer(waveline, 0) - 1 ' used for averaging y again
        ' Two-state scan. While rising, it tracks the highest value and its bin; a drop of more
        ' than the margin below that high records the high as a peak and switches to falling.
        ' Example in dB: 0, 10, 12, 8 records 12 at bin 2 when 8 is reached. A high still climbing
        ' at the last bin is not recorded.
        For i = 0 To (GraphLength - 1) 'search for peak values  and place them into ypoints of size 4
            slope = SavedVariable.SpectrumOutputBuffer(waveline, i)
            If increasingDirection2 Then
                If slope > averagingy Then
                    averagingy = slope
                    Crossing = i
                End If
                If slope < averagingy - maxlevelIndent Then 'local max-imum detection
                    increasingDirection2 = False
                    averagingx = slope
                    'it is a local max-imum
                    For levelmax = 0 To pointSize - 1
                        ' Insertion into the ranked list: the first slot with a lower level is
                        ' found, lower entries move down one and the last drops out. Example:
                        ' levels 20, 15, empty and a new 18 become 20, 18, 15.
                        If averagingy > maxlevelx(levelmax) Then
                            For levelnum = pointSize - 1 To levelmax + 1 Step -1
                                maxlevelx(levelnum) = maxlevelx(levelnum - 1)
                                ypoints(levelnum) = ypoints(levelnum - 1)
                            Next
                            maxlevelx(levelmax) = averagingy ' this is the y value of the point
                            ypoints(levelmax) = Crossing    'this is the x value of the point
                            Exit For
                        End If
                    Next
                End If
                fullscalex = slope
            Else
                ' Falling state: averagingx follows the lowest value so far. A rise of more than
                ' the margin above it starts a new rising run, whose first high is this sample.
                If slope < averagingx Then
                    averagingx = slope
                End If
                If slope > averagingx + maxlevelIndent Then
                    increasingDirection2 = True
                    averagingy = slope
                    Crossing = i
                End If
            End If
            fullscalex = slope
        Next
        ' Drawing calls from here are paired with the FinishDrawingLeave call at the end, which
        ' targets this line's graph control children.
        Call StartDrawing()

        Call SetBrushes(System.Windows.Media.Brushes.LightBlue, System.Windows.Media.Brushes.LightBlue, 1)
        i1 = GetFrequencyFromIndex(waveline, 0)
        i2 = GetFrequencyFromIndex(waveline, 1)
        i2x = (i2 - i1)
        If SavedVariable.SpectrumAverageOn(waveline) Then
            ' The mode label sits 120 pixels in from the right edge. When both averaging and peak
            ' hold are set, averaging is the one named.
            Call DrawText("Averaging Mode", Form1.PaintGrid.ActualWidth - 120, 5, 12, Brushes.Yellow, fontweights.Normal)
        ElseIf SavedVariable.SpectrumMaxOn(waveline) Then
            Call DrawText("Peak Hold Mode", Form1.PaintGrid.ActualWidth - 120, 5, 12, Brushes.Yellow, fontweights.Normal)
        Else
            Call DrawText("Normal Mode", Form1.PaintGrid.ActualWidth - 120, 5, 12, Brushes.Yellow, fontweights.Normal)
        End If
        ' Channel 1 is drawn green and any other channel red.
        If Channel = 1 Then
            Call SetBrushes(System.Windows.Media.Brushes.Green, System.Windows.Media.Brushes.Green, 1)
        Else
            Call SetBrushes(System.Windows.Media.Brushes.Red, System.Windows.Media.Brushes.Red, 1)
        End If
        ' The trace is a chain of segments from each point to the next, so the first segment runs
        ' from point 0 to itself.
        y0 = SpectrumPointToYPixel(waveline, 0)
        leftx = SpectrumPointToXPixel(0)
        For i = 0 To GraphLength - 1
            y = SpectrumPointToYPixel(waveline, i)
            rightx = SpectrumPointToXPixel(i)
            If y > -1000000000 And y < 1000000000 Then

            Else
                pointon = 1
            End If
            Call DrawLine(leftx, y0, rightx, y)
            leftx = rightx
            y0 = y
        Next
        Call SetBrushes(Brushes.White, Brushes.White, 1)
        leftx = 0
        y0 = SpectrumPointToYPixel(waveline, 0)
        ' Each filled peak slot gets a diamond coloured by rank: red for the highest, then orange,
        ' then yellow.
        For i = 0 To pointSize - 1
            If maxlevelx(i) > -1000000000 And maxlevelx(i) < 1000000000 Then
                Call SetBrushes(System.Windows.Media.Brushes.White, System.Windows.Media.Brushes.White, 1)
                If i = 0 Then Call SetBrushes(Brushes.Red, Brushes.Red, 1)
                If i = 1 Then Call SetBrushes(Brushes.Orange, Brushes.Orange, 1)
                If i = 2 Then Call SetBrushes(Brushes.Yellow, Brushes.Yellow, 1)
                If i = 3 Then Call SetBrushes(Brushes.Green, Brushes.Green, 1)
                If i = 4 Then Call SetBrushes(Brushes.Blue, Brushes.Blue, 1)
                If i = 5 Then Call SetBrushes(Brushes.Purple, Brushes.Purple, 1)
                ycross = SpectrumPointToYPixel(waveline, ypoints(i))
                xcross = SpectrumPointToXPixel(ypoints(i))
                ' Half-width of the diamond in pixels. The four lines join the points 3 pixels
                ' above, right, below and left of the peak.
                ycross2 = 3
                Call DrawLine(xcross, ycross - ycross2, xcross + ycross2, ycross) 'draw x, then 90 degrees away +/-many pixels
                Call DrawLine(xcross - ycross2, ycross, xcross, ycross - ycross2) '3.14159265358979/2 away  (a like following the circle)
                Call DrawLine(xcross + ycross2, ycross, xcross, ycross + ycross2)
                Call DrawLine(xcross, ycross + ycross2, xcross - ycross2, ycross) '3.14159265358979/2 away

                ' The level label sits 12 pixels above the peak and the frequency label level with
                ' it, both 5 pixels to its right.
                Call DrawText(RxControlPanel.GetLevelStr(maxlevelx(i)) + UnitsString, SpectrumPointToXPixel(ypoints(i)) + 5, SpectrumPointToYPixel(waveline, ypoints(i)) - 12, 12, Brushes.White, Windows.FontWeights.Normal)

                ' The frequency shown is looked up with the marker's pixel column plus
                ' SpectrumHOffset.
                i1x = GetFrequencyFromIndex(waveline, SpectrumPointToXPixel(ypoints(i)) + SavedVariable.SpectrumHOffset)
                Call DrawText(RxControlPanel.GetFreqStr(i1x), SpectrumPointToXPixel(ypoints(i)) + 5, SpectrumPointToYPixel(waveline, ypoints(i)), 12, Brushes.White, Windows.FontWeights.Normal)
            End If
        Next i

        Call FinishDrawingLeave(WaveGraphControl(waveline).Children, 1, Nothing)


    End Sub
    ''' <summary>
    ''' Sets the shared DecibelMode from this line's setting, then draws the grid with matching
    ''' units, each enabled channel, and the frequency labels. Each DrawOneSpectrum call adds a
    ''' frame to the line's average or peak buffers, so with both channels on, both frames go into
    ''' the same buffers.
    ''' </summary>
    Sub DrawSpectrum(ByVal waveline As Integer, ByVal CH1On As Boolean, ByVal CH2On As Boolean)
        DecibelMode = SavedVariable.SpectrumAnalyzerdBOn(waveline)
        Dim UnitsString As String = "V"
        If DecibelMode Then UnitsString = "dB"
        Call DrawSpectrumGraph(DecibelMode, UnitsString, waveline)
        If CH1On Then Call DrawOneSpectrum(DecibelMode, waveline, 1)
        If CH2On Then Call DrawOneSpectrum(DecibelMode, waveline, 2)
        Call DrawSpectrumFrequencies(waveline)
    End Sub
    '-----------------------------------------------------------
    ' Dirty...just an example of the ondraw you will need to
    ' overload to draw your stuff. We are drawing a blue line...
    '-----------------------------------------------------------
    Public Sub VelvovexOnRender(ByVal dc As DrawingContext)
        dc.DrawLine(New System.Windows.Media.Pen(Brushes.Blue, 1), New System.Windows.Point(10, 10), New System.Windows.Point(20, 20))
    End Sub

    Public Sub GraphMouseMove(ByVal sender As Object, ByVal e As Input.MouseEventArgs)
        ' Static flag kept across calls. A move event that arrives while an earlier one is still
        ' being handled returns at once and is dropped, so WaveMouseMove never runs re-entrantly
        ' from here.
        Static Lockout As Boolean = False
        If Lockout Then Exit Sub
        Lockout = True
        VelvovexMoveFocus()
        Dim index, x1 As Integer
        ' Finds which of the 32 graph controls raised the event; if none match, index stays 0.
        For x1 = 0 To 31
            If sender Is WaveGraphControl(x1) Then index = x1
        Next
        Dim Where As System.Windows.Point = e.GetPosition(WaveGraphControl(index))
        Dim y2 As Double = Where.Y
        Dim X2 As Double = Where.X

        ' Button codes are 1 for left, 2 for right and 4 for middle, the same values WaveMouseDown
        ' and WaveMouseUp test. The drag origin is stored only when WaveDown goes from false to
        ' true, so it stays at the press point during a drag.
        WaveButton = 0
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            WaveButton = 1
            If WaveDown = False Then
                WaveOriginalX = X2
                WaveOriginalY = y2
            End If
            WaveDown = True
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            WaveButton = 2
            If WaveDown = False Then
                WaveOriginalX = X2
                WaveOriginalY = y2
            End If
            WaveDown = True
        ElseIf e.MiddleButton = Input.MouseButtonState.Pressed Then
            WaveButton = 4
            If WaveDown = False Then
                WaveOriginalX = X2
                WaveOriginalY = y2
            End If
            WaveDown = True

        Else 'Already up.
            WaveDown = False
        End If
        WaveMouseMove(X2, y2, index)
        Lockout = False
    End Sub


    Public Sub GraphMouseWheel(ByVal sender As Object, ByVal e As Input.MouseWheelEventArgs)
        ' Same re-entry guard as GraphMouseMove, with its own flag.
        Static Lockout As Boolean = False
        If Lockout Then Exit Sub
        Lockout = True
        ' Marking the event handled stops it bubbling to parent controls, so an enclosing scroller
        ' does not also scroll.
        e.Handled = True
        Dim index, x1 As Integer
        For x1 = 0 To 31
            If sender Is WaveGraphControl(x1) Then index = x1
        Next
        Dim Where As System.Windows.Point = e.GetPosition(WaveGraphControl(index))
        Dim y2 As Double = Where.Y
        Dim X2 As Double = Where.X

        ' With the left button held, the wheel steps the volts-per-division control by one, within
        ' its minimum and maximum. With the right or middle button held, the wheel does nothing.
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            'Left button held: the wheel changes the vertical scale.
            If e.Delta > 0 Then
                'Wheel up.
                If WaveVoltsPerDivControl(index).Value < WaveVoltsPerDivControl(index).Maximum Then WaveVoltsPerDivControl(index).Value = WaveVoltsPerDivControl(index).Value + 1
            Else
                'Wheel down.
                If WaveVoltsPerDivControl(index).Value > WaveVoltsPerDivControl(index).Minimum Then WaveVoltsPerDivControl(index).Value = WaveVoltsPerDivControl(index).Value - 1
            End If
        ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
            'ignore
        ElseIf e.MiddleButton = Input.MouseButtonState.Pressed Then
            'ignore
        Else
            'Just a Wheel Move
            'Check the UP or DOWN status.
            If e.Delta > 0 Then
                'Wheel up: zoom in.
                TurnDownElements = index
                ' A bare wheel zooms around the pointer's x. TurnDownElements records which graph
                ' the event came from, and the current TimerScrollScaleValue is the step size.
                Call ZoomIn(X2, TimerScrollScaleValue)
            Else
                'Wheel down: zoom out.
                TurnDownElements = index
                Call ZoomOut(X2, TimerScrollScaleValue)
            End If
        End If
        Lockout = False

    End Sub

    Public Sub GraphMouseUp(ByVal sender As Object, ByVal e As Input.MouseEventArgs)
        Dim index, x As Integer
        For x = 0 To 31
            If sender Is WaveGraphControl(x) Then index = x
        Next
        Dim Where As System.Windows.Point = e.GetPosition(WaveGraphControl(index))
        Dim y2 As Double = Where.Y
        Dim X2 As Double = Where.X

        ' Passes on the button recorded by the last move event.
        Call WaveMouseUp(WaveButton, X2, y2, index)
    End Sub


    ''' <summary>
    ''' Zooms in by raising the scroll value by Speed while keeping the sample under pixel x at that
    ''' pixel. Example: start 1000, 10 samples per pixel and x 50 give newsample 1500. If the new
    ''' scale is 5, the start becomes 1500 - 250 = 1250, and pixel 50 still shows 1500.
    ''' </summary>
    Public Sub ZoomIn(ByVal x As Double, ByVal Speed As Integer)
        Dim span As Long
        LogTime("StartZoom")

        ' Each zoom raises the step used by the next wheel or click zoom, capped at 3. The caller
        ' passed the value from before this rise.
        TimerScrollScaleValue += 1
        If TimerScrollScaleValue > 3 Then TimerScrollScaleValue = 3
        ClearNext = True
        TimerDisplayDetailsCountdown = 20
        ' The scroll bar is first reloaded from KnobValue2. Zooming happens only when more than
        ' Speed steps remain below Maximum: with Maximum 100 and Speed 3, only while Value is
        ' under 97.
        Form1.HScroll1.Value = SavedVariable.KnobValue2
        If Form1.HScroll1.Maximum - Speed > Form1.HScroll1.Value Then
            ' The sample under the pointer is taken before the scale changes.
            Dim newsample As Double = SavedVariable.TStartingSample + SavedVariable.TScale * x

            Form1.HScroll1.Value = Form1.HScroll1.Value + Speed
            Dim centerSample As Long = SavedVariable.TCenterSample
            Dim scaleValue As Short = Form1.HScroll1.Value
            ' The view is rescaled, recentred on the old centre sample and rescaled again. The
            ' pointer anchoring below then overwrites the start sample.
            SetHorizontalScale(scaleValue)
            CenterScreenAroundSample(centerSample)
            scaleValue = Form1.HScroll1.Value
            SetHorizontalScale(scaleValue)
            span = x
            Dim oldsample As Long = SavedVariable.TStartingSample
            SavedVariable.TStartingSample = newsample - span * SavedVariable.TScale
            Dim newsample2 As Long = SavedVariable.TStartingSample
            ' TriggerOffset moves opposite to the start sample in the anchoring step: if that step
            ' moves the start from 1000 to 1250, TriggerOffset drops by 250.
            SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (oldsample - newsample2)
            ' The pointer's sample becomes the new centre, which the next zoom recentres on.
            SavedVariable.TCenterSample = newsample
            DrawWaves()
        End If
        LogTime("EndZoom")
    End Sub
    ''' <summary>
    ''' Mirror of ZoomIn: lowers the scroll value by Speed, needs more than Speed steps above
    ''' Minimum, and also raises the step counter. x arrives as a whole number of pixels, so a
    ''' fractional pointer position is rounded before anchoring.
    ''' </summary>
    Public Sub ZoomOut(ByVal x As Integer, ByVal Speed As Integer)
        Dim span As Integer
        LogTime("StartZoom")
        TimerScrollScaleValue += 1
        If TimerScrollScaleValue > 3 Then TimerScrollScaleValue = 3
        ClearNext = True
        TimerDisplayDetailsCountdown = 20
        Form1.HScroll1.Value = SavedVariable.KnobValue2
        If Form1.HScroll1.Minimum + Speed < Form1.HScroll1.Value Then
            Dim newsample As Double = SavedVariable.TStartingSample + SavedVariable.TScale * x
            Form1.HScroll1.Value = Form1.HScroll1.Value - Speed
            Dim centerSample As Long = SavedVariable.TCenterSample
            Dim scaleValue As Short = Form1.HScroll1.Value
            SetHorizontalScale(scaleValue)
            CenterScreenAroundSample(centerSample)
            scaleValue = Form1.HScroll1.Value
            SetHorizontalScale(scaleValue)
            span = x
            Dim oldsample As Long = SavedVariable.TStartingSample
            SavedVariable.TStartingSample = newsample - span * SavedVariable.TScale
            Dim newsample2 As Long = SavedVariable.TStartingSample
            SavedVariable.TriggerOffset = SavedVariable.TriggerOffset + (oldsample - newsample2)
            SavedVariable.TCenterSample = newsample
            DrawWaves()
        End If
        LogTime("EndZoom")
    End Sub


    Public Sub WaveMouseDown(ByVal butt As Integer, ByVal x As Double, ByVal y As Double, ByVal index As Integer)
        ' Capturing the mouse makes the matching up event reach this graph even if the button is
        ' released outside it; WaveMouseUp releases the capture.
        WaveGraphControl(index).CaptureMouse()

        ' Left and right presses start a possible drag: WaveMove is cleared, and the origin point
        ' and centre sample are saved.
        If butt = 1 Then
            WaveDown = True
            WaveMove = False
            WaveButton = 1

            WaveOriginalX = x
            WaveOriginalY = y
            WaveOriginalTCenterSample = SavedVariable.TCenterSample

        ElseIf butt = 2 Then
            WaveDown = True
            WaveMove = False
            WaveButton = 2

            WaveOriginalX = x
            WaveOriginalY = y
            WaveOriginalTCenterSample = SavedVariable.TCenterSample

        ElseIf butt = 4 Then
            ' A middle press adds a marker only when this check returns true.
            If ThouShaltNotStealOrAreDamnedToHellSweetDreams() = False Then Exit Sub

            Form1.ShowMarkerMenu.IsChecked = True
            Dim marker As Integer
            ' Uses the first free slot of 0 to 100; if all 101 are on, no marker is added but the
            ' waves are still redrawn. The position is the sample under the pointer. The text is
            ' the slot number formatted by Str, which adds a leading space, so slot 3 becomes "
            ' 3".
            For marker = 0 To 100
                If SavedVariable.MarkerOn(marker) = False Then
                    SavedVariable.MarkerWave(marker) = index
                    SavedVariable.MarkerOn(marker) = True
                    SavedVariable.MarkerPosition(marker) = SavedVariable.TStartingSample + x * SavedVariable.TScale
                    SavedVariable.MarkerDirection(marker) = &H100
                    SavedVariable.MarkerText(marker) = Str(marker)
                    Exit For
                End If
            Next marker
            IgnoreNextClick = True
            DrawWaves()
        End If


    End Sub

    Public Sub WaveMouseUp(ByVal butt As Integer, ByVal x As Double, ByVal y As Double, ByVal index As Integer)
        Dim activechan As Integer
        IgnoreNextClick = False
        ' No drag happened, so this is a click. The chosen channel is the one whose stored trace
        ' at column x lies vertically nearest the click. Distances start at 1,000,000, so a
        ' channel not shown on this graph (bits 1 and 2 of WaveSignals) never wins. Example: a
        ' click at y 100 with channel 1 at 120 and channel 2 at 90 gives 20 and 10, so channel 2.
        If WaveMove = False Then
            Dim d1, d2, d3, d4, adjustedY As Integer
            d1 = 1000000
            d2 = 1000000
            d3 = 1000000
            d4 = 1000000
            Dim VOLTS As Single
            If (SavedVariable.WaveSignals(index) And 1) Then
                Dim LP As Single = SavedVariable.CH1LeftPosition
                Dim VPD As Single = SavedVariable.ScopeVoltsPerDiv1
                activechan = 1
                adjustedY = PixelGivenADCCount(ScopeMaxStore(activechan, x), activechan, WaveGraphControl(index).ActualHeight, SavedVariable.NumberOfDiv, True)
                d1 = Abs(y - adjustedY)

            End If
            If (SavedVariable.WaveSignals(index) And 2) Then
                Dim LP As Single = SavedVariable.CH2LeftPosition
                Dim VPD As Single = SavedVariable.ScopeVoltsPerDiv2
                activechan = 2
                adjustedY = PixelGivenADCCount(ScopeMaxStore(activechan, x), activechan, WaveGraphControl(index).ActualHeight, SavedVariable.NumberOfDiv, True)
                d2 = Abs(y - adjustedY)

            End If


            ' Ties, and the case where neither channel is shown, choose channel 2.
            If d1 < d2 Then
                ActiveAnalogChannel = 1
                Dim LP As Single = SavedVariable.CH1LeftPosition
                Dim VPD As Single = SavedVariable.ScopeVoltsPerDiv1
                activechan = 1
            Else
                ActiveAnalogChannel = 2
                Dim LP As Single = SavedVariable.CH2LeftPosition
                Dim VPD As Single = SavedVariable.ScopeVoltsPerDiv2
                activechan = 2
            End If
            VOLTS = VoltsGivenADCCount(ScopeMaxStore(activechan, x), activechan)
            ' On graphs whose BusType is 100, a left click places the first time cursor and
            ' voltage, and a right click the second. On other graphs, a left click zooms in and a
            ' right click zooms out at x. A middle click does nothing here, since its marker was
            ' added on press.
            If SavedVariable.BusType(index) = 100 Then
                If butt = 1 Then
                    SavedVariable.TXCursor = SampleGivenPixel(x)
                    SavedVariable.TY1Cursor = VOLTS
                    SavedVariable.TY1Channel = activechan
                    DrawWaves()
                ElseIf butt = 4 Then
                ElseIf butt = 2 Then
                    SavedVariable.TOCursor = SampleGivenPixel(x)
                    SavedVariable.TY2Cursor = VOLTS
                    SavedVariable.TY2Channel = activechan
                    DrawWaves()
                End If
            Else
                If butt = 1 Then
                    ZoomIn(x, TimerScrollScaleValue)
                ElseIf butt = 4 Then
                ElseIf butt = 2 Then
                    ZoomOut(x, TimerScrollScaleValue)
                End If
            End If

        ElseIf WaveButton = 1 Then
        Else
            ' After a drag with any button other than left, the two x positions are put in
            ' ascending order and the waves are redrawn.
            Dim x11, x12, temp As Double
            If SavedVariable.BusType(index) Then
                x11 = x
                x12 = WaveOriginalX
                If x11 > x12 Then
                    temp = x11
                    x11 = x12
                    x12 = temp
                End If
                Dim AlternateFrame As Boolean = SavedVariable.ProtocolOn(index)

            End If

            DrawWaves()
            IgnoreNextClick = True
        End If

        ' The capture taken in WaveMouseDown is released and the press state cleared on every
        ' path.
        WaveGraphControl(index).ReleaseMouseCapture()
        WaveDown = False
    End Sub

End Module
