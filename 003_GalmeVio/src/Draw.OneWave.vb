' Renders captured digital signals and decoded bus traffic into per-wave WPF panels. DrawWavesNew
' resamples the capture for the visible window, builds a vector set for each of the 16 digital
' channels, and then draws the chosen raw signals of every plain bus wave. DrawOneWave redraws a
' single wave's panel, picking I2C, async, SPI or SDIO handling from BusType. The decoders'
' drawing runs between StartDrawingWave and FinishDrawingWaveLeave. DrawTwoElementLines lays
' decoded elements from two decode lists onto two stacked lines, and uses DrawElement for boxes
' and DrawElementLine for elements too narrow to hold one.
Imports System.Runtime.InteropServices
Imports System.Windows.Markup
Imports System.Windows.Xps.Serialization
Imports System.Windows.Xps
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports System.Windows.Forms

Partial Module Draw
    '-------------------------------------------------------------------------------
    'DRAW SIGNALS AND WAVES FOR ZOOMED OUT SCAN VIEW
    '-------------------------------------------------------------------------------
    Public Sub DrawWavesNew()
        ' Redraws every wave in use from the shared sample buffers, for the whole zoomed-out view
        ' rather than for one panel.
        Dim i, j As Integer

        ' Any draw request made before the controls are initialized is ignored, because PaintGrid
        ' and the wave panels are read below.
        If ControlsInitialized = False Then
            Exit Sub
        End If

        ' Forces a collection first, so brushes and shapes dropped by the previous draw are
        ' reclaimed before a new set is made.
        GC.Collect()

        'if center sample is outside the range, then reset it to the end of the range
        Dim CenterPixel As Integer = CInt(Form1.PaintGrid.ActualWidth / 2)
        ' The sample under the middle pixel is StartingSample + (width/2) * TScale; for example a
        ' width of 800, a start of 1000 and a scale of 2.5 give 1000 + 400 * 2.5 = 2000.
        Dim CenterSample As Integer = CInt(SavedVariable.TStartingSample + CenterPixel * SavedVariable.TScale)
        SavedVariable.TCenterSample = CenterSample
        ' A centre before the first sample is pulled back to sample 0; one at or past
        ' NumberOfSamples is moved to the end of the capture.
        If (CenterSample < 0) Then
            CenterScreenAroundSample(0)
        End If
        If (CenterSample >= SavedVariable.NumberOfSamples) Then
            CenterScreenAroundSample(SavedVariable.NumberOfSamples)
        End If

        Dim maxx As Integer
        ' One screen pixel is one output column, so the panel width sets how many columns the
        ' scaler produces.
        Dim MaxNumberOfPixels As Integer = CInt(Form1.PaintGrid.ActualWidth())

        'scope multiply by 1024 because we want to move through a huge sample buffer
        If (SavedVariable.TScale > 1000) Then
            ' Resamples BigBuffer from TStartingSample at TScale samples per pixel into the
            ' sixteen digital arrays and the four analog low/high arrays, one entry per pixel; the
            ' first element of each array is what gets passed.
            ReturnVal = ScaleDataToScreenRX(
                 BigBuffer,
                 D0(0), D1(0), D2(0), D3(0), D4(0), D5(0), D6(0), D7(0), D8(0), D9(0), D10(0), D11(0), D12(0), D13(0), D14(0), D15(0), A1L(0), A1H(0), A2L(0), A2H(0),
                 SavedVariable.TStartingSample,
                 MaxNumberOfPixels,
                 SavedVariable.TScale,
                 ClearNext)
        Else
            maxx = CInt(SavedVariable.TScale * 1024)
            ReturnVal = ScaleDataToScreenRX(
                 BigBuffer,
                 D0(0), D1(0), D2(0), D3(0), D4(0), D5(0), D6(0), D7(0), D8(0), D9(0), D10(0), D11(0), D12(0), D13(0), D14(0), D15(0), A1L(0), A1H(0), A2L(0), A2H(0),
                 SavedVariable.TStartingSample,
                 MaxNumberOfPixels,
                 SavedVariable.TScale,
                 ClearNext)
        End If

        ' Turns each channel's per-pixel array into row n of vd, with channel number n matching
        ' the Dn array; this has to follow the scaling above, which fills those arrays.
        ReturnVal = CreateVectors(D0(0), vd(0, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D1(0), vd(1, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D2(0), vd(2, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D3(0), vd(3, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D4(0), vd(4, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D5(0), vd(5, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D6(0), vd(6, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D7(0), vd(7, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D8(0), vd(8, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D9(0), vd(9, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D10(0), vd(10, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D11(0), vd(11, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D12(0), vd(12, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D13(0), vd(13, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D14(0), vd(14, 0), MaxNumberOfPixels)
        ReturnVal = CreateVectors(D15(0), vd(15, 0), MaxNumberOfPixels)

        'draw each Wave
        For i = 0 To (MaxWaves - 1)
            ' Wave slots that are not in use are skipped; the remaining slots run through MaxWaves
            ' - 1.
            If (SavedVariable.WaveInUse(i) = False) Then
                Continue For
            Else
                Dim WaveIndex As Integer = i
                Dim LeadGap As Single = 1

                '---------------------------------------------------------------------------
                'deal with regular bus display
                If (SavedVariable.BusType(WaveIndex) = 0) Then
                    'only show the associated digital signals
                    For j = 0 To 17
                        ' The loop runs j up to 17, but the j < 16 test means only channels 0 to
                        ' 15 are drawn, matching the sixteen vector rows built above.
                        If (SavedVariable.SignalsInWave(WaveIndex, j) = True And j < 16) Then
                            DrawWavesSingle(WaveIndex, j, 1)
                            ' Pumps the message queue after each signal so the window stays
                            ' responsive during a long redraw; input handlers may run before the
                            ' loop ends.
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Next j
                End If

            End If
        Next i
    End Sub
    ''' <summary>
    ''' Clears and redraws one wave's panel: first the cursors, then the raw signals, then the
    ''' decoded bus elements for I2C (3), async (4), SPI (6) or SDIO (12); any other BusType besides
    ''' 0 gets only its cursors. Guard flags can suppress the call, and DontDrawOnce swallows
    ''' exactly one request.
    ''' </summary>
    Public Sub DrawOneWave(ByVal Wave As Integer)
        Dim i As Integer
        Dim PossibleSpaceInPixels As Integer
        Dim dds1, dds2 As Windows.Media.Effects.DropShadowEffect

        If ControlsInitialized = False Then
            Exit Sub
        End If
        ' Nothing is drawn while the window is minimized, because panel sizes are not meaningful
        ' then.
        If (Form1.WindowState = System.Windows.WindowState.Minimized) Then Exit Sub
        If DontDraw = True Then Exit Sub
        ' This one-shot flag is cleared as it is consumed, so only the next call is skipped and
        ' the one after that draws normally.
        If (DontDrawOnce = True) Then
            DontDrawOnce = False
            Exit Sub
        End If

        'we are causing a Draw, so we should get rid of many objects that we have let dangle
        GC.Collect()

        'if center sample is outside the range, then reset it to the end of the range
        Dim CenterPixel As Long = CLng(Form1.PaintGrid.ActualWidth() / 2)
        ' This uses the same centre formula as DrawWavesNew but in Long, so a large start sample
        ' or scale cannot overflow Integer; the clamp here is against ActualNumberOfSamples.
        Dim CenterSample As Long = CLng(SavedVariable.TStartingSample + CenterPixel * SavedVariable.TScale)
        SavedVariable.TCenterSample = CenterSample
        If (CenterSample < 0) Then
            CenterScreenAroundSample(0)
        End If
        If (CenterSample >= SavedVariable.ActualNumberOfSamples) Then
            CenterScreenAroundSample(SavedVariable.ActualNumberOfSamples)
        End If

        'clear screen
        PossibleSpaceInPixels = CInt(Form1.PaintGrid.ActualWidth())
        'clear only this wave, leave others
        WaveGraphControl(Wave).Children.Clear()
        ' Only this wave's children are removed, and the cursors are added first; shapes added
        ' later paint over them unless a ZIndex says otherwise.
        DrawCursorsWave(Wave) 'redraw cursors

        '---------------------------------------------------------------------------
        'call this subroutine which will go draw the slected signals
        i = Wave
        Dim WaveIndex As Integer = i
        Dim LeadGap As Single = 1

        '---------------------------------------------------------------------------
        'deal with regular bus display
        If (SavedVariable.BusType(WaveIndex) = 0) Then
            'only show the associated digital signals
            For j = 0 To 17
                ' Only channels 0 to 15 marked in SignalsInWave are drawn for a plain bus; indices
                ' 16 and 17 fail the j < 16 test.
                If (SavedVariable.SignalsInWave(WaveIndex, j) = True And j < 16) Then
                    DrawWavesSingle(WaveIndex, j, 1)
                End If
            Next j
        ElseIf (SavedVariable.BusType(WaveIndex) = 3) Then '-----------I2C assumed
            ' I2C shows only the SDA line as a raw trace before the decoded elements are laid over
            ' the panel.
            DrawWavesSingle(WaveIndex, SavedVariable.SDASignal(WaveIndex), 1)
            StartDrawingWave(i)
            DrawI2C(WaveIndex)
            FinishDrawingWaveLeave(i, LeadGap, Nothing)
        ElseIf (SavedVariable.BusType(WaveIndex) = 4) Then '-----------ASYNC
            ' For async the Tx signal is drawn with 1 and the Rx signal with 2 as the third
            ' argument, and then the decoded traffic follows.
            DrawWavesSingle(WaveIndex, SavedVariable.TxAsyncSignal(WaveIndex), 1)
            DrawWavesSingle(WaveIndex, SavedVariable.RxAsyncSignal(WaveIndex), 2)
            StartDrawingWave(i)
            DrawASYNC(WaveIndex)
            FinishDrawingWaveLeave(i, LeadGap, Nothing)
        ElseIf (SavedVariable.BusType(WaveIndex) = 6) Then '-----------SPI
            ' SPI shows MOSI with 1 and MISO with 2, then builds a drop shadow for the decoded
            ' elements to suit the background colour.
            DrawWavesSingle(WaveIndex, SavedVariable.MOSISignal(WaveIndex), 1)
            DrawWavesSingle(WaveIndex, SavedVariable.MISOSignal(WaveIndex), 2)
            ' On a black background the white glow is set up and frozen, but dds1 is then set to
            ' Nothing, so FinishDrawingWaveLeave gets no effect; on a light background it gets a
            ' frozen shadow offset 3 pixels to the lower right at 0.7 opacity.
            dds1 = New Windows.Media.Effects.DropShadowEffect()
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                dds1.ShadowDepth = 0
                dds1.BlurRadius = 8
                dds1.Direction = 135
                dds1.Color = Colors.White
                dds1.Opacity = 1
                dds1.Freeze()
                dds1 = Nothing
            Else
                dds1.ShadowDepth = 3
                dds1.BlurRadius = 4
                dds1.Direction = -45
                dds1.Color = Colors.Black
                dds1.Opacity = 0.7
                dds1.Freeze()
            End If
            ' Decoder drawing is bracketed by StartDrawingWave and FinishDrawingWaveLeave, which
            ' receives the wave index, LeadGap (1 here) and the shadow chosen above.
            StartDrawingWave(i)
            DrawSPI(WaveIndex)
            FinishDrawingWaveLeave(i, LeadGap, dds1)
        ElseIf (SavedVariable.BusType(WaveIndex) = 12) Then ' SDIO
            DrawWavesSingle(WaveIndex, SavedVariable.SDIO_CMDsignal(WaveIndex), 1)      'CMD
            DrawWavesSingle(WaveIndex, SavedVariable.SDIO_DAT0signal(WaveIndex), 2)     'DAT0
            ' SDIO always shows CMD and DAT0; DAT1 to DAT3 are added only when SDIO_Mode is 4.
            If (SavedVariable.SDIO_Mode(WaveIndex) = 4) Then           '1-4bit
                DrawWavesSingle(WaveIndex, SavedVariable.SDIO_DAT1signal(WaveIndex), 2) 'DAT1
                DrawWavesSingle(WaveIndex, SavedVariable.SDIO_DAT2signal(WaveIndex), 2) 'DAT2
                DrawWavesSingle(WaveIndex, SavedVariable.SDIO_DAT3signal(WaveIndex), 2) 'DAT3
            End If
            ' This repeats the SPI shadow choice: Nothing on a black background, a frozen dark
            ' shadow on any other.
            dds2 = New Windows.Media.Effects.DropShadowEffect()
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                dds2.ShadowDepth = 0
                dds2.BlurRadius = 8
                dds2.Direction = 135
                dds2.Color = Colors.White
                dds2.Opacity = 1
                dds2.Freeze()
                dds2 = Nothing
            Else
                dds2.ShadowDepth = 3
                dds2.BlurRadius = 4
                dds2.Direction = -45
                dds2.Color = Colors.Black
                dds2.Opacity = 0.7
                dds2.Freeze()
            End If
            StartDrawingWave(i)
            DrawSDIO(WaveIndex)
            FinishDrawingWaveLeave(i, LeadGap, dds2)
        End If

        ' Both cursor flags are cleared after every completed redraw, including the branches that
        ' draw nothing decoded.
        CurrentCursorOn = False
        YCurrentCursorOn = False
    End Sub

    '-------------------------------------------------------------------------------
    'DRAW DIGITAL WAVE ELEMENTS
    '-------------------------------------------------------------------------------
    ''' <summary>
    ''' Draws one decoded element as a rounded box from tStart to tEnd on line tLine, with its label
    ''' centred. Each call rebuilds myElementHorizontalGradient from tColor and tOpac, replacing
    ''' whatever the caller stored there, even when tHeight is 0.
    ''' </summary>
    Public Sub DrawElement(ByVal tStart As Integer, ByVal tEnd As Integer, ByVal tLine As Integer, ByVal tColor As System.Drawing.Color, ByVal tOpac As Single, ByVal tLabel As String, ByVal tHeight As Integer)
        Dim TextSize As Double
        Dim waveHorizontalGradientB As LinearGradientBrush
        Dim foregroundBrush As Brush

        ' The gradient runs left to right: tColor at both edges and the background colour (black
        ' or white) at the middle, so a box fades toward its centre where the label sits.
        myElementHorizontalGradient = New LinearGradientBrush
        With myElementHorizontalGradient
            .StartPoint = New System.Windows.Point(0, 0.5)
            .EndPoint = New System.Windows.Point(1, 0.5)
        End With
        myElementHorizontalGradient.GradientStops.Clear()

        myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(tColor), 0))
        If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.5))
        Else
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.5))
        End If
        myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(tColor), 1))

        myElementHorizontalGradient.Opacity = tOpac
        ' Frozen brushes cannot be changed afterwards, so every call builds a fresh one instead of
        ' editing the shared field.
        myElementHorizontalGradient.Freeze()

        'for the opaque extreme transparent text box
        foregroundBrush = New SolidColorBrush(MediaColorFromDrawingColor(tColor))
        foregroundBrush.Freeze()

        ' With a height of 0 the call stops here, after the shared gradient has already been
        ' replaced but before anything is drawn.
        If (tHeight = 0) Then Exit Sub

        'do the wave elements
        Dim smallGap = tHeight * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE / 2
        Dim smallGapTop = smallGap
        ' The label is half the line height, held at FONT_MAX, so tall lines do not get oversized
        ' text.
        TextSize = tHeight / 2
        If (TextSize > FONT_MAX) Then TextSize = FONT_MAX
        ' AUTO_SIZE is a marker for tEnd: the width then comes from the label rather than from
        ' sample positions.
        If (tEnd = AUTO_SIZE) Then
            'special aotomatic size, so use the clear text box for that
            waveHorizontalGradientB = New LinearGradientBrush
            With waveHorizontalGradientB
                .StartPoint = New System.Windows.Point(0, 0.5)
                .EndPoint = New System.Windows.Point(1, 0.5)
            End With
            waveHorizontalGradientB.GradientStops.Clear()
            waveHorizontalGradientB.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(tColor), 0))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                waveHorizontalGradientB.GradientStops.Add(New GradientStop(Colors.Black, 1))
            Else
                waveHorizontalGradientB.GradientStops.Add(New GradientStop(Colors.White, 1))
            End If
            waveHorizontalGradientB.Freeze()

            'setup the brushes for this hatch
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                SetBrushes(Brushes.White, waveHorizontalGradientB, 1)
            Else
                SetBrushes(Brushes.Black, waveHorizontalGradientB, 1)
            End If

            ' The box ends 8 pixels past the label's measured width; for example a start of 0 and
            ' a 50-pixel label give tEnd = 58.
            tEnd = tStart + GetTextWidth(tLabel, TextSize, waveHorizontalGradientB) + 8
            DrawRoundedRectangle(tStart, tLine * tHeight + smallGapTop, tEnd, tLine * tHeight + tHeight - (2 * smallGap) + smallGapTop)
        Else
            'setup the brushes for this hatch
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                ' The outline is white on a black background and black otherwise, with the shared
                ' gradient as the fill for regular elements.
                SetBrushes(Brushes.White, myElementHorizontalGradient, 1)
            Else
                SetBrushes(Brushes.Black, myElementHorizontalGradient, 1)
            End If

            DrawRoundedRectangle(tStart, tLine * tHeight + smallGapTop, tEnd, tLine * tHeight + tHeight - (2 * smallGap) + smallGapTop)
        End If

        'For text it doesn't matter whether black character has white background, we writeover that anyway
        If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
            ' The label is centred between tStart and tEnd, using the tEnd computed for AUTO_SIZE,
            ' and its colour is chosen to contrast with the background.
            DrawTextCentered(tLabel, tStart, tEnd, tLine * tHeight + smallGapTop, CInt(TextSize), Brushes.White, 999)
        Else
            DrawTextCentered(tLabel, tStart, tEnd, tLine * tHeight + smallGapTop, CInt(TextSize), Brushes.Black, 999)
        End If
    End Sub

    ''' <summary>
    ''' Marks an element too narrow for a box with one vertical line covering the same height as a
    ''' box on that line, drawn in the supplied colour.
    ''' </summary>
    Public Sub DrawElementLine(ByVal tStart As Integer, ByVal tLine As Integer, ByVal tColor As System.Drawing.Color, ByVal tHeight As Integer)
        ' The same inset as DrawElement is used, so a narrow-element line spans exactly the height
        ' of a box on that line.
        Dim smallGap = tHeight * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE / 2
        Dim smallGapTop = smallGap

        Dim lineBrush As New SolidColorBrush(MediaColorFromDrawingColor(tColor))
        lineBrush.Freeze()
        ' One frozen solid brush serves for both stroke and fill, because a line has no inside.
        SetBrushes(lineBrush, lineBrush, 1)
        DrawLine(tStart, tLine * tHeight + smallGapTop, tStart, tLine * tHeight + tHeight - (2 * smallGap) + smallGapTop)
    End Sub

    Public Sub DrawTwoElementLines(ByVal Wave As Integer, ByVal Color1 As System.Drawing.Color, ByVal Name1 As String, ByVal Color2 As System.Drawing.Color, ByVal Name2 As String)
        Dim Element As Element
        Dim ElementEndPixel As Double
        Dim ElementStartPixel As Double
        Dim ElementWidth As Double
        Dim ElementOpacity As Single
        ' The panel height is split into WavelineHeight equal lines; this value is passed as the
        ' Integer tHeight, so any fraction is lost in the conversion.
        Dim HeightOfOneLine As Double = (WaveGraphControl(Wave).ActualHeight / WavelineHeight(Wave))
        Dim PreviousElementEndPixel As Double
        Dim RightEdgeOfScreenInPixels As Double = WaveGraphControl(Wave).ActualWidth

        '--------------------------------------
        SavedVariable.BusSignalName(Wave, 0) = Name1
        ' The names are stored before drawing, so they are set even if neither list has a visible
        ' element.
        SavedVariable.BusSignalName(Wave, 1) = Name2

        'do each elements for each line of each wave
        If (TurnDownElements = Wave) Then
            ' In faded mode the glare brush has no stops and the element gradient is a flat Color1
            ' at 0.2 opacity.
            myGlareHorizontalGradient = New LinearGradientBrush
            With myGlareHorizontalGradient
                .StartPoint = New System.Windows.Point(0.5, 0)
                .EndPoint = New System.Windows.Point(0.5, 1)
            End With
            myGlareHorizontalGradient.GradientStops.Clear()

            myGlareHorizontalGradient.Freeze()

            myElementHorizontalGradient = New LinearGradientBrush
            With myElementHorizontalGradient
                .StartPoint = New System.Windows.Point(0, 0.5)
                .EndPoint = New System.Windows.Point(1, 0.5)
            End With
            myElementHorizontalGradient.GradientStops.Clear()
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 0))
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 1))
            myElementHorizontalGradient.Opacity = 0.2
            myElementHorizontalGradient.Freeze()
        Else
            ' In normal mode the glare is vertical, black at the top, with two white bands near
            ' 0.4 and 0.72, fading to black again near 0.95; both background branches add the same
            ' white stops.
            myGlareHorizontalGradient = New LinearGradientBrush
            With myGlareHorizontalGradient
                .StartPoint = New System.Windows.Point(0.5, 0)
                .EndPoint = New System.Windows.Point(0.5, 1)
            End With
            myGlareHorizontalGradient.GradientStops.Clear()
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.05))
            Const LittleGlare As Double = 0.3
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.1))
            Else
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.1))
            End If
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.2))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.4))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.42))
            Else
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.42))
            End If
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.44))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, LittleGlare + 0.65))
            myGlareHorizontalGradient.Freeze()

            myElementHorizontalGradient = New LinearGradientBrush
            With myElementHorizontalGradient
                .StartPoint = New System.Windows.Point(0, 0.5)
                .EndPoint = New System.Windows.Point(1, 0.5)
            End With
            myElementHorizontalGradient.GradientStops.Clear()
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 0))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.5))
            Else
                myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.5))
            End If
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 1))
            myElementHorizontalGradient.Freeze()
        End If

        PreviousElementEndPixel = 0
        ' Each element is mapped from sample to pixel; PreviousElementEndPixel carries the right
        ' edge already used, plus a 3-pixel gap, so crowded elements do not overdraw each other.
        For Each Element In Decode.DecodeList(Wave, 0)
            ' Elements that end before the first visible sample are dropped without any pixel
            ' conversion.
            If (Element.EndSample < SavedVariable.TStartingSample) Then Continue For
            ElementStartPixel = PixelGivenSample(Element.StartSample)
            ElementEndPixel = PixelGivenSample(Element.EndSample)
            ElementWidth = ElementEndPixel - ElementStartPixel

            'if completely behind previous, then skip
            If (ElementEndPixel < PreviousElementEndPixel) Then Continue For

            'if element is past end of screen, then all done 
            If (ElementStartPixel > RightEdgeOfScreenInPixels) Then Exit For

            'if here then only partly in front of previous, therefore draw the part that sticks out
            If (ElementEndPixel - ElementStartPixel <= 3) Then
                ' AliceBlue in an element marks "no own colour", and the line's colour (Color1) is
                ' used in its place.
                If (Element.RGB <> System.Drawing.Color.AliceBlue) Then
                    'relax size of elements
                    DrawElementLine(ElementStartPixel, 0, Element.RGB, HeightOfOneLine)
                Else
                    'relax size of elements
                    DrawElementLine(ElementStartPixel, 0, Color1, HeightOfOneLine)
                End If
                ' A marker line reserves 3 pixels past its end; for example an element at pixels
                ' 100 to 102 is a line, sets the limit to 105, and a following element ending at
                ' 104 is skipped.
                PreviousElementEndPixel = ElementEndPixel + 3
            Else
                'This code will shrink the elements on the wave that has the cursor
                If (TurnDownElements = Wave) Then
                    ' Faded mode dims each element box to 0.2, so the name label drawn afterwards
                    ' stands out.
                    ElementOpacity = 0.2
                Else
                    ElementOpacity = 1
                End If
                If (Element.RGB <> System.Drawing.Color.AliceBlue) Then
                    'relax size of elements
                    DrawElement(ElementStartPixel, ElementEndPixel, 0, Element.RGB, ElementOpacity, Element.Label, HeightOfOneLine)
                Else
                    'relax size of elements
                    DrawElement(ElementStartPixel, ElementEndPixel, 0, Color1, ElementOpacity, Element.Label, HeightOfOneLine)
                End If

                PreviousElementEndPixel = ElementEndPixel + 3
            End If
        Next Element

        'fill rest of first busv1v2Line with nothing but the name of the bus
        If (TurnDownElements = Wave) Then
            ' The name box uses AUTO_SIZE at pixel 0 and full opacity, so it is drawn over the
            ' faded elements at the left edge.
            DrawElement(0, AUTO_SIZE, 0, Color1, 1, Name1, HeightOfOneLine)
        End If

        'draw bottom wave, this time skipping area that was already drawn
        '--------------------------------------
        'do each elements for each line of each wave
        If (TurnDownElements = Wave) Then
            myGlareHorizontalGradient = New LinearGradientBrush
            With myGlareHorizontalGradient
                .StartPoint = New System.Windows.Point(0.5, 0)
                .EndPoint = New System.Windows.Point(0.5, 1)
            End With
            myGlareHorizontalGradient.GradientStops.Clear()
            myGlareHorizontalGradient.Freeze()

            myElementHorizontalGradient = New LinearGradientBrush
            With myElementHorizontalGradient
                .StartPoint = New System.Windows.Point(0, 0.5)
                .EndPoint = New System.Windows.Point(1, 0.5)
            End With
            myElementHorizontalGradient.GradientStops.Clear()
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color2), 0))
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color2), 1))
            myElementHorizontalGradient.Opacity = 0.2
            myElementHorizontalGradient.Freeze()
        Else
            myGlareHorizontalGradient = New LinearGradientBrush
            With myGlareHorizontalGradient
                .StartPoint = New System.Windows.Point(0.5, 0)
                .EndPoint = New System.Windows.Point(0.5, 1)
            End With
            myGlareHorizontalGradient.GradientStops.Clear()
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.05))
            Const LittleGlare As Double = 0.3
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.1))
            Else
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.1))
            End If
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.2))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.4))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.42))
            Else
                myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, LittleGlare + 0.42))
            End If
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, LittleGlare + 0.44))
            myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, LittleGlare + 0.65))
            myGlareHorizontalGradient.Freeze()

            myElementHorizontalGradient = New LinearGradientBrush
            With myElementHorizontalGradient
                .StartPoint = New System.Windows.Point(0, 0.5)
                .EndPoint = New System.Windows.Point(1, 0.5)
            End With
            myElementHorizontalGradient.GradientStops.Clear()
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color2), 0))
            If (MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black) Then
                myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.5))
            Else
                myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.5))
            End If
            myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color2), 1))
            myElementHorizontalGradient.Freeze()
        End If

        PreviousElementEndPixel = 0
        ' The second line repeats the first pass with its own list and Color2, starting again with
        ' no pixels reserved, so the two lines never block each other.
        For Each Element In Decode.DecodeList(Wave, 1)
            If (Element.EndSample < SavedVariable.TStartingSample) Then Continue For
            ElementStartPixel = PixelGivenSample(Element.StartSample)
            ElementEndPixel = PixelGivenSample(Element.EndSample)
            ElementWidth = ElementEndPixel - ElementStartPixel

            'if completely behind previous, then skip
            If (ElementEndPixel < PreviousElementEndPixel) Then Continue For

            'if element is past end of screen, then all done 
            If (ElementStartPixel > RightEdgeOfScreenInPixels) Then Exit For

            'if here then only partly in front of previous, therefore draw the part that sticks out
            If (ElementEndPixel - ElementStartPixel <= 3) Then 'pixels
                If (Element.RGB <> System.Drawing.Color.AliceBlue) Then
                    DrawElementLine(ElementStartPixel, 1, Element.RGB, HeightOfOneLine)
                Else
                    DrawElementLine(ElementStartPixel, 1, Color2, HeightOfOneLine)
                End If
                PreviousElementEndPixel = ElementEndPixel + 3 'pixels
            Else
                'This code will shrink the elements on the wave that has the cursor
                If (TurnDownElements = Wave) Then
                    ElementOpacity = 0.2
                Else
                    ElementOpacity = 1
                End If
                If (Element.RGB <> System.Drawing.Color.AliceBlue) Then
                    'relax size of elements
                    DrawElement(ElementStartPixel, ElementEndPixel, 1, Element.RGB, ElementOpacity, Element.Label, HeightOfOneLine)
                Else
                    'relax size of elements
                    DrawElement(ElementStartPixel, ElementEndPixel, 1, Color2, ElementOpacity, Element.Label, HeightOfOneLine)
                End If
                PreviousElementEndPixel = ElementEndPixel + 3 'pixels
            End If
        Next Element

        'fill rest of second busv1v2Line with nothing but the name of the bus
        If (TurnDownElements = Wave) Then
            ' After both name labels are drawn, TurnDownElements is reset, so the next redraw of
            ' this wave draws at full opacity with no name overlay.
            DrawElement(0, AUTO_SIZE, 1, Color2, 1, Name2, HeightOfOneLine)
            TurnDownElements = -1
        End If

    End Sub

    '-------------------------------------------------------------------------------
    'SCREEN STUFF
    '-------------------------------------------------------------------------------
End Module
