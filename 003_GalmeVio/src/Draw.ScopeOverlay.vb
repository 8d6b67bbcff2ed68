' Draws the overlay decorations for the scope-style wave displays, the time ruler above them, and
' a removable quick-measure image. DrawTheCoolStuffonOScope visits up to 32 wave slots and, for
' each in-use wave of bus type 100, builds up to five layers. Each layer is opened by
' StartDrawingWave and closed by FinishDrawingWaveLeave with its own opacity: an optional grid,
' edge labels, cursor markers with the trigger line, per-channel scale text with ground symbols,
' and zero lines. DrawTickMarks draws the centre time and the signed division labels into the
' Timestamp canvas, optionally adds a vertical grid to each wave, and then refreshes the
' measurement readouts from the cursor positions. The InstaMeasure routines share Instadv, Instadc
' and Globalimg, so Start must run before Finish, and Clear removes only the image the last Finish
' added.
Option Explicit On

Imports System
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports System.Reflection

Imports System.Windows.Controls
Imports System.Windows.Shell
Imports System.Windows.Input
Imports Microsoft.VisualBasic.PowerPacks
Imports FenvaVikRXControlAssembly
Imports CustomGalmeVioDecoderRX


Partial Module Draw


    ''' <summary>
    ''' Before drawing, it recalculates the Y cursor voltages, so every label and marker below uses
    ''' the same values. Every PixelGivenVolts result is kept only when it lies strictly between 0
    ''' and the wave control's height. A level exactly on an edge, or outside the plot, is therefore
    ''' silently not drawn.
    ''' </summary>
    Public Sub DrawTheCoolStuffonOScope()
        Dim MaxBarWidth As Integer
        Dim centerpixel As Long
        Dim time1str As Single
        Dim time1hstr As Single, time1mstr, time1sstr, time1msstr, Cursorstr As String
        Dim i As Integer
        Dim myColor As System.Windows.Media.Color
        Dim tempstr As String
        Dim highpoint As Single
        Dim whichchannel As Integer
        Dim tempopac As Double
        Dim TriggerChannel As Integer

        ' The Y cursors follow the X cursors. Y1 takes its channel's voltage at the X1 sample
        ' (TXCursor), and Y2 takes its channel's voltage at the X2 sample (TOCursor).
        ' DrawTickMarks later reads these same fields for its Y readouts.
        Globals.SavedVariable.TY1Cursor = VoltsGivenSample(Globals.SavedVariable.TXCursor, Globals.SavedVariable.TY1Channel)
        Globals.SavedVariable.TY2Cursor = VoltsGivenSample(Globals.SavedVariable.TOCursor, Globals.SavedVariable.TY2Channel)
        centerpixel = Form1.PaintGrid.ActualWidth / 2
        MaxBarWidth = NAME_CONTROL_WIDTH
   
   '************* draw DRONE stuff on OScope display
   For cc As Integer = 0 To 31
            ' Slots that are not in use are skipped, so a wave control is never touched unless its
            ' slot is active.
            If (Globals.SavedVariable.WaveInUse(cc) = False) Then Continue For

            ' Only waves with bus type 100 get the scope overlay; other in-use waves get nothing
            ' from this method.
            If Globals.SavedVariable.BusType(cc) = 100 Then


                DrawCursorsWave(cc)

                Dim YValue1 As Integer
                Dim YValue2 As Integer

                ' The optional grid draws eight horizontal lines at i times height/8, for i from 1
                ' to 8, at 0.4 opacity. For a 400-pixel-high control this gives lines at 50, 100
                ' and so on up to 400, so the last line lies on the bottom edge.
                If Globals.SavedVariable.ProFeaturesEnabled And SavedConfig.AnalogGridOn Then

                    StartDrawingWave(cc)
                    SetBrushes(Brushes.Gray, Brushes.Gray, 1)
                    For i = 1 To 8
                        DrawLineWave(cc, 0, CInt(i * (WaveGraphControl(cc).ActualHeight / 8)), CInt(WaveGraphControl(cc).ActualWidth), CInt(i * (WaveGraphControl(cc).ActualHeight / 8)))
                    Next i
                    FinishDrawingWaveLeave(cc, 0.4, Nothing)
                End If

                StartDrawingWave(cc)
                ' Subtracting 8 lifts the 12-point label so it sits roughly centred on the level,
                ' not hanging below it. The bounds test uses the shifted value, so a level within
                ' 8 pixels of the top gets no label even though the level itself is on screen.
                YValue1 = PixelGivenVolts(Globals.SavedVariable.TY1Cursor, Globals.SavedVariable.TY1Channel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv) - 8
                If YValue1 < WaveGraphControl(cc).ActualHeight And YValue1 > 0 Then DrawTextWave(cc, "Y1", 0, YValue1, 12, New System.Windows.Media.SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY1Color)))

                YValue2 = PixelGivenVolts(Globals.SavedVariable.TY2Cursor, Globals.SavedVariable.TY2Channel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv) - 8
                If YValue2 < WaveGraphControl(cc).ActualHeight And YValue2 > 0 Then DrawTextWave(cc, "Y2", 0, YValue2, 12, New System.Windows.Media.SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY2Color)))

                ' The "T" edge label always converts the trigger level with channel 1's scale. The
                ' dashed trigger line further down picks its channel from TriggerSetting instead.
                YValue1 = PixelGivenVolts(Globals.GlobalTriggerLevel, 1, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv) - 8
                If YValue1 < WaveGraphControl(cc).ActualHeight And YValue1 > 0 Then DrawTextWave(cc, "T", 0, YValue1, 12, Brushes.Red)

                ' Each channel's zero-volt level gets a green "G" at x 13. When both channels map
                ' zero to the same pixel, the two labels overlap.
                YValue1 = PixelGivenVolts(0, 1, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv) - 8
                If YValue1 < WaveGraphControl(cc).ActualHeight And YValue1 > 0 Then DrawTextWave(cc, "G", 13, YValue1, 12, Brushes.Green)

                YValue1 = PixelGivenVolts(0, 2, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv) - 8
                If YValue1 < WaveGraphControl(cc).ActualHeight And YValue1 > 0 Then DrawTextWave(cc, "G", 13, YValue1, 12, Brushes.Green)

                Dim dropShadowEffect1 As New DropShadowEffect()

                ' Set the depth of the shadow being cast.
                dropShadowEffect1.ShadowDepth = 0

                dropShadowEffect1.BlurRadius = 4

                'make efect white
                dropShadowEffect1.Color = Colors.White

                ' Freeze the DropShadowEffect to make it immutable (optimization).
                dropShadowEffect1.Freeze()

                'draw cool stuff on MAIN scope
                FinishDrawingWaveLeave(cc, 1, Nothing)


                ' The second layer holds the cursor markers and the trigger line, drawn at full
                ' opacity.
                StartDrawingWave(cc)        'second layer 'draw cursors
                'cursors
                If (Globals.SavedVariable.YCursorsOn And Globals.SavedVariable.BusType(cc) = 100) Then

                    Dim PixelX1 As Integer
                    Dim PixelX2 As Integer
                    Dim PixelY1 As Integer
                    Dim PixelY2 As Integer

                    ' The X positions come from the sample indices of the two X cursors. The Y
                    ' positions come from the voltages just refreshed at the top of the method, so
                    ' each marker sits where its X cursor crosses its channel's trace.
                    PixelX2 = PixelGivenSample(Globals.SavedVariable.TOCursor)
                    PixelX1 = PixelGivenSample(Globals.SavedVariable.TXCursor)

                    PixelY1 = PixelGivenVolts(Globals.SavedVariable.TY1Cursor, Globals.SavedVariable.TY1Channel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)
                    PixelY2 = PixelGivenVolts(Globals.SavedVariable.TY2Cursor, Globals.SavedVariable.TY2Channel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)

                    ' A marker is drawn only when both its coordinates are strictly inside the
                    ' plot. X is checked against PaintGrid's width, while Y is checked against
                    ' this wave control's height.
                    If PixelX1 > 0 And PixelX1 < Form1.PaintGrid.ActualWidth And PixelY1 > 0 And PixelY1 < WaveGraphControl(cc).ActualHeight Then

                        Dim X As Long
                        Dim Y As Integer
                        Dim SM As Integer

                        X = PixelX1
                        Y = PixelY1
                        ' SM is the half-size of the diamond marker. With X=100 and Y=50, the four
                        ' lines join (100,46), (104,50), (100,54) and (96,50).
                        SM = 4

                        ' Channel 1 formats the value with channel 1's units. Any other channel
                        ' number falls through to channel 2.
                        If Globals.SavedVariable.TY1Channel = 1 Then
                            Cursorstr = AnalogChannelValue((Globals.SavedVariable.TY1Cursor), 1)
                        Else
                            Cursorstr = AnalogChannelValue((Globals.SavedVariable.TY1Cursor), 2)
                        End If

                        ' A 20-pixel tick in the cursor's colour at CursorWidth is drawn first. A
                        ' half-opacity white dotted line is then drawn over the same segment, so
                        ' the tick stays visible on any colour.
                        SetBrushes(New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY1Color)), New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY1Color)), CursorWidth)
                        DrawLineWave(cc, PixelX1 - 10, PixelY1, PixelX1 + 10, PixelY1)

                        SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                        DrawLineWave(cc, PixelX1 - 10, PixelY1, PixelX1 + 10, PixelY1)

                        SetBrushes(Brushes.White, Brushes.White, 1)
                        DrawLineWave(cc, X, Y - SM, X + SM, Y)
                        DrawLineWave(cc, X + SM, Y, X, Y + SM)
                        DrawLineWave(cc, X, Y + SM, X - SM, Y)
                        DrawLineWave(cc, X - SM, Y, X, Y - SM)

                        ' The value text is placed 4 pixels right of the cursor point and 16
                        ' pixels above it, clear of the diamond.
                        DrawTextWave(cc, Cursorstr, CInt(X + SM), CInt(Y - 16), 12, Brushes.White)
                    End If

                    If PixelX2 > 0 And PixelX2 < Form1.PaintGrid.ActualWidth And PixelY2 > 0 And PixelY2 < WaveGraphControl(cc).ActualHeight Then
                        Dim X As Long
                        Dim Y As Integer
                        Dim SM As Integer

                        X = PixelX2
                        Y = PixelY2
                        SM = 4

                        If Globals.SavedVariable.TY2Channel = 1 Then
                            Cursorstr = AnalogChannelValue((Globals.SavedVariable.TY2Cursor), 1)
                        Else
                            Cursorstr = AnalogChannelValue((Globals.SavedVariable.TY2Cursor), 2)
                        End If

                        SetBrushes(New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY2Color)), New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.CursorY2Color)), CursorWidth)
                        DrawLineWave(cc, PixelX2 - 10, PixelY2, PixelX2 + 10, PixelY2)

                        SetBrushesDashOpacity(Brushes.White, Brushes.White, 1, DashStyles.Dot, 0.5)
                        DrawLineWave(cc, PixelX2 - 10, PixelY2, PixelX2 + 10, PixelY2)

                        SetBrushes(Brushes.White, Brushes.White, 1)
                        DrawLineWave(cc, X, Y - SM, X + SM, Y)
                        DrawLineWave(cc, X + SM, Y, X, Y + SM)
                        DrawLineWave(cc, X, Y + SM, X - SM, Y)
                        DrawLineWave(cc, X - SM, Y, X, Y - SM)

                        DrawTextWave(cc, Cursorstr, CInt(X + SM), CInt(Y - 16), 12, Brushes.White)

                    End If

                    ' Trigger settings 2 and 3 are the rise and fall cases labelled for channel 1
                    ' below, so they select channel 1. Every other value, including 4 and 5
                    ' (channel 2's rise and fall) and any unlisted setting, selects channel 2.
                    If Globals.SavedVariable.TriggerSetting(cc) = 3 Or Globals.SavedVariable.TriggerSetting(cc) = 2 Then
                      TriggerChannel = 1
                    Else
                      TriggerChannel = 2
                    End If

                    Dim highpixel As Double
                    highpixel = PixelGivenVolts(Globals.GlobalTriggerLevel, TriggerChannel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)

                    ' The dashed trigger line spans the full control width and is drawn only while
                    ' the level maps inside the plot.
                    If highpixel > 0 And highpixel < WaveGraphControl(cc).ActualHeight Then
                      SetBrushesDashed(New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.TriggerColor)), New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.TriggerColor)), 1)
                        DrawLineWave(cc, 0, highpixel, WaveGraphControl(cc).ActualWidth, highpixel)
                    End If

                End If

                FinishDrawingWaveLeave(cc, 1, Nothing)


                ' The third layer holds the scale text and ground symbols. Bit value 1 of
                ' WaveSignals enables channel 1's block (top-left) and bit value 2 enables channel
                ' 2's block (top-right); each is tested on its own, so both can show.
                StartDrawingWave(cc)  'third layer 'draw inside parts
                If (Globals.SavedVariable.WaveSignals(cc) And 1) Then
                    myColor = Colors.Green
                    SetBrushes(Brushes.DarkGreen, Brushes.DarkGreen, 1)
                    ' The ground symbol is centred on x 10. A 4-pixel stem runs down from the zero
                    ' level, followed by three bars of width 10, 6 and 2 at 4, 7 and 10 pixels
                    ' below it.
                    i = PixelGivenVolts(0, 1, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)
                    If (i > 0) And (i < WaveGraphControl(cc).ActualHeight) Then
                        DrawLineWave(cc, 10, i, 10, i + 4)
                        DrawLineWave(cc, 5, i + 4, 15, i + 4)
                        DrawLineWave(cc, 7, i + 7, 13, i + 7)
                        DrawLineWave(cc, 9, i + 10, 11, i + 10)
                    End If
                    ' Time per division is scaled by 1e9 into nanoseconds, and the unit is chosen
                    ' by magnitude. For example, 0.0005 s gives 500000 ns, which is below 1e6, so
                    ' it divides by 1000 and shows "500 us/div". The "##0" format drops the
                    ' fractional part of the displayed number.
                    time1str = CSng(Globals.SavedVariable.TimePerDiv * 1000000000.0) 'In nanoseconds
                    If Math.Abs(time1str) < 1000 Then
                        time1hstr = time1str
                        Cursorstr = Format(time1hstr, "##0") + " ns/div"
                    ElseIf Math.Abs(time1str) < 1000000 Then
                        time1hstr = time1str / (1000)
                        Cursorstr = Format(time1hstr, "##0") + " us/div"
                    ElseIf Math.Abs(time1str) < 1000000000 Then
                        time1hstr = time1str / (1000000)
                        Cursorstr = Format(time1hstr, "##0") + " ms/div"
                    Else
                        time1hstr = time1str / (1000000000)
                        Cursorstr = Format(time1hstr, "##0") + " s/div"
                    End If
                    ' tempstr holds channel 1's volts-per-division text. It is reused after "Fall"
                    ' or "Rise" on the third text row.
                    tempstr = AnalogChannelValue(Globals.SavedVariable.ScopeVoltsPerDiv1, 1)
                    SetBrushes(New SolidColorBrush(myColor), New SolidColorBrush(myColor), 1)
                    DrawTextWave(cc, tempstr + "/div", 10, 10, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    DrawTextWave(cc, Cursorstr, 10, 30, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    If Globals.SavedVariable.TriggerSetting(cc) = 3 Then
                        ' 50 is the y of a third text row, below the rows at 10 and 30.
                        DrawTextWave(cc, "Fall " + (tempstr), 10, 50, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    ElseIf Globals.SavedVariable.TriggerSetting(cc) = 2 Then
                        DrawTextWave(cc, "Rise " + (tempstr), 10, 50, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    End If
                End If
                If (Globals.SavedVariable.WaveSignals(cc) And 2) Then
                    myColor = Colors.Red

                    SetBrushes(Brushes.DarkRed, Brushes.DarkRed, 1)
                    i = PixelGivenVolts(0, 2, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)
                    If (i > 0) And (i < WaveGraphControl(cc).ActualHeight) Then
                        DrawLineWave(cc, 10, i, 10, i + 4)
                        DrawLineWave(cc, 5, i + 4, 15, i + 4)
                        DrawLineWave(cc, 7, i + 7, 13, i + 7)
                        DrawLineWave(cc, 9, i + 10, 11, i + 10)
                    End If
                    ' The time text is computed again from the same shared TimePerDiv, so both
                    ' channel blocks always show an identical time-per-division string.
                    time1str = CSng(Globals.SavedVariable.TimePerDiv * 1000000000.0)
                    If Math.Abs(time1str) < 1000 Then
                        time1hstr = time1str
                        Cursorstr = Format(time1hstr, "##0") + " ns/div"
                    ElseIf Math.Abs(time1str) < 1000000 Then
                        time1hstr = time1str / (1000)
                        Cursorstr = Format(time1hstr, "##0") + " us/div"
                    ElseIf Math.Abs(time1str) < 1000000000 Then
                        time1hstr = time1str / (1000000)
                        Cursorstr = Format(time1hstr, "##0") + " ms/div"
                    Else
                        time1hstr = time1str / (1000000000)
                        Cursorstr = Format(time1hstr, "##0") + " s/div"
                    End If
                    tempstr = AnalogChannelValue(Globals.SavedVariable.ScopeVoltsPerDiv2, 2)
                    SetBrushes(New SolidColorBrush(myColor), New SolidColorBrush(myColor), 1)
                    ' Channel 2's block is placed 80 pixels left of PaintGrid's right edge. For a
                    ' 1000-pixel width that puts x at 920, and a longer string can run past the
                    ' edge.
                    DrawTextWave(cc, tempstr + "/div", CInt(Form1.PaintGrid.ActualWidth - 80), 10, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    DrawTextWave(cc, Cursorstr, CInt(Form1.PaintGrid.ActualWidth - 80), 30, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    If Globals.SavedVariable.TriggerSetting(cc) = 5 Then
                        DrawTextWave(cc, "Fall " + (tempstr), CInt(Form1.PaintGrid.ActualWidth - 80), 50, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    ElseIf Globals.SavedVariable.TriggerSetting(cc) = 4 Then
                        DrawTextWave(cc, "Rise " + (tempstr), CInt(Form1.PaintGrid.ActualWidth - 80), 50, 12, New System.Windows.Media.SolidColorBrush(myColor))
                    End If
                End If
                FinishDrawingWaveLeave(cc, 1, Nothing)


                ' The fourth layer draws the full-width zero line for each enabled channel at 0.3
                ' opacity, so it stays fainter than the markers above.
                StartDrawingWave(cc)  'fourth layer - draw the zeros - (could also draw the grid here)
                If (Globals.SavedVariable.WaveSignals(cc) And 1) Then
                    myColor = Colors.Green
                    SetBrushes(Brushes.DarkGreen, Brushes.DarkGreen, CursorWidth)
                    whichchannel = 1
                    i = PixelGivenVolts(0, whichchannel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)
                    If (i > 0) And (i < WaveGraphControl(cc).ActualHeight) Then
                        DrawLineWave(cc, 0, i, CInt(WaveGraphControl(cc).ActualWidth), i)
                    End If

                End If

                If (Globals.SavedVariable.WaveSignals(cc) And 2) Then
                    myColor = Colors.Red
                    SetBrushes(Brushes.DarkRed, Brushes.DarkRed, CursorWidth)
                    whichchannel = 2
                    i = PixelGivenVolts(0, whichchannel, CShort(WaveGraphControl(cc).ActualHeight), Globals.SavedVariable.NumberOfDiv)
                    If (i > 0) And (i < WaveGraphControl(cc).ActualHeight) Then
                        DrawLineWave(cc, 0, i, CInt(WaveGraphControl(cc).ActualWidth), i)
                    End If

                End If
                FinishDrawingWaveLeave(cc, 0.3, Nothing)

            End If    'in use

        Next cc  'wave

    End Sub

    ''' <summary>
    ''' Draws the time ruler into Form1.Timestamp and then updates the cursor readout labels. The
    ''' guard clauses for zero width, zero TScale and zero SamplesPerDiv all exit before
    ''' StartDrawing, so no drawing is left open. Tick and grid spacing is NAME_CONTROL_WIDTH pixels
    ''' per division, measured from PaintGrid's centre.
    ''' </summary>
    Public Sub DrawTickMarks()
        Dim i As Single
        Dim j As Integer
        Dim centerpixel As Long
        Dim xcursorscale As Integer = 10
        Dim SamplesPerDivLong As Long = CLng(Globals.SavedVariable.SamplesPerDiv)
        Dim deltaX As Single
        Dim time2str As Long
        Dim upperset As Single
        Dim ypos1, ypos2 As Single
        Dim TickHeight As Single
        Dim TLeftXDelta As Long
        Dim TText As String
        Dim LoopIncrementSave As Long
        Dim bardivwidth As Integer
        Dim bardivwidth2 As Long
        Dim BusType As Integer
        Dim TPM0 As Double
        'write out the time scale on the TICKS part
        If Form1.PaintGrid.ActualWidth = 0 Then Exit Sub
        If Globals.SavedVariable.TScale = 0 Then Exit Sub
        'OK, lets start drawing on the divisions!
        'Warning:the width of the "time" control (Timestamp) does not necessarily match the width of the actual draw grid.
        bardivwidth = NAME_CONTROL_WIDTH
        If Globals.SavedVariable.SamplesPerDiv = 0 Then Exit Sub

        bardivwidth2 = Form1.PaintGrid.ActualWidth * Globals.SavedVariable.TScale
        TickHeight = CSng(Form1.Timestamp.ActualHeight)

        ProfileTick("Tick Start")

        StartDrawing()

        'draw center time label
        centerpixel = CLng(Form1.PaintGrid.ActualWidth / 2) 'here since Form1.Width changes immediately
        ' The centre label shows the time of TCenterSample, centred in a 200-pixel band around the
        ' middle pixel. It is placed at y -2 in bold, so it stands out from the division labels.
        TText = TimeString_Renamed(Globals.SavedVariable.TCenterSample)
        DrawTextCenteredWeight(TText, centerpixel - 100, centerpixel + 100, -2, FONT_MAX, Brushes.Black, 12, FontWeights.UltraBold)

        ProfileTick("Tick Center")

        LoopIncrementSave = 0 'just to remove a warning
        ' The loop alternates sides. k = Int(i/2), even i places a tick k divisions right of
        ' centre, and odd i places one k divisions left. So i=0 and i=1 are both the centre, i=2
        ' is +1 and i=3 is -1, which allows at most 25 divisions each way.
        For i = 0 To 50
            LoopIncrementSave = CLng(Math.Abs(Int(i / 2)))
            If (i And 1) Then
                'this math is suspect
                If (bardivwidth * LoopIncrementSave > ((Form1.PaintGrid.ActualWidth / 2) - 60)) Then Continue For

                TText = "-" + (AbsoluteTimeString(CLng(Globals.SavedVariable.SamplesPerDiv * LoopIncrementSave)))

                TLeftXDelta = centerpixel - bardivwidth * LoopIncrementSave

                ' When k is 0 the label is skipped, because the centre label already covers that
                ' spot. The tick itself is still drawn there, for both i=0 and i=1.
                If LoopIncrementSave Then
                    DrawTextCenteredWeight(TText, TLeftXDelta - 100, TLeftXDelta + 100, 2, 11, Brushes.Black, 12, FontWeights.Normal)
                End If
            Else
                If (bardivwidth * LoopIncrementSave > ((Form1.PaintGrid.ActualWidth / 2))) Then Exit For
                TText = "+" + (AbsoluteTimeString(CLng(Globals.SavedVariable.SamplesPerDiv * LoopIncrementSave)))
                TLeftXDelta = centerpixel + bardivwidth * LoopIncrementSave

                If LoopIncrementSave Then
                    DrawTextCenteredWeight(TText, TLeftXDelta - 100, TLeftXDelta + 100, 2, 11, Brushes.Black, 12, FontWeights.Normal)
                End If
            End If
            ' After the label, LoopIncrementSave is reused to hold the tick's x pixel. Several
            ' short strokes between heights -3 and -1 converge on that x, and a 4-pixel grey base
            ' line is drawn at height -3.
            LoopIncrementSave = TLeftXDelta
            SetBrushes(Brushes.Black, Brushes.Black, 1)
            DrawLine(LoopIncrementSave - 1, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 1))
            DrawLine(LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 1))
            DrawLine(LoopIncrementSave + 2, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 1))
            DrawLine(LoopIncrementSave + 1, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 1))

            SetBrushes(Brushes.DimGray, Brushes.DimGray, 1)
            DrawLine(LoopIncrementSave - 2, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave, CSng(Form1.Timestamp.ActualHeight - 1))

            SetBrushes(Brushes.DimGray, Brushes.DimGray, 1)
            DrawLine(LoopIncrementSave - 2, CSng(Form1.Timestamp.ActualHeight - 3), LoopIncrementSave + 2, CSng(Form1.Timestamp.ActualHeight - 3))
        Next i



        'write out the "TickHeight" in microseconds
        SetBrushes(Brushes.Black, Brushes.Black, 1)
        ' j is still 0 at this point, because it is only assigned later inside the grid loop, so
        ' the per-division text sits at x 10, y 0.
        DrawText(AbsoluteTimeString(Globals.SavedVariable.SamplesPerDiv) + "/div", 10, j, FONT_MAX, Brushes.Black, FontWeights.UltraBold)

        ' The labels and ticks built since StartDrawing are committed into the Timestamp canvas at
        ' full opacity.
        FinishDrawing(Form1.Timestamp.Children, 1, Nothing)
        ProfileTick("Tick Ticks")

        ' The optional digital grid adds vertical lines to every in-use wave except bus type 300,
        ' bus type 100 included. The lines sit at the same x positions as the ticks, use the same
        ' skip and exit rules, and are drawn at 0.4 opacity.
        If Globals.SavedVariable.ProFeaturesEnabled And SavedConfig.DigitalGridOn Then


            'draw fine grid of digital wave signals if enabled
            For cc As Integer = 0 To 31

                If (Globals.SavedVariable.WaveInUse(cc) = False) Then Continue For

                BusType = Globals.SavedVariable.BusType(cc)

                If (BusType = 300) Then Continue For

                StartDrawing()


                SetBrushes(Brushes.Gray, Brushes.Gray, 1)
                For ver As Single = 0 To 50

                    LoopIncrementSave = CLng(Math.Abs(Int(ver / 2)))
                    If (ver And 1) Then
                        If bardivwidth * LoopIncrementSave > (Form1.PaintGrid.ActualWidth / 2 - 60) Then Continue For
                        time2str = centerpixel - bardivwidth * LoopIncrementSave
                    Else
                        If (bardivwidth * LoopIncrementSave > ((Form1.PaintGrid.ActualWidth / 2))) Then Exit For
                        time2str = centerpixel + bardivwidth * LoopIncrementSave
                    End If

                    LoopIncrementSave = time2str
                    j = 2

                    DrawLineWave(cc, CInt(LoopIncrementSave), 0, CInt(LoopIncrementSave), CInt(WaveGraphControl(cc).ActualHeight))

                Next ver

                FinishDrawingWaveLeave(cc, 0.4, Nothing)


            Next cc 'wave

        End If
        ProfileTick("Tick DGrid")

        ' The readout brushes are rebuilt from the saved colours on every call and frozen after
        ' assignment. XtoOValue and FreqX use the shared black brush.
        Form1.XValue.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.XCursorColor))
        Form1.XValue.Foreground.Freeze()
        Form1.TValue.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.TriggerColor))
        Form1.TValue.Foreground.Freeze()
        Form1.OValue.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.OCursorColor))
        Form1.OValue.Foreground.Freeze()
        Form1.XtoOValue.Foreground = Brushes.Black
        Form1.FreqX.Foreground = Brushes.Black
        Form1.CWidth.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.WidthColor))
        Form1.CWidth.Foreground.Freeze()
        Form1.CPeriod.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.PeriodColor))
        Form1.CPeriod.Foreground.Freeze()
        Form1.CFreq.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.PeriodColor))
        Form1.CFreq.Foreground.Freeze()
        Form1.DutyCycle.Foreground = New SolidColorBrush(Utils.MediaColorFromDrawingColor(SavedConfig.PeriodColor))
        Form1.DutyCycle.Foreground.Freeze()

        ' These three readouts show the absolute times of the two X cursors and of the trigger
        ' sample.
        Form1.XValue.Content = "X1 = " + TimeString_Renamed(Globals.SavedVariable.TXCursor)
        Form1.OValue.Content = "X2 = " + TimeString_Renamed(Globals.SavedVariable.TOCursor)
        Form1.TValue.Content = "T = " + TimeString_Renamed(Globals.SavedVariable.TTrigger)

        'current trigger location

        TPM0 = TimeValue_Renamed(Globals.SavedVariable.TOCursor)
        'below in nano seconds
        Form1.XtoOValue.Content = "dX = " + AbsoluteTimeString((Globals.SavedVariable.TOCursor - Globals.SavedVariable.TXCursor))
        ' dX is the sample difference X2 minus X1, so it is negative when X2 is left of X1. 1/dX
        ' passes that same difference to AbsoluteFrequencyString.
        Form1.FreqX.Content = "1/dX = " + AbsoluteFrequencyString((Globals.SavedVariable.TOCursor - Globals.SavedVariable.TXCursor))

        Dim y1v, y2v As Single
        ' y1v always reads channel 1's scale and y2v always reads channel 2's. The Y1 and Y2
        ' labels below follow TY1Channel and TY2Channel instead.
        y1v = AnalogChannelValueSingle((Globals.SavedVariable.TY1Cursor), 1)
        y2v = AnalogChannelValueSingle((Globals.SavedVariable.TY2Cursor), 2)

        Form1.Y1.Content = "Y1 = " + AnalogChannelValue((Globals.SavedVariable.TY1Cursor), Globals.SavedVariable.TY1Channel)
        Form1.Y2.Content = "Y2 = " + AnalogChannelValue((Globals.SavedVariable.TY2Cursor), Globals.SavedVariable.TY2Channel)
        ' dY is y2v minus y1v, shown to two decimals. For example, 1.2 and 3.45 give "dY = 2.25",
        ' and channel 1's unit text is appended only when both channels use the same units.
        If (Globals.SavedVariable.CH1Units = Globals.SavedVariable.CH2Units) Then
            Form1.dY.Content = "dY = " + Format(Val((y2v - y1v)), "0.00") + Globals.SavedVariable.CH1Units
        Else
            Form1.dY.Content = "dY = " + Format(Val((y2v - y1v)), "0.00")
        End If

        ProfileTick("Tick Meas")

    End Sub

    Public Sub DrawTickMarkTriangles()

    End Sub

    ''' <summary>
    ''' Opens a fresh DrawingVisual and context in the shared Instadv and Instadc fields; callers
    ''' then draw on it and call FinishDrawingInstaMeasureWave. The invisible segment from (0,0) to
    ''' (0,10) puts the origin inside the drawing's bounds, which a DrawingImage uses as its extent,
    ''' so later shapes keep their offset from the top-left corner.
    ''' </summary>
    Public Sub StartDrawingInstaMeasureWave(wave As Integer)

        Instadv = New DrawingVisual
        Instadc = Instadv.RenderOpen

        SetBrushes(Brushes.Transparent, Brushes.Transparent, WAVE_DRAW_WIDTH)

        DrawInstaMeasureLineWave(wave, 0, 0, 0, 10)

    End Sub

    ''' <summary>
    ''' Requires a preceding Start, since Instadc is set to Nothing here and closing it again would
    ''' fail. The context must be closed before Instadv.Drawing is read, so that the drawn content
    ''' is committed. The image is not hit-test visible, so mouse input reaches the control beneath.
    ''' Globalimg keeps only the newest image, replacing any earlier reference.
    ''' </summary>
    Public Sub FinishDrawingInstaMeasureWave(wave As Integer, opacity As Double, effect As Effect)

        'Note - we are closing this to the Instadv.  But we also have Instadc covering the same area
        Instadc.Close()


        Dim tempDrawingImage As DrawingImage
        tempDrawingImage = New DrawingImage(Instadv.Drawing)

        tempDrawingImage.Freeze()

        Dim iv As Image
        iv = New Image()
        iv.Opacity = opacity
        iv.SnapsToDevicePixels = True
        iv.ClipToBounds = False
        iv.Effect = effect
        iv.Source = tempDrawingImage

        tempDrawingImage = Nothing
        Instadc = Nothing
        Instadv = Nothing

        iv.IsHitTestVisible = False
        WaveGraphControl(wave).Children.Add(iv)
        Globalimg = iv
        iv = Nothing
    End Sub

    ''' <summary>
    ''' Removes only the image recorded by the most recent Finish call, and only from the given
    ''' wave's control. Images added by earlier Finish calls stay in place.
    ''' </summary>
    Public Sub ClearInstaMeasureWave(wave As Integer)

        WaveGraphControl(wave).Children.Remove(Globalimg)

    End Sub

End Module
