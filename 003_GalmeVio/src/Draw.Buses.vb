' Draws decoded protocol elements as labelled boxes or thin markers along a bus lane, and draws a
' digital trace from run-length-coded pixel words. Each per-protocol Draw routine picks a colour
' and caption from the saved signal settings and hands them to DrawOneElementLine or
' DrawTwoElementLines. TurnDownElements marks the one wave to draw dimmed on the next pass;
' DrawOneElementLine resets it to -1 after that pass. DrawWavesSingle and DrawWavesSingleOld
' decode the same vd word format: the top nibble gives the level or kind of run and the low 12
' bits give its width in pixels.
Imports ScrollBar = System.Windows.Controls.Primitives.ScrollBar
Imports System.Windows.Media.Animation
Imports System.Printing
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Documents.Serialization
Imports System.Globalization.CultureInfo
Imports ActiproSoftware.Docking
Imports System.Environment
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports PresentationControl = System.Windows.Controls.ContentControl
Imports Timer = System.Timers.Timer
Imports System.Xml.Serialization
Partial Module Draw



#Region "This section draws and highlights the decoded Buses and Elements of lines"

	''' <summary>
	''' Draws every element of DecodeList(Wave, 0) that overlaps the visible window, as a box or,
	''' when two pixels wide or less, as a single line. Color1 is used where an element carries no
	''' colour of its own. Name1 is stored as the bus caption.
	''' </summary>
	Public Sub DrawOneElementLine(Wave As Integer, Color1 As System.Drawing.Color, Name1 As String)
		Dim VLine As Double, StartElement, EndElement, ClearElementsUpToScreenPixel, ElementType, ScreenWidth As Double
		Dim myOpacity As Single
		Dim e As Element

		' VLine is the pixel height of one lane: the control's height divided by the number of
		' lanes shown for this wave.
		VLine = WaveGraphControl(Wave).ActualHeight / WavelineHeight(Wave)
		ScreenWidth = WaveGraphControl(Wave).ActualWidth()
		SavedVariable.BusSignalName(Wave, 0) = Name1

		' Dimmed pass: the glare brush gets no stops and the element brush is a flat fill of
		' Color1 at 0.2 opacity. Both are frozen so they cannot be changed after this point.
		If TurnDownElements = Wave Then
			myGlareHorizontalGradient = New LinearGradientBrush
			myGlareHorizontalGradient.StartPoint = New Point(0.5, 0.0)
			myGlareHorizontalGradient.EndPoint = New Point(0.5, 1.0)
			myGlareHorizontalGradient.GradientStops.Clear()
			myGlareHorizontalGradient.Freeze()

			myElementHorizontalGradient = New LinearGradientBrush
			myElementHorizontalGradient.StartPoint = New Point(0.0, 0.5)
			myElementHorizontalGradient.EndPoint = New Point(1.0, 0.5)
			myElementHorizontalGradient.GradientStops.Clear()
			myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 0.0))
			myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 1.0))
			myElementHorizontalGradient.Opacity = 0.2
			myElementHorizontalGradient.Freeze()
		Else

			' Normal pass: a vertical glare with dark bands at the top and bottom and two narrow
			' white highlights, at 0.4 and 0.72 of the lane height.
			myGlareHorizontalGradient = New LinearGradientBrush
			myGlareHorizontalGradient.StartPoint = New Point(0.5, 0.0)
			myGlareHorizontalGradient.EndPoint = New Point(0.5, 1.0)
			myGlareHorizontalGradient.GradientStops.Clear()

			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.0))
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.05))
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, 0.3))
			If MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
				myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.4))
			Else
				myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.4))
			End If
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, 0.5))
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, 0.7))
			If MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
				myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.72))
			Else
				myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.72))
			End If
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Transparent, 0.74))
			myGlareHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.95))
			myGlareHorizontalGradient.Freeze()

			' Horizontal fill that runs from Color1 at both ends to a background-matched middle
			' (black or white), so the middle of each box fades into the canvas.
			myElementHorizontalGradient = New LinearGradientBrush
			myElementHorizontalGradient.StartPoint = New Point(0.0, 0.5)
			myElementHorizontalGradient.EndPoint = New Point(1.0, 0.5)
			myElementHorizontalGradient.GradientStops.Clear()
			myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 0.0))
			If MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
				myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.Black, 0.5))
			Else
				myElementHorizontalGradient.GradientStops.Add(New GradientStop(Colors.White, 0.5))
			End If
			myElementHorizontalGradient.GradientStops.Add(New GradientStop(MediaColorFromDrawingColor(Color1), 1.0))
			myElementHorizontalGradient.Freeze()
		End If

		' Pixel up to which the lane is already filled. Any element that ends before it is
		' skipped, so elements never overdraw each other.
		ClearElementsUpToScreenPixel = 0
		' The early Exit For below relies on DecodeList being in ascending sample order.
		For Each e In DecodeList(Wave, 0)
			' Elements that end before the first visible sample are skipped without conversion.
			If e.EndSample >= SavedVariable.TStartingSample Then
				StartElement = PixelGivenSample(e.StartSample)
				EndElement = PixelGivenSample(e.EndSample)
				ElementType = EndElement - StartElement
				' Example: a marker drawn at pixels 10 to 11 sets the limit to 12. A following
				' element spanning 8 to 11 is then dropped, while one spanning 11 to 30 is drawn.
				If EndElement >= ClearElementsUpToScreenPixel Then
					' Once an element starts past the right edge, all later ones do too, so the
					' loop stops.
					If StartElement <= ScreenWidth Then

						If EndElement - StartElement <= 2 Then
							' AliceBlue works as the "no colour of its own" value, and such
							' elements fall back to the bus colour Color1.
							If e.RGB <> System.Drawing.Color.AliceBlue Then
								DrawElementLine(StartElement, 0, e.RGB, VLine)
							Else
								DrawElementLine(StartElement, 0, Color1, VLine)
							End If
							ClearElementsUpToScreenPixel = EndElement + 1
						Else
							' Elements on the wave being dimmed are drawn at 0.2 opacity; all
							' others are drawn fully opaque.
							If TurnDownElements = Wave Then
								myOpacity = 0.2
							Else
								myOpacity = 1
							End If
							If e.RGB <> System.Drawing.Color.AliceBlue Then
								DrawElement(StartElement, EndElement, 0, e.RGB, myOpacity, e.Label, VLine)
							Else
								DrawElement(StartElement, EndElement, 0, Color1, myOpacity, e.Label, VLine)
							End If
							ClearElementsUpToScreenPixel = EndElement + 1
						End If

					Else
						Exit For
					End If
				End If
			End If
		Next

		' After a dimmed pass, the caption is drawn on top at full opacity from pixel 0 with
		' automatic width. The flag is then cleared, so dimming lasts for one redraw only.
		If TurnDownElements = Wave Then
			DrawElement(0, AUTO_SIZE, 0, Color1, 1, Name1, VLine)
			TurnDownElements = -1
		End If
	End Sub


	''' <summary>
	''' Two-line buses pass the colour and on-screen name of each of their two configured signals.
	''' </summary>
	Public Sub DrawSPI(Wave As Integer)
		DrawTwoElementLines(Wave, SavedVariable.SigColor(SavedVariable.MOSISignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.MOSISignal(Wave)), SavedVariable.SigColor(SavedVariable.MISOSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.MISOSignal(Wave)))
	End Sub

	Public Sub DrawSDIO(Wave As Integer)
		DrawTwoElementLines(Wave, SavedVariable.SigColor(SavedVariable.SDIO_CMDsignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.SDIO_CMDsignal(Wave)), SavedVariable.SigColor(SavedVariable.SDIO_DAT0signal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.SDIO_DAT0signal(Wave)))
	End Sub

	Public Sub DrawASYNC(Wave As Integer)
		DrawTwoElementLines(Wave, SavedVariable.SigColor(SavedVariable.TxAsyncSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.TxAsyncSignal(Wave)), SavedVariable.SigColor(SavedVariable.RxAsyncSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.RxAsyncSignal(Wave)))
	End Sub

	Public Sub DrawI2C(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.SDASignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.SDASignal(Wave)))
	End Sub

	''' <summary>
	''' PS/2 uses the data signal's colour for both lines, with fixed captions in place of signal
	''' names.
	''' </summary>
	Public Sub DrawPS2(Wave As Integer)
		DrawTwoElementLines(Wave, SavedVariable.SigColor(SavedVariable.PS2DataSignal(Wave)), "Host", SavedVariable.SigColor(SavedVariable.PS2DataSignal(Wave)), "Device")
	End Sub

	Public Sub DrawUSB(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.DPlusSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.DPlusSignal(Wave)))
	End Sub

	Public Sub DrawCAN(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.CanSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.CanSignal(Wave)))
	End Sub

	Public Sub DrawI2S(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.I2SDataSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.I2SDataSignal(Wave)))
	End Sub

	Public Sub DrawSerial(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.SerialChannel(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.SerialChannel(Wave)))
	End Sub

	''' <summary>
	''' The parallel bus takes its colour from the clock signal and uses the fixed caption "Bus".
	''' </summary>
	Public Sub DrawParallel(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.ClockSignals(Wave)), "Bus")
	End Sub

	Public Sub DrawSM(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.DataSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.DataSignal(Wave)))
	End Sub

	Public Sub DrawOneWire(Wave As Integer)
		DrawOneElementLine(Wave, SavedVariable.SigColor(SavedVariable.OneWireSignal(Wave)), SavedVariable.SignalNameOnScreen(SavedVariable.OneWireSignal(Wave)))
	End Sub


	''' <summary>
	''' Custom and search lanes always use cyan; the custom caption is the wave's CustomParameters
	''' text.
	''' </summary>
	Public Sub DrawCustom(Wave As Integer)
		Dim Color1 As System.Drawing.Color
		Color1 = System.Drawing.Color.Cyan
		DrawOneElementLine(Wave, Color1, SavedVariable.CustomParameters(Wave))
	End Sub

	Public Sub DrawSearch(Wave As Integer)
		Dim Color1 As System.Drawing.Color
		Dim SearchName As String
		Color1 = System.Drawing.Color.Cyan
		' The caption shows the element count, e.g. 5 decoded elements give " 5 found".
		SearchName = " " & DecodeList(Wave, 0).Count & " found"
		DrawOneElementLine(Wave, Color1, SearchName)
	End Sub

	'spectrum draw


	Public Sub DrawWavesSingle(ByRef T As Integer, ByRef signal As Integer, ByVal VLine As Integer)
		' Builds one StreamGeometry for the trace of signal in lane VLine of wave T and adds it as
		' a Path. Screen y grows downward, so LowValue (the smaller y, near the top of the lane)
		' is where the high level is drawn, and HighValue is where the low level is drawn.
		Dim oldX As Integer, newX As Integer
		Dim oldY As Integer


		Dim sg As StreamGeometry = New StreamGeometry()
		Dim MyCon As StreamGeometryContext
		Dim myColor As Color
		Dim mySolidColorBrush As SolidColorBrush
		Dim myOffset As Single
		Dim mySmallOffset As Double
		Dim HLine As Double
		Dim LowValue As Integer, HighValue As Integer
		Dim HVLine As Double
		Dim Index As Integer
		Dim JumpValue As Integer
		Dim DeltaValue As Integer
		Dim myPen As Pen
		Dim n As Integer

		MyCon = sg.Open
		' HVLine is the top pixel of the lane, where VLine counts from 1. With a height of 400 and
		' 8 lanes, lane 3 starts at y = 2 * 400 / 8 = 100 and is 50 pixels tall.
		HVLine = ((VLine - 1) * WaveGraphControl(T).ActualHeight) / WavelineHeight(T)

		HLine = WaveGraphControl(T).ActualHeight / WavelineHeight(T)
		'vertical offset
		mySmallOffset = HLine * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE

		' The margin keeps both levels inside the lane. With the numbers above, LowValue = 100 +
		' margin and HighValue = 150 - margin.
		LowValue = HVLine + mySmallOffset
		HighValue = HLine - mySmallOffset + HVLine

		myColor = Nothing
		' A black trace on a black background would vanish, so it is drawn in white.
		If MediaColorFromDrawingColor(SavedVariable.SigColor(signal)) = Colors.Black And MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
			myColor = Colors.White
		Else
			myColor = MediaColorFromDrawingColor(SavedVariable.SigColor(signal))
		End If

		' A signal for which isSignalPossible is false is still drawn, but in a transparent
		' colour.
		If Not isSignalPossible(signal) Then
			myColor = Colors.Transparent
		End If

		mySolidColorBrush = New SolidColorBrush(myColor)
		myPen = New Pen(mySolidColorBrush, WAVE_DRAW_WIDTH)
		myPen.EndLineCap = PenLineCap.Square
		myPen.LineJoin = PenLineJoin.Miter
		myPen.StartLineCap = PenLineCap.Square
		myPen.DashStyle = DashStyles.Solid
		myPen.Freeze()

		' Every point is shifted up and left by half the stroke width.
		myOffset = -(WAVE_DRAW_WIDTH / 2)

		'assume low
		JumpValue = 1
		' Drawing starts at x = 1.
		oldX = JumpValue

		' The starting level comes from the first word: &H1000 means high and 0 means low. For a
		' &H3000 gap it is taken from the second word. Anything else starts low.
		If (vd(signal, 0) And &HF000) = &H1000 Then
			oldY = LowValue
		ElseIf (vd(signal, 0) And &HF000) = 0 Then
			oldY = HighValue
		ElseIf (vd(signal, 0) And &HF000) = &H3000 Then
			If (vd(signal, 1) And &HF000) = &H1000 Then
				oldY = LowValue
			Else
				oldY = HighValue
			End If
		Else
			oldY = HighValue
		End If

		' The figure starts at the origin, and the unstroked LineTo moves the pen to the starting
		' level without leaving a visible segment.
		MyCon.BeginFigure(New Point(0, 0), False, False)
		MyCon.LineTo(New Point(myOffset, oldY + myOffset), False, False)

		newX = JumpValue
		n = LowValue
		Dim dUBound As Integer
		dUBound = WaveGraphControl(T).ActualWidth
		' There is at most one word per pixel of width. A word of 0 ends the data, and the loop
		' also stops once x reaches the right edge.
		For Index = 0 To dUBound
			Dim myint_sample As Integer
			myint_sample = vd(signal, Index)
			' The low 12 bits give the run width in pixels, e.g. &H1005 is a high run 5 pixels
			' wide.
			DeltaValue = (myint_sample And &HFFF)
			If myint_sample = 0 Then Exit For

			' Steady level run: a vertical edge to the level at oldX, then a horizontal stretch to
			' oldX plus the width, clamped to the right edge.
			If (myint_sample And &HF000) = &H1000 Then ' stable high
				MyCon.LineTo(New Point(oldX + myOffset, LowValue + myOffset), True, True) ' vertical
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				MyCon.LineTo(New Point(newX + myOffset, LowValue + myOffset), True, True) ' horizontal
				oldX = newX
				oldY = LowValue
			ElseIf (myint_sample And &HF000) = 0 Then
				MyCon.LineTo(New Point(oldX + myOffset, HighValue + myOffset), True, True) ' vertical
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				MyCon.LineTo(New Point(newX + myOffset, HighValue + myOffset), True, True) ' horizontal
				oldX = newX
				oldY = HighValue
			ElseIf (myint_sample And &HF000) = &H2000 Then
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound

				If DeltaValue >= 1 Then
					MyCon.LineTo(New Point(oldX + myOffset, HighValue + myOffset), True, True)  ' vertical
					' For a one-pixel burst, the pen draws a single down-up spike at oldX, then
					' moves unstroked to the end of the run.
					If DeltaValue = 1 Then ' for 1 pixel transition only
						MyCon.LineTo(New Point(oldX + myOffset, LowValue + myOffset), True, True)
						MyCon.LineTo(New Point(oldX + myOffset, HighValue + myOffset), True, True)
						MyCon.LineTo(New Point(newX - 1 + myOffset, HighValue + myOffset), False, True)
					Else
						' For a run narrower than the lane's pixel height, one up-down pulse is
						' drawn per pixel. Wider runs are filled instead with one horizontal
						' stroke per pixel row, between each of which the pen moves back
						' unstroked.
						If DeltaValue < (HighValue - LowValue) Then
							For Index2 As Integer = oldX To newX - 1
								MyCon.LineTo(New Point(Index2 + myOffset, LowValue + myOffset), True, True)
								MyCon.LineTo(New Point(Index2 + 1 + myOffset, LowValue + myOffset), True, True)
								MyCon.LineTo(New Point(Index2 + 1 + myOffset, HighValue + myOffset), True, True)
							Next
						Else
							For Index3 As Integer = HighValue To LowValue Step -1
								MyCon.LineTo(New Point(newX - 1 + myOffset, Index3 + myOffset), True, True)
								MyCon.LineTo(New Point(oldX + myOffset, Index3 - 1 + myOffset), False, True)
							Next Index3
							MyCon.LineTo(New Point(newX - 1 + myOffset, HighValue + myOffset), False, True)
						End If
					End If
				End If

				' The level after a burst is read from the next word: a following 0 word leaves
				' the trace low, and anything else leaves it high.
				If (vd(signal, Index + 1) And &HF000) = 0 Then
					MyCon.LineTo(New Point(newX - 1 + myOffset, HighValue + myOffset), True, True)
					oldY = HighValue
				Else
					MyCon.LineTo(New Point(newX - 1 + myOffset, LowValue + myOffset), True, True)
					oldY = LowValue
				End If

				oldX = newX
			ElseIf (myint_sample And &HF000) = &H3000 Then
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				' no change in oldy
				MyCon.LineTo(New Point(newX + myOffset, oldY + myOffset), False, True)
				oldX = newX
			End If
			If oldX >= dUBound Then Exit For
		Next Index

		' The geometry is closed and frozen before it is attached, so it cannot be changed
		' afterwards.
		MyCon.Close()
		sg.Freeze()

		Dim myPath As New Shapes.Path
		myPath.Stroke = mySolidColorBrush
		myPath.StrokeThickness = WAVE_DRAW_WIDTH
		myPath.SnapsToDevicePixels = True
		myPath.StrokeLineJoin = PenLineJoin.Miter
		myPath.StrokeEndLineCap = PenLineCap.Square
		myPath.StrokeStartLineCap = PenLineCap.Square
		myPath.Data = sg

		WaveGraphControl(T).SnapsToDevicePixels = True
		' Each call adds a new Path child to the wave's canvas.
		WaveGraphControl(T).Children.Add(myPath)

	End Sub

	''' <summary>
	''' Decodes the same word format as DrawWavesSingle, but through the fast line and rectangle
	''' helpers. The brushes are set once beforehand with SetFastBrushes.
	''' </summary>
	Public Sub DrawWavesSingleOld(ByRef T As Integer, ByRef signal As Integer, ByVal VLine As Integer)
		Dim MyColor As Color
		Dim oldX As Integer, newX As Integer
		Dim oldY As Integer


		Dim mySmallOffset As Double
		Dim HLine As Double
		Dim LowValue As Integer, HighValue As Integer
		Dim HVLine As Double
		Dim Index As Integer
		Dim JumpValue As Integer
		Dim DeltaValue As Integer
		Dim n As Integer

		HVLine = ((VLine - 1) * WaveGraphControl(T).ActualHeight) / WavelineHeight(T)

		HLine = WaveGraphControl(T).ActualHeight / WavelineHeight(T)
		'vertical offset
		mySmallOffset = HLine * WAVELINE_INSIDE_WAVE_HORIZONTAL_MARGIN_PERCENTAGE

		LowValue = HVLine + mySmallOffset
		HighValue = HLine - mySmallOffset + HVLine

		MyColor = Nothing
		If MediaColorFromDrawingColor(SavedVariable.SigColor(signal)) = Colors.Black And MediaColorFromDrawingColor(SavedConfig.DigitalBackground) = Colors.Black Then
			MyColor = Colors.White
		Else
			MyColor = MediaColorFromDrawingColor(SavedVariable.SigColor(signal))
		End If

		SetFastBrushes(MyColor, MyColor, WAVE_DRAW_WIDTH)

		'assume low
		JumpValue = 0
		oldX = JumpValue

		If (vd(signal, 0) And &HF000) = &H1000 Then
			oldY = LowValue
		ElseIf (vd(signal, 0) And &HF000) = 0 Then
			oldY = HighValue
		ElseIf (vd(signal, 0) And &HF000) = &H3000 Then
			If (vd(signal, 1) And &HF000) = &H1000 Then
				oldY = LowValue
			Else
				oldY = HighValue
			End If
		Else
			oldY = HighValue
		End If

		newX = JumpValue
		n = LowValue
		Dim dUBound As Integer
		' The right limit here is the width minus one, x starts at 0, and every point is drawn one
		' pixel to the left (x - 1).
		dUBound = WaveGraphControl(T).ActualWidth - 1
		For Index = 0 To dUBound
			Dim myint_sample As Integer
			myint_sample = vd(signal, Index)
			DeltaValue = (myint_sample And &HFFF)
			If myint_sample = 0 Then Exit For

			If (myint_sample And &HF000) = &H1000 Then
				' For a level run, the vertical edge joins the previous level oldY to the new one
				' before the horizontal stretch is drawn.
				DrawFastLineWave(T, oldX - 1, oldY, oldX - 1, LowValue) ' vertical
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				DrawFastLineWave(T, oldX - 1, LowValue, newX - 1, LowValue) ' horizontal
				oldX = newX
				oldY = LowValue
			ElseIf (myint_sample And &HF000) = 0 Then
				DrawFastLineWave(T, oldX - 1, oldY, oldX - 1, HighValue) ' vertical
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				DrawFastLineWave(T, oldX - 1, HighValue, newX - 1, HighValue) ' horizontal
				oldX = newX
				oldY = HighValue
			ElseIf (myint_sample And &HF000) = &H2000 Then
				' A &H2000 burst is drawn as a rectangle spanning the full lane height over its
				' width, and the trace is left at the high level.
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				DrawFastRectangleWave(T, oldX + 1 - 1, HighValue, newX - 1, LowValue)
				oldX = newX
				oldY = LowValue
			ElseIf (myint_sample And &HF000) = &H3000 Then
				newX = oldX + (myint_sample And &HFFF)
				If newX > dUBound Then newX = dUBound
				' no change in oldy
				oldX = newX
			End If
			If oldX >= dUBound Then Exit For
		Next Index

	End Sub


	''' <summary>
	''' Draws a short white tick at column X, near the top of wave T, with a small rectangle 10 to
	''' 20 pixels to its right.
	''' </summary>
	Public Sub DrawMarchingLine(ByRef T As Integer, X As Integer)
		' StartDrawingWave must come first and FinishDrawingWave last, and the brushes are set
		' before any shape is drawn.
		StartDrawingWave(T)
		SetBrushes(Brushes.White, Brushes.Transparent, 1)
		DrawLineWave(T, X, 1, X, 10)
		DrawRectangleWave(T, X + 10, 1, X + 20, 10)
		FinishDrawingWave(T, 1, Nothing)
	End Sub


#End Region


End Module
