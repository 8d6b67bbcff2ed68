' Draws a random-width square wave for one wave slot and places it in that slot's container on the
' main form's grid, and turns a horizontal scale knob setting into time per division, samples per
' division and samples per pixel before recentering the view. DrawWaveDigital reads the slot's
' size and signal color from shared SavedVariable state and builds a frozen image that replaces
' everything in the slot's container. SetHorizontalScale writes KnobValue2, TimePerDiv,
' SamplesPerDiv and TScale into that shared state before calling CenterScreenAroundSample, so the
' recentering sees the new scale. Option Strict Off lets Double results be narrowed implicitly
' into Integer and Long.
Option Strict Off
Option Explicit On

Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows


Partial Module Draw

    'Constant that controls how much margin there is on the upper and lower sides of the inside labels.

    'Constant that controls how much margin there is on the upper and lower sides of the signal wave.

    Sub DrawWaveDigital(ByVal Wave As Integer)
        ' The context draws into the visual, but visual.Drawing only holds the content after
        ' dc.Close runs, so the image must be built after the loop.
        Dim visual As New DrawingVisual()
        Dim dc As DrawingContext = visual.RenderOpen()

        'Not elegant but a fast way to speed up without changig the code fundamentals
        Dim Horizontal_Margin As Double = WaveGraphControl(Wave).ActualHeight * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE
        ' The high level sits at Horizontal_Margin and the low level at LowLevelY. For
        ' example, a height of 100 gives a high line at 25 and a low line at 75.
        Dim LowLevelY As Double = WaveGraphControl(Wave).ActualHeight - Horizontal_Margin

        ' s is the pen's current point and e is the end of each flat stretch; the trace starts at
        ' the high level at x = 0.
        Dim s, e As System.Windows.Point
        s = New System.Windows.Point
        e = New System.Windows.Point

        s.X = 0
        s.Y = Horizontal_Margin

        Dim PointColor As System.Windows.Media.Color
        PointColor = New System.Windows.Media.Color
        ' A black signal color is drawn as white; any other System.Drawing color is converted to
        ' its WPF equivalent.
        If SavedVariable.SigColor(SavedVariable.WaveSignals(Wave)) = System.Drawing.Color.Black Then
            PointColor = Colors.White
        Else
            PointColor = MediaColorFromDrawingColor(SavedVariable.SigColor(SavedVariable.WaveSignals(Wave)))
        End If
        Dim p As New System.Windows.Media.Pen(New SolidColorBrush(PointColor), WAVE_DRAW_WIDTH)
        ' Freezing makes the pen read-only, so WPF can render it without tracking changes.
        p.Freeze()


        ' The upper bound uses Width, not ActualWidth, and is read once when the loop starts. Each
        ' pass draws a flat line from s to e, flips to the other level and draws the vertical edge
        ' at the same x. On the first pass iX is 0, so the flat line has zero length and the trace
        ' drops straight to the low level.
        For iX As Double = 0 To WaveGraphControl(Wave).Width

            'Seguito da punto alto
            e.X = iX
            e.Y = s.Y
            dc.DrawLine(p, s, e)
            ' Flipping on e.Y makes the levels alternate high, low, high on each pass.
            If e.Y = Horizontal_Margin Then
                s.Y = LowLevelY
            Else
                s.Y = Horizontal_Margin
            End If
            s.X = iX
            dc.DrawLine(p, e, s)
            ' Changing the loop variable adds to the loop's own step of 1, so if Random(20)
            ' returns 5 the next edge is at 6 pixels past this one.
            iX += Random(20)

        Next
        dc.Close()

        ' The drawing is wrapped as an ImageSource and frozen so the Image control can use it
        ' without it changing.
        Dim bmp As New DrawingImage(visual.Drawing)
        bmp.Freeze()

        ' The top margin equals the high level's y and the bottom margin equals the low level's y,
        ' measured from the container's height.
        Dim img As New System.Windows.Controls.Image With {
            .Name = "chisq",
            .Source = bmp,
            .Margin = New Thickness(0, Horizontal_Margin, 0, LowLevelY),
            .HorizontalAlignment = System.Windows.HorizontalAlignment.Left,
            .VerticalAlignment = System.Windows.VerticalAlignment.Center
        }
        bmp = Nothing
        dc = Nothing
        visual = Nothing
        ' Clearing first means the slot only ever holds the newest image. The container is removed
        ' from PaintGrid and added again because WPF throws if an element already in a Children
        ' collection is added a second time; re-adding also puts it last, so it draws above
        ' siblings with equal ZIndex.
        WaveGraphControl(Wave).Children.Clear()
        Globals.Form1.PaintGrid.Children.Remove(WaveGraphControl(Wave))


        WaveGraphControl(Wave).Children.Add(img)
        Globals.Form1.PaintGrid.Children.Add(WaveGraphControl(Wave))
        ' This sets the ZIndex of PaintGrid itself within its own parent, not of the wave
        ' container.
        Globals.Form1.PaintGrid.SetValue(System.Windows.Controls.Panel.ZIndexProperty, 0)

    End Sub

    Sub DrawMeasurements()


    End Sub

    ''' <summary>
    ''' Setting is an index from -35 to 49; larger settings give shorter times per division.
    ''' </summary>
    Public Sub SetHorizontalScale(ByRef Setting As Short)
        Dim RightSide As Long
        Dim SamplingRatio As Double
        Dim HDivCount As Integer

        ' The setting is stored before the range check, so an out-of-range value still ends up in
        ' KnobValue2 even though nothing else changes.
        SavedVariable.KnobValue2 = Setting          'store the horzontal time/div scale
        HDivCount = Globals.Form1.PaintGrid.ActualWidth / 100

        If (Setting < -35) Or (Setting > 49) Then
            Exit Sub
        End If

        ' Each setting maps to one time per division, with 49 giving 10 ns. From setting 1 the
        ' steps go 1, 0.8, 0.5, 0.4, 0.3, 0.2 and then repeat one decade smaller. Only one line
        ' matches for each setting in range.
        If SavedVariable.KnobValue2 = -35 Then SavedVariable.TimePerDiv = 1.728E+06
        If SavedVariable.KnobValue2 = -34 Then SavedVariable.TimePerDiv = 8.64E+05
        If SavedVariable.KnobValue2 = -33 Then SavedVariable.TimePerDiv = 6.912E+05
        If SavedVariable.KnobValue2 = -32 Then SavedVariable.TimePerDiv = 4.32E+05
        If SavedVariable.KnobValue2 = -31 Then SavedVariable.TimePerDiv = 3.456E+05
        If SavedVariable.KnobValue2 = -30 Then SavedVariable.TimePerDiv = 2.592E+05
        If SavedVariable.KnobValue2 = -29 Then SavedVariable.TimePerDiv = 1.728E+05
        If SavedVariable.KnobValue2 = -28 Then SavedVariable.TimePerDiv = 86400
        If SavedVariable.KnobValue2 = -27 Then SavedVariable.TimePerDiv = 43200
        If SavedVariable.KnobValue2 = -26 Then SavedVariable.TimePerDiv = 21600
        If SavedVariable.KnobValue2 = -25 Then SavedVariable.TimePerDiv = 18000
        If SavedVariable.KnobValue2 = -24 Then SavedVariable.TimePerDiv = 14400
        If SavedVariable.KnobValue2 = -23 Then SavedVariable.TimePerDiv = 10800
        If SavedVariable.KnobValue2 = -22 Then SavedVariable.TimePerDiv = 7200
        If SavedVariable.KnobValue2 = -21 Then SavedVariable.TimePerDiv = 3600
        If SavedVariable.KnobValue2 = -20 Then SavedVariable.TimePerDiv = 3000
        If SavedVariable.KnobValue2 = -19 Then SavedVariable.TimePerDiv = 2400
        If SavedVariable.KnobValue2 = -18 Then SavedVariable.TimePerDiv = 1800
        If SavedVariable.KnobValue2 = -17 Then SavedVariable.TimePerDiv = 1200
        If SavedVariable.KnobValue2 = -16 Then SavedVariable.TimePerDiv = 600
        If SavedVariable.KnobValue2 = -15 Then SavedVariable.TimePerDiv = 480
        If SavedVariable.KnobValue2 = -14 Then SavedVariable.TimePerDiv = 300
        If SavedVariable.KnobValue2 = -13 Then SavedVariable.TimePerDiv = 240
        If SavedVariable.KnobValue2 = -12 Then SavedVariable.TimePerDiv = 180
        If SavedVariable.KnobValue2 = -11 Then SavedVariable.TimePerDiv = 120
        If SavedVariable.KnobValue2 = -10 Then SavedVariable.TimePerDiv = 60
        If SavedVariable.KnobValue2 = -9 Then SavedVariable.TimePerDiv = 50
        If SavedVariable.KnobValue2 = -8 Then SavedVariable.TimePerDiv = 40
        If SavedVariable.KnobValue2 = -7 Then SavedVariable.TimePerDiv = 30
        If SavedVariable.KnobValue2 = -6 Then SavedVariable.TimePerDiv = 20
        If SavedVariable.KnobValue2 = -5 Then SavedVariable.TimePerDiv = 10
        If SavedVariable.KnobValue2 = -4 Then SavedVariable.TimePerDiv = 8
        If SavedVariable.KnobValue2 = -3 Then SavedVariable.TimePerDiv = 5
        If SavedVariable.KnobValue2 = -2 Then SavedVariable.TimePerDiv = 4
        If SavedVariable.KnobValue2 = -1 Then SavedVariable.TimePerDiv = 3
        If SavedVariable.KnobValue2 = 0 Then SavedVariable.TimePerDiv = 2
        If SavedVariable.KnobValue2 = 1 Then SavedVariable.TimePerDiv = 1
        If SavedVariable.KnobValue2 = 2 Then SavedVariable.TimePerDiv = 0.8
        If SavedVariable.KnobValue2 = 3 Then SavedVariable.TimePerDiv = 0.5
        If SavedVariable.KnobValue2 = 4 Then SavedVariable.TimePerDiv = 0.4
        If SavedVariable.KnobValue2 = 5 Then SavedVariable.TimePerDiv = 0.3
        If SavedVariable.KnobValue2 = 6 Then SavedVariable.TimePerDiv = 0.2
        If SavedVariable.KnobValue2 = 7 Then SavedVariable.TimePerDiv = 0.1
        If SavedVariable.KnobValue2 = 8 Then SavedVariable.TimePerDiv = 0.08
        If SavedVariable.KnobValue2 = 9 Then SavedVariable.TimePerDiv = 0.05
        If SavedVariable.KnobValue2 = 10 Then SavedVariable.TimePerDiv = 0.04
        If SavedVariable.KnobValue2 = 11 Then SavedVariable.TimePerDiv = 0.03
        If SavedVariable.KnobValue2 = 12 Then SavedVariable.TimePerDiv = 0.02
        If SavedVariable.KnobValue2 = 13 Then SavedVariable.TimePerDiv = 0.01
        If SavedVariable.KnobValue2 = 14 Then SavedVariable.TimePerDiv = 0.008
        If SavedVariable.KnobValue2 = 15 Then SavedVariable.TimePerDiv = 0.005
        If SavedVariable.KnobValue2 = 16 Then SavedVariable.TimePerDiv = 0.004
        If SavedVariable.KnobValue2 = 17 Then SavedVariable.TimePerDiv = 0.003
        If SavedVariable.KnobValue2 = 18 Then SavedVariable.TimePerDiv = 0.002
        If SavedVariable.KnobValue2 = 19 Then SavedVariable.TimePerDiv = 0.001
        If SavedVariable.KnobValue2 = 20 Then SavedVariable.TimePerDiv = 0.0008
        If SavedVariable.KnobValue2 = 21 Then SavedVariable.TimePerDiv = 0.0005
        If SavedVariable.KnobValue2 = 22 Then SavedVariable.TimePerDiv = 0.0004
        If SavedVariable.KnobValue2 = 23 Then SavedVariable.TimePerDiv = 0.0003
        If SavedVariable.KnobValue2 = 24 Then SavedVariable.TimePerDiv = 0.0002
        If SavedVariable.KnobValue2 = 25 Then SavedVariable.TimePerDiv = 0.0001
        If SavedVariable.KnobValue2 = 26 Then SavedVariable.TimePerDiv = 0.00008
        If SavedVariable.KnobValue2 = 27 Then SavedVariable.TimePerDiv = 0.00005
        If SavedVariable.KnobValue2 = 28 Then SavedVariable.TimePerDiv = 0.00004
        If SavedVariable.KnobValue2 = 29 Then SavedVariable.TimePerDiv = 0.00003
        If SavedVariable.KnobValue2 = 30 Then SavedVariable.TimePerDiv = 0.00002
        If SavedVariable.KnobValue2 = 31 Then SavedVariable.TimePerDiv = 0.00001
        If SavedVariable.KnobValue2 = 32 Then SavedVariable.TimePerDiv = 0.000008
        If SavedVariable.KnobValue2 = 33 Then SavedVariable.TimePerDiv = 0.000005
        If SavedVariable.KnobValue2 = 34 Then SavedVariable.TimePerDiv = 0.000004
        If SavedVariable.KnobValue2 = 35 Then SavedVariable.TimePerDiv = 0.000003
        If SavedVariable.KnobValue2 = 36 Then SavedVariable.TimePerDiv = 0.000002
        If SavedVariable.KnobValue2 = 37 Then SavedVariable.TimePerDiv = 0.000001
        If SavedVariable.KnobValue2 = 38 Then SavedVariable.TimePerDiv = 0.0000008
        If SavedVariable.KnobValue2 = 39 Then SavedVariable.TimePerDiv = 0.0000005
        If SavedVariable.KnobValue2 = 40 Then SavedVariable.TimePerDiv = 0.0000004
        If SavedVariable.KnobValue2 = 41 Then SavedVariable.TimePerDiv = 0.0000003
        If SavedVariable.KnobValue2 = 42 Then SavedVariable.TimePerDiv = 0.0000002
        If SavedVariable.KnobValue2 = 43 Then SavedVariable.TimePerDiv = 0.0000001
        If SavedVariable.KnobValue2 = 44 Then SavedVariable.TimePerDiv = 0.00000008
        If SavedVariable.KnobValue2 = 45 Then SavedVariable.TimePerDiv = 0.00000005
        If SavedVariable.KnobValue2 = 46 Then SavedVariable.TimePerDiv = 0.00000004
        If SavedVariable.KnobValue2 = 47 Then SavedVariable.TimePerDiv = 0.00000003
        If SavedVariable.KnobValue2 = 48 Then SavedVariable.TimePerDiv = 0.00000002
        If SavedVariable.KnobValue2 = 49 Then SavedVariable.TimePerDiv = 0.00000001   '10ns

        ' The zoom knob is moved to match the stored setting, which keeps it in step when the
        ' scale is changed in code.
        Globals.Form1.Knob_Zoom1.SetSector(SavedVariable.KnobValue2)

        ' One division is taken as 100 pixels wide, matching the grid width divided by 100 above.
        Dim PixelsPerDiv As Double = 100
        SamplingRatio = GetSampleRate(SavedVariable.Rate_Renamed)
        ' SamplesPerDiv is sample rate times time per division, and TScale is samples per pixel.
        ' For example, setting 7 gives 0.1 per division; if GetSampleRate returned 1000, that
        ' makes 100 samples per division and a TScale of 1.
        SavedVariable.SamplesPerDiv = SamplingRatio * SavedVariable.TimePerDiv
        SavedVariable.TScale = SavedVariable.SamplesPerDiv / PixelsPerDiv
        ' This is the sample under the horizontal middle of PaintGrid: with TStartingSample 500, a
        ' width of 800 and a TScale of 1 it is 500 + 400 = 900. The Double result is rounded into
        ' a Long before being passed on. ActualWidth is 0 before layout, which would make it just
        ' TStartingSample.
        RightSide = SavedVariable.TStartingSample + Globals.Form1.PaintGrid.ActualWidth / 2 * SavedVariable.TScale
        CenterScreenAroundSample(RightSide)
    End Sub

End Module
