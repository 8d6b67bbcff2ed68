' Handles pointer movement over one wave row, chosen by index, in two modes set by
' Globals.WaveDown. With a button held, button 1 pans the capture by whole samples and, on analog
' rows, shifts the active channel's vertical position, then redraws; any other button draws a
' rubber-band rectangle from the press point. With no button held, it highlights the row and, by
' BusType, overlays a live readout: pulse width, period and duty cycle for digital rows (0), a
' level and frequency tag for spectrum rows (300), a voltage marker on the nearer channel for
' analog rows (100), or the column value for rows of type 202. Static locals carry the last row
' handled, the last cursor x and the last arrow pixels between calls, so unchanged readouts are
' not redrawn. The first move onto a different row only records that row and returns, so measuring
' starts from the next move.
Imports System.Windows.Media
Imports System.Windows.Threading

Imports Microsoft.VisualBasic.PowerPacks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports BusProtocolDecoder
Imports USB_Protocol_Decoder
Imports System.Windows.Forms
Imports MessageBox = System.Windows.MessageBox

Partial Module Draw


	''' <summary>
	''' x and y are pointer coordinates in pixels inside WaveGraphControl(index); index selects the
	''' row in every per-row array used below.
	''' </summary>
	Public Sub WaveMouseMove(ByVal x As Double, ByVal y As Double, ByVal index As Integer)
		' Row index handled by the previous call, -1 before any; comparing it with index detects
		' the first move onto a new row.
		Static RefreshTickCount As Integer = -1
		' Holds l1 from the last digital readout; set to -500 on entering a row so the first
		' readout always differs, since l1 is clamped to 0 or more.
		Static LastRefreshTicks As Long = -1
		' Cursor x at the last readout; moves of less than 2 pixels from it are ignored on digital
		' and analog rows.
		Static LastPaintTicks As Long = -1
		' LastSampleTicks and FrameStartTicks hold l2 and l3 from the last drawn readout.
		Static LastSampleTicks As Long = -1
		Static FrameStartTicks As Long = -1
		' These three keep the last width, period and frequency measured.
		Static ScrollOffsetX As Double = -1
		Static ScrollOffsetY As Double = -1
		Static ZoomFactor As Double = -1
		' Analog channel (1 or 2) for which a full redraw was last done; -1 makes the next analog
		' hover redraw.
		Static ActiveWaveCount As Int32 = -1

		' These locals are only computed on the digital path; on the analog path they keep their
		' default 0 when written to the labels.
		Dim measurewidth As Double
		Dim measureperiod As Double
		Dim measurefrequency As Double
		Dim l1 As Long
		Dim l2 As Long
		Dim l3 As Long

		' No dragging or measuring until a capture exists.
		If Not Globals.SavedVariable.Captured Then Return
		' Swallows exactly one move event after the flag is set, clearing it as it does.
		If Globals.IgnoreNextMove Then Globals.IgnoreNextMove = False : Return

		If Globals.WaveDown Then

			LogTime("StartMove")
			' Restarts the countdown held by Acquire at 20 on every drag move.
			Acquire.TimerDisplayDetailsCountdown = 20

			' First drag move over a different row: the channel choice is reset to 0, so a
			' vertical drag moves no channel until a hover picks one, and the row and Y are
			' recorded as the baseline.
			If RefreshTickCount <> index Then
				Globals.ActiveAnalogChannel = 0
				ActiveWaveCount = -1
				RefreshTickCount = index
				Globals.WaveOriginalY = y
				Exit Sub
			End If
			Dim dorefinemeasure As Boolean = False

			If Globals.WaveButton = 1 Then
				' Pixel delta times TScale gives samples; Int(change + 0.5) rounds to a whole
				' sample, e.g. origin 100, x 97, TScale 4 gives 12, while -2.3 becomes -2 because
				' Int floors negatives.
				Dim change As Double = (Globals.WaveOriginalX - x) * Globals.SavedVariable.TScale
				change = Int(change + 0.5)
				Dim changeexact As Double = Globals.WaveOriginalX - x

				' The threshold is in raw pixels, so a 1-pixel move pans even when the rounded
				' sample change is 0. Dragging right gives a negative change, centring an earlier
				' sample so the trace follows the pointer.
				If Math.Abs(Globals.WaveOriginalX - x) >= 1 Then
					Globals.WaveMove = True
					Globals.SavedVariable.TriggerOffset -= change
					Dim sample1 As Long = Globals.SavedVariable.TCenterSample + change
					CenterScreenAroundSample(sample1)
					' Moving the origin makes each event apply only its own increment instead of
					' the whole distance from the press point again.
					Globals.WaveOriginalX = x
					TurnDownElements = index
					dorefinemeasure = True
				End If

				' On analog rows the vertical part of the same drag moves a channel's offset.
				If Globals.SavedVariable.BusType(index) = 100 Then
					change = Globals.WaveOriginalY - y

					' Vertical travel needs 2 pixels, against 1 horizontally.
					If Math.Abs(Globals.WaveOriginalY - y) >= 2 Then

						Globals.WaveMove = True

						Dim voltos1 As Single
						Dim voltos2 As Single
						Dim pos1 As Single
						Dim volts1 As Single
						Dim volts2 As Single
						Dim voltsperdiv As Single
						Dim channel As Integer
						Dim pos As Single
						' ActiveAnalogChannel is tested as a bit mask, bit 1 before bit 2; the
						' analog hover path below sets it.
						If Globals.ActiveAnalogChannel And 1 Then
							pos = Globals.SavedVariable.CH1LeftPosition
							voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv1
							channel = 1

							' Both pixels are converted with the same offset, so their difference
							' is the voltage dragged through; the offset is kept in hundredths
							' (passed as /100), hence *100. Example: 1.20 V at the old Y and 1.05
							' V at the new adds 15.
							voltos1 = Utils.VoltsGivenPixel(Globals.WaveOriginalY, voltsperdiv, (Globals.SavedVariable.CH1LeftPosition / 100), WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv)
							volts1 = voltos1
							voltos2 = Utils.VoltsGivenPixel(y, voltsperdiv, (Globals.SavedVariable.CH1LeftPosition / 100), WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv)
							volts2 = voltos2
							pos1 = Globals.SavedVariable.CH1LeftPosition + (volts1 - volts2) * 100

							Globals.SavedVariable.CH1LeftPosition = pos1

						ElseIf Globals.ActiveAnalogChannel And 2 Then
							pos = Globals.SavedVariable.CH2LeftPosition
							voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv2
							channel = 2
							voltos1 = Utils.VoltsGivenPixel(Globals.WaveOriginalY, voltsperdiv, (Globals.SavedVariable.CH2LeftPosition / 100), WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv)
							volts1 = voltos1
							voltos2 = Utils.VoltsGivenPixel(y, voltsperdiv, (Globals.SavedVariable.CH2LeftPosition / 100), WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv)
							volts2 = voltos2
							pos1 = Globals.SavedVariable.CH2LeftPosition + (volts1 - volts2) * 100

							Globals.SavedVariable.CH2LeftPosition = pos1

						End If

						' The baseline moves even when no channel bit is set, so the next step
						' measures from here.
						Globals.WaveOriginalY = y
						TurnDownElements = index
						dorefinemeasure = True
					End If
				End If
				' A single redraw covers both the horizontal and the vertical change.
				If dorefinemeasure Then DrawWaves()
			Else 'InstaMeasure
				' Any other button: a rubber-band selection from the press point, drawn only on
				' the insta-measure overlay.
				Dim change As Double = (Globals.WaveOriginalX - x) * Globals.SavedVariable.TScale

				' Below 2 pixels the previous rectangle is left as it is.
				If Math.Abs(Globals.WaveOriginalX - x) >= 2 Then
					ClearInstaMeasureWave(index)
					Globals.WaveMove = True
					StartDrawingInstaMeasureWave(index)
					SetBrushes(Brushes.White, Brushes.Gray, 2)
					' WaveOriginalX is not updated in this branch, so the rectangle always runs
					' from the press point to x, from y=2 down to 4 pixels above the bottom.
					DrawInstameasureRoundedRectangleWave(index, x, 2, Globals.WaveOriginalX, CInt(WaveGraphControl(index).ActualHeight - 4))
					FinishDrawingInstaMeasureWave(index, OUTER_GLOW_DEFAULT, Nothing)
					Globals.OldX = x

				End If
			End If
		Else 'Not WaveDown. i.e. just moving mouse about

			'Display this channel as the highlighted channel...

			RemoveHighlightWaveline(Globals.CurrentWaveline)
			' WaveOrder maps the row to its waveline; the previous highlight is removed first so
			' only one line stays highlighted.
			Globals.CurrentWaveline = Globals.SavedVariable.WaveOrder(index)
			HighlightWaveline(Globals.CurrentWaveline)


			' First hover over a different row does a full redraw instead of a readout. With
			' measurements collapsed it returns before recording the row, so this check repeats on
			' every move.
			If RefreshTickCount <> index Then
				If Not Globals.SavedConfig.MeasurementsExpanded Then Return
				ActiveWaveCount = -1
				TurnDownElements = index
				DrawWaves()
				RefreshTickCount = index
				' -500 can never equal a clamped l1, so the first digital readout on this row is
				' always drawn.
				LastRefreshTicks = -500
				Exit Sub
			End If

			' Only these four bus types get a hover readout; other rows just get the highlight.
			If Globals.SavedVariable.BusType(index) = 0 OrElse Globals.SavedVariable.BusType(index) = 300 OrElse Globals.SavedVariable.BusType(index) = 100 OrElse _
			 Globals.SavedVariable.BusType(index) = 202 Then
				If Globals.SavedVariable.BusType(index) = 0 Then
					If Not Globals.SavedConfig.MeasurementsExpanded Then Return

					' With no samples the clamp of s below would give -1.
					If Globals.SavedVariable.ActualNumberOfSamples = 0 Then
						Exit Sub
					End If

					' ip is the row's pixel-map value under the cursor; the two scans look for a
					' different value to the right and to the left, and leave without measuring
					' when either side reaches the edge unchanged, so a transition must be visible
					' on both sides.
					Dim ip As Int32
					ip = Globals.GetPixelMap(Globals.SavedVariable.WaveSignals(index), x)


					For pixelp1 As Double = x To WaveGraphControl(index).ActualWidth - 1
						If Globals.GetPixelMap(Globals.SavedVariable.WaveSignals(index), pixelp1) <> ip Then
							Exit For

						ElseIf pixelp1 = WaveGraphControl(index).ActualWidth - 1 Then
							Exit Sub

						End If
					Next


					For pixelp1 As Double = x To 0 Step -1
						If Globals.GetPixelMap(Globals.SavedVariable.WaveSignals(index), pixelp1) <> ip Then
							Exit For
						ElseIf pixelp1 = 0 Then
							Exit Sub
						End If
					Next


					' Moves of under 2 pixels since the last readout are ignored.
					If Math.Abs(x - LastPaintTicks) < 2 Then
						Exit Sub
					End If
					LastPaintTicks = x
					' Sample under the cursor, clamped to 0..ActualNumberOfSamples-1 so the
					' LoggedData index stays valid.
					Dim s As Int64 = Utils.SampleGivenPixel(x)

					If s < 0 Then s = 0
					If s >= Globals.SavedVariable.ActualNumberOfSamples Then
						s = Globals.SavedVariable.ActualNumberOfSamples - 1
					End If
					Dim oldall As Int32 = Globals.LoggedData(s)
					' 2 ^ n is the one-bit mask of the row's signal, e.g. WaveSignals 3 gives 8.
					Dim newall As Int32 = oldall Xor 2 ^ Globals.SavedVariable.WaveSignals(index)
					Dim values(4) As Int32
					values(0) = 2 ^ Globals.SavedVariable.WaveSignals(index)
					values(1) = newall And 2 ^ Globals.SavedVariable.WaveSignals(index)

					' sp and sn are edges found from s with modes 0 and 1, and their distance is
					' the width; snn is the next mode-1 edge after sn, and its distance from sp is
					' the period. Example: sp 1000, sn 1030, snn 1120 gives width 30, period 120.
					Dim sp As Int64 = Globals.FindNextEdge(s, 2 ^ Globals.SavedVariable.WaveSignals(index), 0)
					Dim sn As Int64 = Globals.FindNextEdge(s, 2 ^ Globals.SavedVariable.WaveSignals(index), 1)

					measurewidth = Math.Abs(sp - sn)
					values(1) = oldall And 2 ^ Globals.SavedVariable.WaveSignals(index)
					Dim snn As Int64 = Globals.FindNextEdge(sn, 2 ^ Globals.SavedVariable.WaveSignals(index), 1)

					measureperiod = Math.Abs(sp - snn)
					' Coinciding edges give period 0, and frequency is set to 0 instead of
					' dividing.
					If measureperiod <> 0 Then
						' Example: a period of 120 gives 1e9 / 120, about 8,333,333.
						measurefrequency = 1 / measureperiod * 1000000000.0
					Else
						measurefrequency = 0
					End If
					' Edges are converted to pixels, l1 shifted 2 right, then each is clamped to
					' 0..ActualWidth (held in maxY) so off-screen edges sit at the border.
					l1 = Utils.PixelGivenSample(sp) + 2
					l2 = Utils.PixelGivenSample(sn)
					l3 = Utils.PixelGivenSample(snn)
					' offset1 is the arrowhead size; the width arrow runs at mid-height and the
					' period arrow at y=2.
					Dim offset1 As Int32 = 2
					Dim height1 As Int32 = WaveGraphControl(index).ActualHeight / 2
					Dim height2 As Double = WaveGraphControl(index).ActualHeight / 3
					Dim height3 As Double = WaveGraphControl(index).ActualHeight / 3 * 2
					If l1 < 0 Then l1 = 0
					If l2 < 0 Then l2 = 0
					If l3 < 0 Then l3 = 0
					Dim maxY As Double = WaveGraphControl(index).ActualWidth
					If l1 > maxY Then l1 = maxY
					If l2 > maxY Then l2 = maxY
					If l3 > maxY Then l3 = maxY


					' Redraws only when an arrow end moved; otherwise the overlay from the last
					' call still matches.
					If l1 <> LastRefreshTicks Or l2 <> LastSampleTicks Or l3 <> FrameStartTicks Then

						' Arrows are drawn only when the period spans more than 5 pixels;
						' DrawOneWave repaints the row before the new arrows go on top.
						If l3 - l1 > 5 Then
							DrawOneWave(index)
							Dim yp As Double = WaveGraphControl(index).ActualHeight
							StartDrawingWave(index)

							' On a black digital background the width arrow uses the configured
							' WidthColor, otherwise black.
							If Globals.SavedConfig.DigitalBackground = System.Drawing.Color.Black Then
								SetBrushes(New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor)), New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor)), 1)
							Else
								SetBrushes(Brushes.Black, Brushes.Black, 1)
							End If

							' Shaft from l1 to l2 plus two diagonal 2-pixel strokes at each end,
							' forming heads that point outward.
							DrawLine(l1, height1, l2, height1)
							DrawLine(l1, height1, l1 + offset1, height1 + offset1)
							DrawLine(l1, height1, l1 + offset1, height1 - offset1)
							DrawLine(l2, height1, l2 - offset1, height1 + offset1)
							DrawLine(l2, height1, l2 - offset1, height1 - offset1)

							SetBrushes(New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.PeriodColor)), New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.PeriodColor)), 1)

							' Period arrow from l1 to l3 along y=2, with the same head shape.
							DrawLine(l1, 2, l3, 2)
							DrawLine(l1, 2, l1 + offset1, 2 + offset1)
							DrawLine(l1, 2, l1 + offset1, 2 - offset1)
							DrawLine(l3, 2, l3 - offset1, 2 + offset1)
							DrawLine(l3, 2, l3 - offset1, 2 - offset1)

							FinishDrawingWaveLeave(index, 1, Nothing)
						Else
							If RefreshTickCount <> index Then
								TurnDownElements = index
								DrawWaves()
							End If
						End If

						' Labels update even when the span was too narrow for arrows.
						Globals.Form1.CWidth.Content = "Width = " & Utils.AbsoluteTimeString(measurewidth)
						Globals.Form1.CPeriod.Content = "Period = " & Utils.AbsoluteTimeString(measureperiod)
						Globals.Form1.CFreq.Content = "Frequency = " & Utils.AbsoluteFrequencyString(measureperiod)
						If measureperiod <> 0 Then
							' Duty cycle is width over period, e.g. 30 over 120 gives 25%; the
							' format keeps at most one decimal.
							Globals.Form1.DutyCycle.Content = "Duty Cycle = " & Format((measurewidth / measureperiod) * 100, "#0.#") & "%"
						Else
							Globals.Form1.DutyCycle.Content = "Duty Cycle = n/a"
						End If

						' Recording what was drawn lets the next move skip an identical redraw.
						RefreshTickCount = index
						LastRefreshTicks = l1
						LastSampleTicks = l2
						FrameStartTicks = l3
						ScrollOffsetX = measurewidth
						ScrollOffsetY = measureperiod
						ZoomFactor = measurefrequency

					End If
				ElseIf Globals.SavedVariable.BusType(index) = 300 Then
					' Spectrum rows rebuild the overlay on every move, with no 2-pixel throttle.
					ClearInstaMeasureWave(index)
					StartDrawingInstaMeasureWave(index)
					Dim ptextBrush As Brush
					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor))
					Else
						ptextBrush = Brushes.Black
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					' Cursor x over SpectrumHScale picks the spectrum bin; the Double is converted
					' to an integer index where it is used in the array.
					Dim pixel As Double = x / Globals.SavedVariable.SpectrumHScale
					Dim sampfft As Single = Globals.SavedVariable.SpectrumOutputBuffer(index, pixel)

					Dim size As Int32 = 4
					Dim spectrumval As Single = SpectrumPointToYPixel(index, pixel)
					Dim factor As Int32 = 12
					' Four lines form a diamond of half-size 4 centred on the spectrum point at
					' the cursor.
					DrawInstaMeasureLineWave(index, x, spectrumval - size, x + size, spectrumval)
					DrawInstaMeasureLineWave(index, x + size, spectrumval, x, spectrumval + size)
					DrawInstaMeasureLineWave(index, x, spectrumval + size, x - size, spectrumval)
					DrawInstaMeasureLineWave(index, x - size, spectrumval, x, spectrumval - size)

					Dim ssampfft As String

					' The unit suffix follows DecibelMode.
					If DecibelMode Then ssampfft = "dB" Else ssampfft = "V"


					Dim q1 As Double
					Dim q2 As Single

					q1 = x
					q2 = SpectrumPointToYPixel(index, pixel)

					' Label box background is dim gray on a black analog background, white
					' otherwise; it spans x+5 to x+70 and from 25 pixels above the point to 7
					' below.
					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = Brushes.DimGray
					Else
						ptextBrush = Brushes.White
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)
					DrawInstameasureRoundedRectangleWave(index, q1 + 5, q2 - 25, q1 + 70, q2 + 7)

					' The text brush switches back to WidthColor or black; the level goes 24
					' pixels above the point and the frequency 12 above.
					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor))
					Else
						ptextBrush = Brushes.Black
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					DrawInstaMeasureTextWave(index, RxControlPanel.GetLevelStr(sampfft) & ssampfft, x + 10, SpectrumPointToYPixel(index, pixel) - 24, 12, ptextBrush)

					Dim freq As Single
					' Frequency is taken from the cursor x, not from the bin index.
					freq = GetFrequencyFromIndex(index, x)

					DrawInstaMeasureTextWave(index, RxControlPanel.GetFreqStr(freq), x + 10, SpectrumPointToYPixel(index, pixel) - 12, 12, ptextBrush)

					FinishDrawingInstaMeasureWave(index, 1, Nothing)
				ElseIf Globals.SavedVariable.BusType(index) = 100 Then
					Dim pos As Single
					Dim voltsperdiv As Single
					Dim channel As Integer

					If Globals.SavedVariable.WaveSignals(index) And 1 Then
					ElseIf Globals.SavedVariable.WaveSignals(index) And 2 Then
						pos = Globals.SavedVariable.CH2LeftPosition
						voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv2
						channel = 2
					End If

					' Large starting values make a channel not enabled in WaveSignals lose the
					' comparison.
					Dim diff1 As Int32 = 1000000
					Dim diff2 As Int32 = 1000000

					Dim y1 As Int32 = 1000000
					Dim y2 As Int32 = 1000000

					' For each enabled channel, diff is the vertical distance from the pointer to
					' that channel's max-store pixel at column x.
					If Globals.SavedVariable.WaveSignals(index) And 1 Then
						pos = Globals.SavedVariable.CH1LeftPosition
						voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv1
						channel = 1
						diff1 = Math.Abs(y - Utils.PixelGivenADCCount(Globals.ScopeMaxStore(channel, x), channel, WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv, True))
					End If
					If Globals.SavedVariable.WaveSignals(index) And 2 Then
						pos = Globals.SavedVariable.CH2LeftPosition
						voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv2
						channel = 2
						diff2 = Math.Abs(y - Utils.PixelGivenADCCount(Globals.ScopeMaxStore(channel, x), channel, WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv, True))
					End If

					' The closer channel wins; a tie, or neither channel enabled, selects channel
					' 2. The result is what a vertical drag moves.
					If diff1 < diff2 Then
						Globals.ActiveAnalogChannel = 1
						pos = Globals.SavedVariable.CH1LeftPosition
						voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv1
						channel = 1
					Else
						Globals.ActiveAnalogChannel = 2
						pos = Globals.SavedVariable.CH2LeftPosition
						voltsperdiv = Globals.SavedVariable.ScopeVoltsPerDiv2
						channel = 2
					End If

					' Full redraw only when the chosen channel changes.
					If ActiveWaveCount <> Globals.ActiveAnalogChannel Then
						DrawWaves()
						ActiveWaveCount = Globals.ActiveAnalogChannel
					End If

					' Same 2-pixel throttle as the digital path, sharing LastPaintTicks with it.
					If Math.Abs(x - LastPaintTicks) < 2 Then
						Exit Sub
					End If
					LastPaintTicks = x
					' A column whose max or min store lies outside 0..&H3FF returns before the
					' overlay is cleared, leaving the previous marker in place.
					If Globals.ScopeMaxStore(channel, x) > &H3FF Then Exit Sub
					If Globals.ScopeMaxStore(channel, x) < 0 Then Exit Sub
					If Globals.ScopeMinStore(channel, x) > &H3FF Then Exit Sub
					If Globals.ScopeMinStore(channel, x) < 0 Then Exit Sub

					' Clearing before the MeasurementsExpanded check removes an old marker even
					' when measurements are collapsed.
					ClearInstaMeasureWave(index)

					If Not Globals.SavedConfig.MeasurementsExpanded Then Exit Sub

					' The marker sits on the max value's pixel and its text shows the max value's
					' voltage.
					Dim y8a As Single = Utils.VoltsGivenADCCount(Globals.ScopeMaxStore(channel, x), channel)

					Dim y8 As Single = Utils.VoltsGivenADCCount(Globals.ScopeMinStore(channel, x), channel)

					Dim yv As Int32 = Utils.PixelGivenADCCount(Globals.ScopeMaxStore(channel, x), channel, WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv, True)
					Dim yv2 As Int32 = Utils.PixelGivenADCCount(Globals.ScopeMinStore(channel, x), channel, WaveGraphControl(index).ActualHeight, Globals.SavedVariable.NumberOfDiv, True)

					Dim maxY As Double = WaveGraphControl(index).ActualHeight

					StartDrawingInstaMeasureWave(index)

					Dim ptextBrush As Brush
					If Globals.SavedConfig.DigitalBackground = System.Drawing.Color.Black Then
						ptextBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor))
					Else
						ptextBrush = Brushes.Black
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					Dim y1a As Int32 = yv
					Dim size As Int32 = 4
					Dim factor As Int32 = 12

					Dim text As String

					If channel = 1 Then
						text = (Utils.AnalogChannelValue(y8a, 1))
					Else
						text = (Utils.AnalogChannelValue(y8a, 2))
					End If

					' At the top edge an upward triangle sits below the point with text below; at
					' the bottom an inverted triangle sits above with text above; elsewhere a
					' diamond with text just above. Text starts 8 pixels right of x.
					If y1a < 1 Then
						DrawInstaMeasureLineWave(index, x, y1a, x + size, y1a + size)
						DrawInstaMeasureLineWave(index, x + size, y1a + size, x - size, y1a + size)
						DrawInstaMeasureLineWave(index, x - size, y1a + size, x, y1a)
						DrawInstaMeasureTextWave(index, text, x + size + size, y1a + factor, factor, ptextBrush)
					ElseIf y1a >= WaveGraphControl(index).ActualHeight - 1 Then
						DrawInstaMeasureLineWave(index, x, y1a, x + size, y1a - size)
						DrawInstaMeasureLineWave(index, x + size, y1a - size, x - size, y1a - size)
						DrawInstaMeasureLineWave(index, x - size, y1a - size, x, y1a)
						DrawInstaMeasureTextWave(index, text, x + size + size, y1a - (2 * factor), factor, ptextBrush)
					Else
						DrawInstaMeasureLineWave(index, x, y1a - size, x + size, y1a)
						DrawInstaMeasureLineWave(index, x + size, y1a, x, y1a + size)
						DrawInstaMeasureLineWave(index, x, y1a + size, x - size, y1a)
						DrawInstaMeasureLineWave(index, x - size, y1a, x, y1a - size)
						DrawInstaMeasureTextWave(index, text, x + size + size, y1a - factor, factor, ptextBrush)
					End If
					FinishDrawingInstaMeasureWave(index, 1, Nothing)


					If RefreshTickCount <> index Then
						TurnDownElements = index
						DrawWaves()
					End If

					' measurewidth and measureperiod are not computed on this path, so these
					' labels show 0 and the duty cycle shows n/a.
					Globals.Form1.CWidth.Content = "Width = " & Utils.AbsoluteTimeString(measurewidth)
					Globals.Form1.CPeriod.Content = "Period = " & Utils.AbsoluteTimeString(measureperiod)
					Globals.Form1.CFreq.Content = "Frequency = " & Utils.AbsoluteFrequencyString(measureperiod)
					If measureperiod <> 0 Then
						Globals.Form1.DutyCycle.Content = "Duty Cycle = " & Format((measurewidth / measureperiod) * 100, "#0.#") & "%"
					Else
						Globals.Form1.DutyCycle.Content = "Duty Cycle = n/a"
					End If

					RefreshTickCount = index
					' l1 to l3 are stored as 0 here, so a later digital readout on the same row
					' compares against 0.
					LastRefreshTicks = l1
					LastSampleTicks = l2
					FrameStartTicks = l3
					ScrollOffsetX = measurewidth
					ScrollOffsetY = measureperiod
					ZoomFactor = measurefrequency

				ElseIf Globals.SavedVariable.BusType(index) = 202 Then
					' Rows of type 202 read per-column values from GraphValue and their pixels
					' from GraphPixel.
					ClearInstaMeasureWave(index)
					StartDrawingInstaMeasureWave(index)
					Dim ptextBrush As Brush
					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor))
					Else
						ptextBrush = Brushes.Black
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					Dim lastvalue As Double = -1.0E+12

					Dim s1 As Object

					' lastvalue is not changed in the loop, so it stops at the first column from x
					' whose value differs from -1e12, normally x itself; s1 ends at 4096 when none
					' does.
					For s1 = x To 4095
						If Globals.GraphValue(index, s1) <> lastvalue Then
							Exit For

						End If
					Next

					x = s1
					' Columns at or beyond 4095 get no label.
					If s1 >= 4095 Then
						Exit Sub
					End If

					Dim ypos As Int32 = Globals.GraphPixel(index, x)

					Dim size As Int32 = 4
					Dim factor As Int32 = 12
					DrawInstaMeasureLineWave(index, x, ypos - size, x + size, ypos)
					DrawInstaMeasureLineWave(index, x + size, ypos, x, ypos + size)
					DrawInstaMeasureLineWave(index, x, ypos + size, x - size, ypos)
					DrawInstaMeasureLineWave(index, x - size, ypos, x, ypos - size)

					Dim q1 As Double
					Dim q2 As Int32

					q1 = x
					q2 = Globals.GraphPixel(index, x)

					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = Brushes.DimGray
					Else
						ptextBrush = Brushes.White
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					If Globals.SavedConfig.AnalogBackground = System.Drawing.Color.Black Then
						ptextBrush = New SolidColorBrush(Utils.MediaColorFromDrawingColor(Globals.SavedConfig.WidthColor))
					Else
						ptextBrush = Brushes.Black
					End If

					SetBrushes(ptextBrush, ptextBrush, 1)

					' ASCII(index) = 10 shows decimal via Str, which puts a leading space before
					' positive numbers, e.g. " 255"; any other value shows hex such as 0xFF.
					If Globals.SavedVariable.ASCII(index) = 10 Then
						DrawInstaMeasureTextWave(index, Str(Globals.GraphValue(index, x)), x + (size * 2), ypos - factor, factor, ptextBrush)
					Else
						DrawInstaMeasureTextWave(index, "0x" & Hex(Globals.GraphValue(index, x)), x + (size * 2), ypos - factor, factor, ptextBrush)
					End If
					FinishDrawingInstaMeasureWave(index, 1, Nothing)
				End If
			End If 'if signal width type = digital, spectrum, flexcontrol, db
		End If
	End Sub
End Module
