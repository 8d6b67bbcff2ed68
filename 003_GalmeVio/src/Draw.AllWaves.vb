' Renders the waveform display. DrawWavesCore rebuilds every in-use waveline of the paint grid
' from BigBuffer. It first fixes the visible window and trigger offset, then has the buffer scaled
' to the screen width and converted into per-signal vector rows. It then clears each waveline
' canvas and redraws range markers, raw signal traces and the bus-specific drawing chosen by
' BusType. PrintBusValues walks those vector rows to place combined bus values, and PrintValueWave
' formats and draws each one. When persistence is on, SaveWavelineImage snapshots a waveline
' canvas into an image that DrawWavesCore lays under the next redraw.
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Effects
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Runtime.InteropServices

Partial Module Draw

    ''' <summary>
    ''' Captures a waveline canvas as a bitmap in WavelineImage, which DrawWavesCore puts back under
    ''' the next drawing when persistence is on. The size comes from the canvas's current
    ''' ActualWidth and ActualHeight, so the image matches what was laid out. Fractional sizes are
    ''' converted to whole pixels when passed to the bitmap.
    ''' </summary>
    Public Sub SaveWavelineImage(ByVal Waveline As Integer)
        Dim MyControlSize As New Size(WaveGraphControl(Waveline).ActualWidth, WaveGraphControl(Waveline).ActualHeight)
        Dim SaveMargin As Thickness = WaveGraphControl(Waveline).Margin
        ' At 96 dpi one bitmap pixel equals one device-independent unit, so the snapshot lines up
        ' with the live canvas.
        Dim rtb As New RenderTargetBitmap(MyControlSize.Width, MyControlSize.Height, 96, 96, PixelFormats.Pbgra32)
        ' we want to render the content of the root canvas 
        WaveGraphControl(Waveline).Margin = New Thickness(0, 0, 0, 0)
        ' create virtual space and force control to update 
        WaveGraphControl(Waveline).Measure(MyControlSize)
        ' Measure and Arrange with the margin removed place the canvas at the bitmap's origin;
        ' otherwise the margin offset would shift the rendered content inside the bitmap.
        WaveGraphControl(Waveline).Arrange(New Rect(MyControlSize))
        ' now render the top visual to the bitmap 
        rtb.Render(WaveGraphControl(Waveline))
        ' Freezing makes the bitmap read-only, which WPF requires before it can be used across
        ' threads, and lets it be shared as an image source.
        rtb.Freeze()
        ' The original margin is restored right after rendering, so the next layout pass puts the
        ' canvas back where it was.
        WaveGraphControl(Waveline).Margin = SaveMargin

        ' Stretch None, a zero margin and top-left alignment show the snapshot at its pixel size,
        ' exactly over the area it was taken from.
        WavelineImage(Waveline).Source = rtb
        WavelineImage(Waveline).Opacity = 1
        WavelineImage(Waveline).Stretch = Stretch.None
        WavelineImage(Waveline).Margin = New Thickness(0, 0, 0, 0)
        WavelineImage(Waveline).HorizontalAlignment = HorizontalAlignment.Left
        WavelineImage(Waveline).VerticalAlignment = VerticalAlignment.Top
        WavelineImage(Waveline).InvalidateVisual()
    End Sub
    ''' <summary>
    ''' Same capture as SaveWavelineImage, but the bitmap goes to WavelineScrollImage for that
    ''' waveline.
    ''' </summary>
    Public Sub SaveWavelineScrollImage(ByVal Waveline As Integer)
        Dim MyControlSize As New Size(WaveGraphControl(Waveline).ActualWidth, WaveGraphControl(Waveline).ActualHeight)
        Dim SaveMargin As Thickness = WaveGraphControl(Waveline).Margin
        Dim rtb As New RenderTargetBitmap(MyControlSize.Width, MyControlSize.Height, 96, 96, PixelFormats.Pbgra32)
        ' we want to render the content of the root canvas 
        WaveGraphControl(Waveline).Margin = New Thickness(0, 0, 0, 0)
        ' create virtual space and force control to update 
        WaveGraphControl(Waveline).Measure(MyControlSize)
        WaveGraphControl(Waveline).Arrange(New Rect(MyControlSize))
        ' now render the top visual to the bitmap 
        rtb.Render(WaveGraphControl(Waveline))
        rtb.Freeze()
        WaveGraphControl(Waveline).Margin = SaveMargin

        WavelineScrollImage(Waveline).Source = rtb
        WavelineScrollImage(Waveline).Opacity = 1
        WavelineScrollImage(Waveline).Stretch = Stretch.None
        WavelineScrollImage(Waveline).Margin = New Thickness(0, 0, 0, 0)
        WavelineScrollImage(Waveline).HorizontalAlignment = HorizontalAlignment.Left
        WavelineScrollImage(Waveline).VerticalAlignment = VerticalAlignment.Top
        WavelineScrollImage(Waveline).InvalidateVisual()
    End Sub

    ''' <summary>
    ''' Slides the whole paint grid sideways by Delta over 50 ms. Every call replaces the grid's
    ''' RenderTransform with a new TranslateTransform, so each animation starts from an offset of 0.
    ''' When it ends, X stays at Delta, because a WPF animation holds its final value by default.
    ''' </summary>
    Public Sub AnimateWaves(ByVal Delta As Single)
        Dim MovingTransform As New System.Windows.Media.TranslateTransform()
        Dim MyAnimation = New System.Windows.Media.Animation.DoubleAnimation(0, Delta, New Duration(TimeSpan.FromMilliseconds(50)))
        MyAnimation.BeginTime = TimeSpan.FromSeconds(0)
        Form1.PaintGrid.RenderTransform = MovingTransform
        MovingTransform.BeginAnimation(TranslateTransform.XProperty, MyAnimation)
    End Sub
    ''' <summary>
    ''' Draws nothing itself; it only raises DrawItStart and IgnoreNextMove.
    ''' </summary>
    Public Sub DrawWaves()
        DrawItStart = True
        IgnoreNextMove = True
    End Sub

    ''' <summary>
    ''' Rebuilds the waveline canvases 0 to 31. Order matters: the window is fixed before the data
    ''' is scaled, vectors are built before any waveline is drawn, and stray grid children are
    ''' removed before the canvases are repainted.
    ''' </summary>
    Public Sub DrawWavesCore()
        SavedVariable.FenvaVikType = 9
        If ProcessingBusses Then Exit Sub 'since center has changed, we need to redraw and cancel this one

        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim y As Integer
        Dim Fraction As Single
        Dim SmallerSignals As Integer

        Dim start = GetTickCount()
        ' These guards leave the display untouched when controls aren't ready, the window is
        ' minimized, or drawing is suppressed. DontDrawOnce swallows exactly one call and clears
        ' itself.
        If ControlsInitialized = False Then Exit Sub
        If Form1.WindowState = WindowState.Minimized Then Exit Sub
        If DontDraw Then Exit Sub
        If DontDrawOnce Then 'this flag is set after zooming so the zoom doesn't trigger a redraw
            DontDrawOnce = False
            Exit Sub
        End If

        ' WideMenu picks the trace line width, 4 or 1.
        If Form1.WideMenu.IsChecked Then WAVE_DRAW_WIDTH = 4 Else WAVE_DRAW_WIDTH = 1

        ' Half the grid width in pixels, times TScale, gives the sample at screen centre. Example:
        ' width 1000, TStartingSample 2000 and TScale 4 give HalfDrawWidth 500 and TestSample 2000
        ' + 500 × 4 = 4000. CLng rounds halves to even, so a width of 801 gives 400.
        Dim HalfDrawWidth = CLng(Form1.PaintGrid.ActualWidth / 2)
        Dim TestSample As Long = CLng(SavedVariable.TStartingSample + HalfDrawWidth * SavedVariable.TScale)
        SavedVariable.TCenterSample = TestSample
        If TestSample < 0 Then 'make sure that the display is entirely within the valid data range
            CenterScreenAroundSample(0)
        End If
        If TestSample >= SavedVariable.ActualNumberOfSamples Then CenterScreenAroundSample(SavedVariable.ActualNumberOfSamples)

        ' Trigger position relative to the centre sample stored above. Example: TTrigger 4500 with
        ' centre 4000 gives 500.
        SavedVariable.TriggerOffset = SavedVariable.TTrigger - SavedVariable.TCenterSample

        'first, get the new data
        Dim DrawWidth As Integer = CInt(Form1.PaintGrid.ActualWidth)

        ' The screen window is passed as starting sample, pixel width and scale, along with
        ' ClearNext, which stays set until every waveline has been drawn.
        ReturnVal = ScaleDataToScreenRX(BigBuffer, D0(0), D1(0), D2(0), D3(0), D4(0), D5(0), D6(0), D7(0), D8(0), D9(0), D10(0), D11(0), D12(0), D13(0), D14(0), D15(0), A1L(0), A1H(0), A2L(0), A2H(0), SavedVariable.TStartingSample, DrawWidth, SavedVariable.TScale, ClearNext)
        ' CreateVectors fills row n of vd from Dn over the same DrawWidth. PrintBusValues later
        ' reads these rows by signal number, so they are built before any waveline is drawn.
        ReturnVal = CreateVectors(D0(0), vd(0, 0), DrawWidth)
        ReturnVal = CreateVectors(D1(0), vd(1, 0), DrawWidth)
        ReturnVal = CreateVectors(D2(0), vd(2, 0), DrawWidth)
        ReturnVal = CreateVectors(D3(0), vd(3, 0), DrawWidth)
        ReturnVal = CreateVectors(D4(0), vd(4, 0), DrawWidth)
        ReturnVal = CreateVectors(D5(0), vd(5, 0), DrawWidth)
        ReturnVal = CreateVectors(D6(0), vd(6, 0), DrawWidth)
        ReturnVal = CreateVectors(D7(0), vd(7, 0), DrawWidth)
        ' Rows 8 to 15 are rebuilt here only for FenvaVikType 6 or 9.
        If SavedVariable.FenvaVikType = 6 Or SavedVariable.FenvaVikType = 9 Then
            ReturnVal = CreateVectors(D8(0), vd(8, 0), DrawWidth)
            ReturnVal = CreateVectors(D9(0), vd(9, 0), DrawWidth)
            ReturnVal = CreateVectors(D10(0), vd(10, 0), DrawWidth)
            ReturnVal = CreateVectors(D11(0), vd(11, 0), DrawWidth)
            ReturnVal = CreateVectors(D12(0), vd(12, 0), DrawWidth)
            ReturnVal = CreateVectors(D13(0), vd(13, 0), DrawWidth)
            ReturnVal = CreateVectors(D14(0), vd(14, 0), DrawWidth)
            ReturnVal = CreateVectors(D15(0), vd(15, 0), DrawWidth)
        End If

        ' Removes every child of the paint grid that isn't a Canvas. After a removal the later
        ' children shift down one place, so i is stepped back to look at the same index again.
        ' When the removed child was the last one, the loop stops at once.
        Dim ChildCount As Integer = Form1.PaintGrid.Children.Count
        i = 0
        Do While i < ChildCount
            Dim UIElement As UIElement = Form1.PaintGrid.Children(i)
            If TypeOf UIElement Is Canvas Then
                'do nothing
            Else
                Form1.PaintGrid.Children.Remove(UIElement)
                ChildCount = ChildCount - 1
                If ChildCount = i Then Exit Do 'if this is the last element
                i = i - 1
            End If
            i = i + 1
        Loop

        ' Each of the wavelines 0 to 31 is repainted only if WaveInUse marks it.
        Dim Waveline = 0
        Do
            If SavedVariable.WaveInUse(Waveline) Then  'Then draw this wave
                i = Waveline
                'the following code erases the wave
                WaveGraphControl(Waveline).Children.Clear()
                ' With ClearNext set, the stored snapshot is dropped. With persistence on, the
                ' image is added first, so everything drawn after it lies on top.
                If ClearNext Then WavelineImage(Waveline).Source = Nothing
                If Form1.PersistMenu.IsChecked Then WaveGraphControl(Waveline).Children.Add(WavelineImage(Waveline))
                ' Up to ten range markers belong to this waveline when HWaveIndex names it. y
                ' holds the start pixel and x the end pixel. Both are clipped to the grid width,
                ' and a marker lying entirely off one side becomes 0,0 and is skipped.
                For j = 0 To 9 'Draw the Range indicators
                    If SavedVariable.HWaveIndex(j) = i Then
                        y = PixelGivenSample(SavedVariable.HWaveStart(j))
                        x = PixelGivenSample(SavedVariable.HWaveEnd(j))
                        If y < 0 And x < 0 Then
                            y = 0
                            x = 0
                        End If
                        If y > (Form1.PaintGrid.ActualWidth) And x > (Form1.PaintGrid.ActualWidth) Then
                            y = 0
                            x = 0
                        End If
                        ' Example with width 800: start -50 and end 300 becomes 0 to 300; start
                        ' 100 and end 900 becomes 100 to 800; start -50 and end 900 covers the
                        ' whole width.
                        If y < 0 And x >= 0 And x <= Form1.PaintGrid.ActualWidth Then
                            y = 0
                        End If
                        If y >= 0 And y <= (Form1.PaintGrid.ActualWidth) And x >= Form1.PaintGrid.ActualWidth Then
                            x = CInt(Form1.PaintGrid.ActualWidth)
                        End If
                        If y < 0 And x >= Form1.PaintGrid.ActualWidth Then
                            y = 0
                            x = CInt(Form1.PaintGrid.ActualWidth)
                        End If
                        If y = 0 And x = 0 Then Continue For
                        StartDrawingWave(i)
                        Dim Color1 As Color
                        If j = 0 Then Color1 = PPColor1
                        If j = 1 Then Color1 = PPColor2
                        If j = 2 Then Color1 = PPColor3
                        If j = 3 Then Color1 = PPColor4
                        SetBrushes(New SolidColorBrush(Color1), New SolidColorBrush(Color1), 1)
                        ' The rectangle spans the marker's pixels over the waveline height less 2.
                        ' It is finished with 0.7, where the wave drawing below passes Fraction.
                        DrawRoundedRectangle(y, 1, x, WaveGraphControl(i).ActualHeight - 2)
                        FinishDrawingWaveLeave(i, 0.7, Nothing)
                    End If

                Next


                'Now draw the wave
                Fraction = 1.0F
                ' BusType picks how the waveline is drawn. Type 0 draws each of its signals 0 to
                ' 15 as a separate trace; indices 16 and 17 are checked but never drawn.
                If SavedVariable.BusType(i) = 0 Then
                    SmallerSignals = 0
                    For j = 0 To 17 'Draw the bits
                        If SavedVariable.SignalsInWave(i, j) AndAlso j < 16 Then
                            SmallerSignals = SmallerSignals + 1 'count them because they need to be thinner
                            DrawWavesSingle(i, j, 1)
                        End If
                    Next
                    ' The snapshot is taken after the traces but before the bus values are
                    ' printed, so the persisted image holds traces only.
                    If Form1.PersistMenu.IsChecked Then SaveWavelineImage(i)
                    ' Values are printed only when at least one signal was drawn and ShowVal is
                    ' set for the waveline.
                    If SmallerSignals > 0 Then
                        If SavedVariable.ShowVal(i) Then
                            StartDrawingWave(i)
                            PrintBusValues(i)
                            FinishDrawingWaveLeave(i, Fraction, Nothing)
                        End If
                    End If
                ElseIf SavedVariable.BusType(i) = 300 Then
                    ' Channel 1 calls DrawSpectrum with the flags True, False; any other channel
                    ' value calls it with False, True.
                    If SavedVariable.SpectrumAnalyzerChannel(i) = 1 Then
                        DrawSpectrum(i, True, False)
                    Else
                        DrawSpectrum(i, False, True)
                    End If
                ElseIf SavedVariable.BusType(i) = 100 Then
                    Dim MyGlow As New DropShadowEffect()
                    ' Bit 0 of WaveSignals draws scope channel 1 and bit 1 draws channel 2. Both
                    ' can be set, which draws both on the same waveline.
                    If ((SavedVariable.WaveSignals(i) And 1) = 1) Then
                        If ActiveAnalogChannel = 1 Then
                            MyGlow.BlurRadius = 8
                            MyGlow.Color = Colors.Yellow
                            MyGlow.ShadowDepth = 0
                            MyGlow.Opacity = 1
                        Else
                            MyGlow.BlurRadius = 8.0
                            MyGlow.Color = Colors.LightGreen
                            MyGlow.ShadowDepth = 0.0
                            MyGlow.Opacity = 1.0
                        End If
                        DrawOScope(i, 1, Nothing)
                    End If
                    Dim MyGlow2 As New DropShadowEffect()
                    If ((SavedVariable.WaveSignals(i) And 2) = 2) Then
                        If ActiveAnalogChannel = 2 Then
                            MyGlow2.BlurRadius = 8
                            MyGlow2.Color = Colors.Yellow
                            MyGlow2.ShadowDepth = 0
                            MyGlow2.Opacity = 1
                        Else
                            MyGlow2.BlurRadius = 8.0
                            MyGlow2.Color = Colors.Pink
                            MyGlow2.ShadowDepth = 0.0
                            MyGlow2.Opacity = 1.0
                        End If
                        DrawOScope(i, 2, Nothing)
                    End If
                    ' For this type the snapshot covers every scope trace drawn above.
                    If Form1.PersistMenu.IsChecked Then SaveWavelineImage(i)

                ElseIf SavedVariable.BusType(i) = 202 Then
                    StartDrawingWave(i)
                    DrawGraph(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 3 Then
                    ' The decoded types follow one pattern. Raw traces from DrawWavesSingle are
                    ' drawn outside the bracket, and then the decoder draws between
                    ' StartDrawingWave and FinishDrawingWaveLeave for the same waveline.
                    DrawWavesSingle(i, SavedVariable.SDASignal(i), 1)
                    StartDrawingWave(i)
                    DrawI2C(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 11 Then
                    StartDrawingWave(i)
                    DrawPS2(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 1 Then
                    StartDrawingWave(i)
                    DrawUSB(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 2 Then
                    DrawWavesSingle(i, SavedVariable.CanSignal(i), 1)
                    StartDrawingWave(i)
                    DrawCAN(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 8 Then
                    DrawWavesSingle(i, SavedVariable.I2SDataSignal(i), 1)
                    StartDrawingWave(i)
                    DrawI2S(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 9 Then
                    DrawWavesSingle(i, SavedVariable.SerialChannel(i), 1)
                    StartDrawingWave(i)
                    DrawSerial(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 10 Then
                    StartDrawingWave(i)
                    DrawParallel(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 7 Then
                    DrawWavesSingle(i, SavedVariable.DataSignal(i), 1)
                    StartDrawingWave(i)
                    DrawSM(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 5 Then 'One Wire
                    'draw the 1wire
                    DrawWavesSingle(i, SavedVariable.OneWireSignal(i), 1)
                    StartDrawingWave(i)
                    DrawOneWire(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 200 Then
                    StartDrawingWave(i)
                    DrawCustom(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 201 Then 'Search bus
                    StartDrawingWave(i)
                    DrawSearch(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 4 Then
                    ' The two source signals are drawn with 1 and 2 as the third argument, as are
                    ' the MOSI, MISO and SDIO lines below.
                    DrawWavesSingle(i, SavedVariable.TxAsyncSignal(i), 1)
                    DrawWavesSingle(i, SavedVariable.RxAsyncSignal(i), 2)
                    StartDrawingWave(i)
                    DrawASYNC(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 6 Then
                    DrawWavesSingle(i, SavedVariable.MOSISignal(i), 1)
                    DrawWavesSingle(i, SavedVariable.MISOSignal(i), 2)

                    StartDrawingWave(i)
                    DrawSPI(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                ElseIf SavedVariable.BusType(i) = 12 Then
                    DrawWavesSingle(i, SavedVariable.SDIO_CMDsignal(i), 1)
                    DrawWavesSingle(i, SavedVariable.SDIO_DAT0signal(i), 2)
                    ' SDIO_Mode 4 also draws DAT1 to DAT3.
                    If SavedVariable.SDIO_Mode(i) = 4 Then
                        DrawWavesSingle(i, SavedVariable.SDIO_DAT1signal(i), 2)
                        DrawWavesSingle(i, SavedVariable.SDIO_DAT2signal(i), 2)
                        DrawWavesSingle(i, SavedVariable.SDIO_DAT3signal(i), 2)
                    End If
                    StartDrawingWave(i)
                    DrawSDIO(i)
                    FinishDrawingWaveLeave(i, Fraction, Nothing)
                End If
            End If

            Waveline = Waveline + 1
        Loop While Waveline <= 31


        ' ClearNext is reset only after all wavelines are drawn, so a single pass drops every
        ' stored snapshot.
        ClearNext = False
        DrawCursors()
        DrawTheCoolStuffonOScope()
        DrawMarkers()

        ' When EndTBreaks is set, the same warning text is drawn on every waveline in use, over
        ' what is already there.
        If EndTBreaks Then
            For i = 0 To 32 - 1
                If SavedVariable.WaveInUse(i) Then
                    StartDrawingWave(i)
                    DrawTextWave(i, "There was a break in the sample data. Please rerun this trace at a lower sample rate", 10, 3, 12, System.Windows.Media.Brushes.Gray)
                    FinishDrawingWaveLeave(i, 1, Nothing)
                End If
            Next
        End If


        For i = 0 To 31
            If SavedVariable.WaveInUse(i) Then
                If SavedVariable.WaveOrder(i) = CurrentWaveline Then Exit For
            End If
        Next
        UpdateOverview()
        DrawTickMarks()
        CurrentCursorOn = False
        YCurrentCursorOn = False
        ' The decode list is refilled from the current starting sample only when DecoderWidth is
        ' set.
        If SavedConfig.DecoderWidth Then FillDecodeList(SavedVariable.TStartingSample)
        ItWasDrawn = True
        DontDraw = False 'display completely redrawn
    End Sub
    ''' <summary>
    ''' Combines a bus's signals into values and prints each value over the span where it holds.
    ''' Each vd entry is read as a run: the low 12 bits are its length, summed into a position, and
    ''' a top nibble of 1 or 2 sets that signal's bit. The loop merges all of the bus's rows. Each
    ''' step takes the signal whose current run ends first, prints the value from the previous
    ''' boundary to that end, and moves that signal to its next entry.
    ''' </summary>
    Public Sub PrintBusValues(ByVal Index As Long)
        Dim Bit As Long
        Dim MinOnScreen As Long
        Dim MinOnScreenIndex As Long
        Dim InUse As Boolean
        Dim LowSig As Long
        ' Only indices 0 to 15 are used. ThisSampleStart holds each signal's position so far, and
        ' SampleFraction holds its current entry.
        Dim NextSampleStart(32) As Long
        Dim ThisSampleStart(32) As Long
        Dim SampleFraction(32) As Long
        For i = 0 To 31
            ThisSampleStart(i) = 0
            SampleFraction(i) = 0

        Next
        InUse = True
        LowSig = 0
        Do While InUse = True
            Bit = 0
            Dim test As Long = 1
            ' Bit weights follow the order of the bus's own signals, not the signal number. With
            ' signals 2 and 5, signal 2 has weight 1 and signal 5 weight 2, so both set gives 3.
            For i = 0 To 15
                If SavedVariable.SignalsInWave(Index, i) Then
                    If (vd(i, SampleFraction(i)) And &HF000) = &H1000 Then
                        Bit = Bit Or test
                    End If
                    If (vd(i, SampleFraction(i)) And &HF000) = &H2000 Then
                        Bit = Bit Or test
                    End If
                    test = test * 2
                End If

            Next i

            ' This sentinel means no run was found. It remains only when every included row has
            ' reached a zero entry, and that ends the loop.
            MinOnScreen = 268435455

            For i = 0 To 15

                If SavedVariable.SignalsInWave(Index, i) Then
                    If (vd(i, SampleFraction(i)) <> 0) Then
                        ' The strict comparison lets the lower signal number win a tie. The other
                        ' signal's run then ends at the same position on the next pass and prints
                        ' with length 0.
                        If ThisSampleStart(i) + (vd(i, SampleFraction(i)) And &HFFF) < MinOnScreen Then
                            MinOnScreen = ThisSampleStart(i) + (vd(i, SampleFraction(i)) And &HFFF)
                            MinOnScreenIndex = i
                        End If

                    End If
                End If
            Next
            If MinOnScreen = 268435455 Then
                InUse = False 'last one
                Exit Sub
            End If
            ' Example: signal 2 at &H1005 and signal 5 at &H000A give Bit 1 and run ends 5 and 10.
            ' Signal 2 ends first, so value 1 is printed from 0 to 5 and LowSig becomes 5.
            ThisSampleStart(MinOnScreenIndex) = ThisSampleStart(MinOnScreenIndex) + (vd(MinOnScreenIndex, SampleFraction(MinOnScreenIndex)) And &HFFF)
            ' A run whose top nibble is 2 moves the position on but prints no value.
            If (vd(MinOnScreenIndex, SampleFraction(MinOnScreenIndex)) And &HF000) <> &H2000 Then
                PrintValueWave(Index, LowSig, ThisSampleStart(MinOnScreenIndex) - LowSig, Bit)
            End If
            SampleFraction(MinOnScreenIndex) = SampleFraction(MinOnScreenIndex) + 1

            LowSig = ThisSampleStart(MinOnScreenIndex)

        Loop

    End Sub
    ''' <summary>
    ''' Draws one value as text centred between StartX and StartX + length, about the middle of the
    ''' waveline. Wavelines under 10 units high get no text.
    ''' </summary>
    Public Sub PrintValueWave(ByVal WaveToDraw As Long, ByVal StartX As Long, ByVal length As Long, ByVal Value As Long)
        Dim MySize As Double = WaveGraphControl(WaveToDraw).ActualHeight
        If MySize < 10 Then Exit Sub
        Dim inc As Double
        inc = MySize * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE * 0.5
        ' Text height is half the waveline height, capped at FONT_MAX. Vpos places it Hh / 1.3
        ' above the centre. Example: height 40 with FONT_MAX at least 20 gives Hh 20 and Vpos 20 −
        ' 15.4 = 4.6.
        Dim Hh As Double = MySize / 2
        If Hh > FONT_MAX Then Hh = FONT_MAX
        Dim Vpos As Double = (MySize / 2) - (Hh / 1.3)
        Dim Txt As String
        ' ASCII selects the format: 16 for hex, 10 for decimal, 1 for a character and 2 for
        ' binary. Str puts a leading space before non-negative numbers.
        If SavedVariable.ASCII(WaveToDraw) = 16 Then
            'hex
            Txt = Hex(Value)
        ElseIf SavedVariable.ASCII(WaveToDraw) = 10 Then
            'decimal
            Txt = Str(Value)
        ElseIf SavedVariable.ASCII(WaveToDraw) = 1 Then
            Dim C As Char
            C = Chr(Value)
            ' Only letters, digits and punctuation are shown as characters; anything else, such as
            ' value 7, appears as "[ 7]".
            If Char.IsLetterOrDigit(C) Or Char.IsPunctuation(C) Then
                Txt = C
            Else
                Txt = "[" & Str(Value) & "]"
            End If
        ElseIf SavedVariable.ASCII(WaveToDraw) = 2 Then
            Txt = Convert.ToString(Value, 2)

        End If

        ' Text is white on a black digital background and black otherwise.
        If Utils.MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
            DrawTextCenteredNoTruncate(Txt, StartX, StartX + length, Vpos, Hh, Brushes.White, 999)
        Else
            DrawTextCenteredNoTruncate(Txt, StartX, StartX + length, Vpos, Hh, Brushes.Black, 999)
        End If

    End Sub
End Module
