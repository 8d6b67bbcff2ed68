' Builds vector and bitmap drawings and places them as images inside wave graph controls or other
' element collections. A Start routine opens a DrawingVisual's context in Globaldv/Globaldc and
' sets a transparent pen. Draw calls then render onto Globaldc using the pen and fill brush
' installed by the SetBrushes family. A Finish routine closes the context, wraps the drawing in a
' frozen image, and either replaces or adds to the target's children. The Fast variants either
' route to these WPF methods, when WPFInsteadofGDI is set, or draw through System.Drawing on
' Globalg and copy the finished bitmap's pixels into a WriteableBitmap.
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports System.Windows.Media

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Partial Module Draw
  ''' <summary>
  ''' Draws on Instadc rather than Globaldc, so it needs no Start/Finish pair around it. The wave
  ''' argument is not used here.
  ''' </summary>
  Public Sub DrawInstaMeasureLineWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
    Instadc.DrawLine(GlobalPen, New System.Windows.Point(x1, y1), New System.Windows.Point(x2, y2))
  End Sub
  ''' <summary>
  ''' Text is laid out left to right with a fixed en-us culture and one typeface. Only the size and
  ''' brush come from the caller.
  ''' </summary>
  Public Sub DrawInstaMeasureTextWave(wave As Integer, str As String, x As Integer, y As Integer, size As Integer, br As System.Windows.Media.Brush)
    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    Instadc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub
  ''' <summary>
  ''' Swapping the corners lets callers pass them in any order. For example, (30,5)-(10,25) becomes
  ''' the rectangle at (10,5) with size 20x20, which keeps the Size from going negative.
  ''' </summary>
  Public Sub DrawInstameasureRectangleWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
    Dim tmp As Integer
    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If

    Instadc.DrawRectangle(GlobalFillBrush, GlobalPen, New Rect(New System.Windows.Point(x1, y1), New System.Windows.Size(x2 - x1, y2 - y1)))

  End Sub
  ''' <summary>
  ''' Same corner normalisation as the plain rectangle, drawn on Instadc with a fixed corner radius
  ''' of 10 on both axes.
  ''' </summary>
  Public Sub DrawInstameasureRoundedRectangleWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
    Dim tmp As Integer
    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If

    Instadc.DrawRoundedRectangle(GlobalFillBrush, GlobalPen, New Rect(New System.Windows.Point(x1, y1), New System.Windows.Size(x2 - x1, y2 - y1)), 10, 10)

  End Sub


  ''' <summary>
  ''' Must run before any Globaldc-based wave drawing, because the Finish routines close the context
  ''' and set Globaldc to Nothing.
  ''' </summary>
  Public Sub StartDrawingWave(wave As Integer)
    Globaldv = New System.Windows.Media.DrawingVisual
    Globaldc = Globaldv.RenderOpen()

    ' Leaves the pen transparent. Callers must call SetBrushes again before drawing visible
    ' shapes.
    SetBrushes(System.Windows.Media.Brushes.Transparent, System.Windows.Media.Brushes.Transparent, 1)
    ' This invisible line puts the origin inside the drawing's bounds. The DrawingImage built at
    ' finish time then keeps coordinates relative to (0,0) instead of shifting to the top-left of
    ' the first visible shape.
    DrawLineWave(wave, 0, 0, 0, 10)


  End Sub

  ''' <summary>
  ''' Replaces whatever the wave's graph control shows with the finished drawing, whereas
  ''' FinishDrawingWaveLeave layers on top of it.
  ''' </summary>
  Public Sub FinishDrawingWave(wave As Integer, opacity As Double, effect As Effect)
    Globaldc.Close()
    Dim image_check As New DrawingImage(Globaldv.Drawing)
    ' Freezing makes the image immutable before it is assigned as an Image source.
    image_check.Freeze()
    Dim WaveImage As New System.Windows.Controls.Image()
    ' No stretch and top-left alignment keep drawing units equal to layout units, so the drawn
    ' coordinates land where they were computed.
    WaveImage.Stretch = System.Windows.Media.Stretch.None
    WaveImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
    WaveImage.VerticalAlignment = System.Windows.VerticalAlignment.Top
    WaveImage.Opacity = opacity
    WaveImage.ClipToBounds = False
    WaveImage.Effect = effect
    WaveImage.Margin = New Thickness(2, 2, 2, 2)
    WaveImage.SnapsToDevicePixels = True
    WaveImage.Source = image_check
    image_check = Nothing
    Globaldc = Nothing
    Globaldv = Nothing

    ' Clearing first means only the newest image is shown. Without it, each redraw would stack
    ' another image.
    WaveGraphControl(wave).Children.Clear()


    WaveGraphControl(wave).SnapsToDevicePixels = True
    WaveGraphControl(wave).Children.Add(WaveImage)
    WaveImage = Nothing

  End Sub
  Public Sub MakeVisualTheBackground(wave As Integer)

  End Sub


  ''' <summary>
  ''' Adds the new image on top of existing children without clearing them, so successive drawings
  ''' accumulate as layers.
  ''' </summary>
  Public Sub FinishDrawingWaveLeave(wave As Integer, opacity As Double, effect As Effect)
    Globaldc.Close()
    Dim image_check As New DrawingImage(Globaldv.Drawing)
    image_check.Freeze()
    Dim WaveImage As New System.Windows.Controls.Image()
    WaveImage.Opacity = opacity
    WaveImage.SnapsToDevicePixels = True
    WaveImage.Effect = effect
    WaveImage.Source = image_check
    image_check = Nothing
    Globaldc = Nothing
    Globaldv = Nothing

    WaveGraphControl(wave).SnapsToDevicePixels = True
    WaveGraphControl(wave).Children.Add(WaveImage)
    WaveImage = Nothing

  End Sub

  ''' <summary>
  ''' Draws onto the open Globaldc at the given top-left point, without any bounds checks.
  ''' </summary>
  Public Sub DrawTextWave(wave As Integer, str As String, x As Integer, y As Integer, size As Integer, br As System.Windows.Media.Brush)

    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    Globaldc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub
  Public Sub DrawLineWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)

    Globaldc.DrawLine(GlobalPen, New System.Windows.Point(x1, y1), New System.Windows.Point(x2, y2))
  End Sub

  Public Sub SetGlowEffect()

  End Sub
  Public Sub ResetGlowEffect()
    Globaldc.Pop()
  End Sub
  ''' <summary>
  ''' Normalises the corners like the Insta version, but draws into the open Globaldc with the
  ''' current fill brush and pen.
  ''' </summary>
  Public Sub DrawRectangleWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
    Dim tmp As Integer
    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If
    Globaldc.DrawRectangle(GlobalFillBrush, GlobalPen, New Rect(New System.Windows.Point(x1, y1), New System.Windows.Size(x2 - x1, y2 - y1)))
  End Sub
  ''' <summary>
  ''' Non-wave counterpart of StartDrawingWave. The transparent 1,1 line anchors the bounds at the
  ''' origin, and the pen width is WAVE_DRAW_WIDTH rather than 1.
  ''' </summary>
  Public Sub StartDrawing()
    Globaldv = New DrawingVisual
    Globaldc = Globaldv.RenderOpen()

    SetBrushes(System.Windows.Media.Brushes.Transparent, System.Windows.Media.Brushes.Transparent, WAVE_DRAW_WIDTH)
    DrawLine(0, 0, 1, 1)

  End Sub
  ''' <summary>
  ''' obj is late bound and must expose Add. Unlike FinishDrawing, it keeps existing contents and
  ''' stacks the new image over them.
  ''' </summary>
  Public Sub FinishDrawingLeave(obj As Object, opacity As Double, effect As Effect)
    Globaldc.Close()
    Dim image_check As New DrawingImage(Globaldv.Drawing)
    image_check.Freeze()
    Dim WaveImage As New System.Windows.Controls.Image
    WaveImage.Name = "booda"
    WaveImage.Opacity = opacity
    WaveImage.Source = image_check
    WaveImage.Effect = effect
    WaveImage.Margin = New Thickness(0, 0, 0, 0)
    WaveImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
    WaveImage.VerticalAlignment = System.Windows.VerticalAlignment.Top
    image_check = Nothing
    Globaldc = Nothing
    Globaldv = Nothing
    ' Keeps this overlay from taking mouse input away from elements beneath it.
    WaveImage.IsHitTestVisible = False
    obj.Add(WaveImage)
  End Sub


  ''' <summary>
  ''' obj must expose a Clear method. It is resolved at run time.
  ''' </summary>
  Public Sub ClearDrawing(obj As Object)
    obj.Clear()

  End Sub
  ''' <summary>
  ''' Closes the current drawing and makes it the sole content of obj, which must expose both Clear
  ''' and Add.
  ''' </summary>
  Public Sub FinishDrawing(obj As Object, opacity As Double, effect As Effect)

    Globaldc.Close()
    Dim image_check As New DrawingImage(Globaldv.Drawing)
    image_check.Freeze()
    Dim WaveImage As New System.Windows.Controls.Image
    WaveImage.Name = "booda"
    WaveImage.Opacity = opacity
    WaveImage.Source = image_check
    WaveImage.Effect = effect
    WaveImage.Margin = New Thickness(0, 0, 0, 0)
    WaveImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
    WaveImage.VerticalAlignment = System.Windows.VerticalAlignment.Top
    image_check = Nothing
    Globaldc = Nothing
    Globaldv = Nothing
    obj.Clear()
    obj.Add(WaveImage)
    WaveImage = Nothing

  End Sub

  ''' <summary>
  ''' Text is skipped entirely, not clipped, when either coordinate is negative.
  ''' </summary>
  Public Sub DrawText(str As String, x As Single, y As Single, size As Integer, br As System.Windows.Media.Brush, FWeight As System.Windows.FontWeight)


    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    ' The FormattedText is already built at this point, but nothing is drawn for a start left of
    ' or above the origin.
    If x < 0.0 Then Exit Sub
    If y < 0.0 Then Exit Sub
    myFormattedText1.SetFontWeight(FWeight)
    Globaldc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub
  ''' <summary>
  ''' Measures text with the same culture and typeface as the drawing routines, so the result
  ''' matches what DrawText will occupy.
  ''' </summary>
  Public Function GetTextWidth(str As String, size As Integer, br As System.Windows.Media.Brush) As Integer

    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    ' Assigning the Double width to Integer rounds to the nearest whole number, with halves going
    ' to even. For example, 42.6 becomes 43 and 42.5 becomes 42.
    Dim width As Integer = myFormattedText1.Width
    Return width
  End Function

  ''' <summary>
  ''' Centres one line of text between xstart and xend, limited to the visible width of PaintGrid.
  ''' MaxHeight is not read.
  ''' </summary>
  Public Sub DrawTextCentered(str As String, xstart As Single, xend As Single, y As Single, size As Integer, br As System.Windows.Media.Brush, MaxHeight As Single)
    If xstart < 0.0 And xend < 0.0 Then Exit Sub


    ' The right end is cut at the grid's current actual width, so text centred on a span running
    ' off-screen is centred on its visible part.
    Dim ScreenWidth As Single = Form1.PaintGrid.ActualWidth
    If xend > ScreenWidth Then
      xend = ScreenWidth
    End If
    ' This check runs before negative starts are clamped to 0, so it measures the full requested
    ' span.
    If xend - xstart < 5.0 Then
      Exit Sub
    End If

    If str = vbNullString Then
      Exit Sub
    End If
    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    ' After clamping, a span from -50 to 30 is treated as 0 to 30.
    If xstart < 0 Then xstart = 0
    If xend < 0 Then xend = 0


    ' Limiting the layout width to the span, combined with MaxLineCount 1 below, keeps the text
    ' within a single line no wider than the span.
    If myFormattedText1.Width > xend - xstart Then
      myFormattedText1.MaxTextWidth = xend - xstart
    End If


    If myFormattedText1.Width > xend - xstart Then
      myFormattedText1.Trimming = TextTrimming.None
    Else

      myFormattedText1.Trimming = TextTrimming.None
    End If

    myFormattedText1.MaxLineCount = 1
    ' Centre minus half the width. For xstart 100, xend 300 and a 60-wide text, x = 200 - 30 =
    ' 170.
    Dim x As Double = ((xend + xstart) / 2.0) - (myFormattedText1.Width / 2.0)
    If y < 0.0 Then Exit Sub
    If x < 0.0 Then Exit Sub

    Globaldc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub


  ''' <summary>
  ''' Same centring as DrawTextCentered, except text wider than the span is not shortened but
  ''' skipped.
  ''' </summary>
  Public Sub DrawTextCenteredNoTruncate(str As String, xstart As Single, xend As Single, y As Single, size As Integer, br As System.Windows.Media.Brush, MaxHeight As Single)
    If xstart < 0.0 And xend < 0.0 Then Exit Sub


    Dim ScreenWidth As Single = Form1.PaintGrid.ActualWidth
    If xend > ScreenWidth Then
      xend = ScreenWidth
    End If
    If xend - xstart < 5.0 Then
      Exit Sub
    End If

    If str = vbNullString Then
      Exit Sub
    End If
    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)

    If xstart < 0 Then xstart = 0
    If xend < 0 Then xend = 0


    ' Text that does not fit is dropped, so a label is shown whole or not at all.
    If myFormattedText1.Width > xend - xstart Then
      Exit Sub
    End If


    If myFormattedText1.Width > xend - xstart Then
      myFormattedText1.Trimming = TextTrimming.None
    Else

      myFormattedText1.Trimming = TextTrimming.None
    End If

    myFormattedText1.MaxLineCount = 1
    Dim x As Double = ((xend + xstart) / 2.0) - (myFormattedText1.Width / 2.0)
    If y < 0.0 Then Exit Sub
    If x < 0.0 Then Exit Sub

    Globaldc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub
  ''' <summary>
  ''' Unlike DrawTextCentered, it neither limits xend to the grid width nor clamps negative ends,
  ''' and it draws at any y. Only a negative computed x stops it. The weight is applied just before
  ''' drawing.
  ''' </summary>
  Public Sub DrawTextCenteredWeight(str As String, xstart As Single, xend As Single, y As Single, size As Integer, br As System.Windows.Media.Brush, MaxHeight As Single, FWeight As System.Windows.FontWeight)
    If xstart < 0.0 And xend < 0.0 Then Exit Sub


    Dim ScreenWidth As Single = Form1.PaintGrid.ActualWidth
    If xend - xstart < 5.0 Then
      Exit Sub
    End If

    If str = vbNullString Then
      Exit Sub
    End If
    Dim myFormattedText1 = New System.Windows.Media.FormattedText(str,
                                                                      System.Globalization.CultureInfo.GetCultureInfo("en-us"),
                                                                      System.Windows.FlowDirection.LeftToRight,
                                                                      New System.Windows.Media.Typeface("Segoe UI"),
                                                                      size, br)


    If myFormattedText1.Width > xend - xstart Then
      myFormattedText1.MaxTextWidth = xend - xstart
    End If


    If myFormattedText1.Width > xend - xstart Then
      myFormattedText1.Trimming = TextTrimming.None
    Else

      myFormattedText1.Trimming = TextTrimming.None
    End If

    myFormattedText1.MaxLineCount = 1
    Dim x As Double = ((xend + xstart) / 2.0) - (myFormattedText1.Width / 2.0)
    If x < 0.0 Then Exit Sub

    myFormattedText1.SetFontWeight(FWeight)
    Globaldc.DrawText(myFormattedText1, New System.Windows.Point(x, y))
  End Sub
  ''' <summary>
  ''' Each negative coordinate is clamped to 0 independently, which can change the slope. For
  ''' example, (-10,5)-(10,15) is drawn as (0,5)-(10,15).
  ''' </summary>
  Public Sub DrawLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single)
    If x1 < 0.0 Then x1 = 0.0
    If x2 < 0.0 Then x2 = 0.0
    If y1 < 0.0 Then y1 = 0.0
    If y2 < 0.0 Then y2 = 0.0

    Globaldc.DrawLine(GlobalPen, New System.Windows.Point(x1, y1), New System.Windows.Point(x2, y2))
  End Sub
  ''' <summary>
  ''' Installs the shared pen and brushes that every later draw call uses, with square caps and a
  ''' solid dash.
  ''' </summary>
  Public Sub SetBrushes(border As System.Windows.Media.Brush, fill As System.Windows.Media.Brush, width As Integer)

    GlobalPen = New System.Windows.Media.Pen(border, width) ' redefine pen to be on the fly as needed
    GlobalPen.EndLineCap = PenLineCap.Square
    GlobalPen.StartLineCap = PenLineCap.Square
    GlobalBrush = border
    GlobalFillBrush = fill
    GlobalPen.DashStyle = DashStyles.Solid
    ' Freezing the pen and the caller's brushes makes them immutable. A brush that cannot be
    ' frozen makes Freeze throw, and a caller cannot modify a brush after passing it here.
    GlobalPen.Freeze()
    GlobalBrush.Freeze()
    GlobalFillBrush.Freeze()


  End Sub
  Public Sub SetBrushesDashed(border As System.Windows.Media.Brush, fill As System.Windows.Media.Brush, width As Integer)

    GlobalPen = New System.Windows.Media.Pen(border, width) ' redefine pen to be on the fly as needed
    GlobalPen.EndLineCap = PenLineCap.Square
    GlobalPen.StartLineCap = PenLineCap.Square
    GlobalBrush = border
    GlobalFillBrush = fill
    GlobalPen.DashStyle = DashStyles.Dash
    GlobalPen.Freeze()
    GlobalBrush.Freeze()
    GlobalFillBrush.Freeze()


  End Sub

  ''' <summary>
  ''' Lets the pen use its own dash style and opacity without changing the caller's border brush.
  ''' </summary>
  Public Sub SetBrushesDashOpacity(border As System.Windows.Media.Brush, fill As System.Windows.Media.Brush, width As Integer, dash As System.Windows.Media.DashStyle, opacity As Double)
    ' Cloning gives the pen an unfrozen copy. Its Opacity can then be set even if the border was
    ' frozen, and GlobalBrush keeps the original value.
    Dim tempbrush As System.Windows.Media.Brush = border.CloneCurrentValue
    GlobalPen = New System.Windows.Media.Pen(tempbrush, width) ' redefine pen to be on the fly as needed
    GlobalPen.EndLineCap = PenLineCap.Square
    GlobalPen.StartLineCap = PenLineCap.Square
    GlobalBrush = border
    GlobalFillBrush = fill
    ' Must come before GlobalPen.Freeze, since a frozen pen's brush can no longer be changed.
    GlobalPen.Brush.Opacity = opacity
    GlobalPen.DashStyle = dash
    GlobalPen.Freeze()
    GlobalBrush.Freeze()
    GlobalFillBrush.Freeze()

  End Sub
  ''' <summary>
  ''' Normalises the corners, skips rectangles wholly above or left of the origin, and clamps the
  ''' rest to it.
  ''' </summary>
  Public Sub DrawRectangle(x1 As Single, y1 As Single, x2 As Single, y2 As Single)
    Dim tmp As Single


    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If
    ' Example: (10,20)-(4,-5) becomes x 4..10 and y -5..20. It is not wholly negative, so y1 is
    ' clamped to 0 and the rectangle drawn is at (4,0) with size 6x20.
    If x1 < 0.0 And x2 < 0.0 Then Exit Sub
    If y1 < 0.0 And y2 < 0.0 Then Exit Sub
    If x1 < 0.0 Then x1 = 0.0
    If x2 < 0.0 Then x2 = 0.0
    If y1 < 0.0 Then y1 = 0.0
    If y2 < 0.0 Then y2 = 0.0
    Globaldc.DrawRectangle(GlobalFillBrush, GlobalPen, New Rect(New System.Windows.Point(x1, y1), New System.Windows.Size(x2 - x1, y2 - y1)))

  End Sub

  ''' <summary>
  ''' Like DrawRectangle, but also skips shapes wholly right of PaintGrid's width and draws with a
  ''' corner radius of 5.
  ''' </summary>
  Public Sub DrawRoundedRectangle(x1 As Single, y1 As Single, x2 As Single, y2 As Single)
    Dim tmp As Single
    Dim ScreenWidth As Single


    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If
    If x1 < 0.0 And x2 < 0.0 Then Exit Sub
    If y1 < 0.0 And y2 < 0.0 Then Exit Sub
    ScreenWidth = Form1.PaintGrid.ActualWidth
    If x1 < 0.0 And x2 < 0.0 Then Exit Sub
    ' Only x2 is limited to the width afterwards, since x1 is already the smaller value after the
    ' swap.
    If x1 > ScreenWidth And x2 > ScreenWidth Then Exit Sub
    If y1 < 0.0 And y2 < 0.0 Then Exit Sub
    If x1 < 0.0 Then x1 = 0.0
    If x2 < 0.0 Then x2 = 0.0
    If y1 < 0.0 Then y1 = 0.0
    If y2 < 0.0 Then y2 = 0.0
    If x2 > ScreenWidth Then x2 = ScreenWidth
    Globaldc.DrawRoundedRectangle(GlobalFillBrush, GlobalPen, New Rect(New System.Windows.Point(x1, y1), New System.Windows.Size(x2 - x1, y2 - y1)), 5, 5)

  End Sub

  ''' <summary>
  ''' In WPF mode, colours become solid brushes through SetBrushes. Otherwise System.Drawing pen and
  ''' brush objects are rebuilt for drawing on Globalg.
  ''' </summary>
  Public Sub SetFastBrushes(border As System.Windows.Media.Color, fill As System.Windows.Media.Color, width As Integer)
    If WPFInsteadofGDI = True Then
      SetBrushes(New SolidColorBrush(border), New SolidColorBrush(fill), width)
      Exit Sub
    End If


    ' Disposing the previous pen and brush releases their native resources before the fields are
    ' replaced.
    If Globalp Is Nothing Then
    Else
      Globalp.Dispose()
    End If
    If Globalbr Is Nothing Then
    Else
      Globalbr.Dispose()
    End If

    ' Channels are copied one by one, so alpha carries over from the WPF colour to the
    ' System.Drawing colour.
    Globalp = New System.Drawing.Pen(System.Drawing.Color.FromArgb(border.A, border.R, border.G, border.B), width)
    Globalbr = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(fill.A, fill.R, fill.G, fill.B))

  End Sub
  ''' <summary>
  ''' In System.Drawing mode, only the fill brush is used and no outline is drawn. Corners are
  ''' normalised and clamped the same way as in DrawRectangle.
  ''' </summary>
  Public Sub DrawFastRectangle(x1 As Single, y1 As Single, x2 As Single, y2 As Single)

    If WPFInsteadofGDI = True Then
      DrawRectangle(x1, y1, x2, y2)
      Exit Sub
    End If

    Dim tmp As Single
    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If
    If x1 < 0.0 And x2 < 0.0 Then Exit Sub
    If y1 < 0.0 And y2 < 0.0 Then Exit Sub
    If x1 < 0.0 Then x1 = 0.0
    If x2 < 0.0 Then x2 = 0.0
    If y1 < 0.0 Then y1 = 0.0
    If y2 < 0.0 Then y2 = 0.0
    ' CInt rounds each Single, halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
    Globalg.FillRectangle(Globalbr, New System.Drawing.Rectangle(CInt(x1), CInt(y1), CInt(x2 - x1), CInt(y2 - y1)))
  End Sub
  ''' <summary>
  ''' In WPF mode, DrawLine's clamping of negative coordinates applies. The System.Drawing path
  ''' draws the rounded coordinates unchanged.
  ''' </summary>
  Public Sub DrawFastLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single)
    If WPFInsteadofGDI = True Then
      DrawLine(x1, y1, x2, y2)
      Exit Sub
    End If

    Globalg.DrawLine(Globalp, New System.Drawing.Point(CInt(x1), CInt(y1)), New System.Drawing.Point(CInt(x2), CInt(y2)))
  End Sub
  ''' <summary>
  ''' Acts on wave index 0 only. It stores that wave's scroll image and adds WavelineScrollImage(0)
  ''' to its graph control.
  ''' </summary>
  Public Sub ScrollWaves(Offset As Integer)
    Dim i As Integer = 0
    SaveWavelineScrollImage(i)
    Dim translate As New System.Windows.Media.Imaging.TransformedBitmap()
    WaveGraphControl(i).Children.Add(WavelineScrollImage(i))

  End Sub
  ''' <summary>
  ''' The integer points go straight to Globalg with Globalp in System.Drawing mode. Otherwise it
  ''' forwards to DrawLineWave on the open Globaldc.
  ''' </summary>
  Public Sub DrawFastLineWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)

    If WPFInsteadofGDI = True Then
      DrawLineWave(wave, x1, y1, x2, y2)
      Exit Sub
    End If

    Dim p1 As System.Drawing.Point = New System.Drawing.Point(x1, y1)
    Dim p2 As System.Drawing.Point = New System.Drawing.Point(x2, y2)
    Globalg.DrawLine(Globalp, p1, p2)
    p1 = Nothing
    p2 = Nothing

  End Sub

  ''' <summary>
  ''' In System.Drawing mode, it copies the wave's bitmap into GlobalwriteableBitmap and shows it as
  ''' the only child of the wave's graph control.
  ''' </summary>
  Public Sub FinishFastDrawingWave(Wave As Integer, opacity As Double, effect As Effect)
    If WPFInsteadofGDI = True Then
      FinishDrawingWave(Wave, opacity, effect)
      Exit Sub
    End If

    ' The lock covers GlobalimageRect. Scan0 stays valid only until UnlockBits below, so the copy
    ' has to happen in between.
    Dim bmData As BitmapData = Globalbmp(Wave).LockBits(GlobalimageRect, System.Drawing.Imaging.ImageLockMode.ReadOnly, Globalbmp(Wave).PixelFormat)
    Dim WaveImage As System.Windows.Controls.Image
    ' The buffer size is Stride times Globalpixelheight, so the locked data must cover the full
    ' Globalpixelwidth by Globalpixelheight rectangle. The writeable bitmap reads those bytes in
    ' its own pixel format.
    GlobalwriteableBitmap.WritePixels(New Int32Rect(0, 0, Globalpixelwidth, Globalpixelheight), bmData.Scan0, bmData.Stride * Globalpixelheight, bmData.Stride)
    ' Once frozen it cannot be written again. It is also dropped at the end, so a fresh
    ' GlobalwriteableBitmap must be assigned before the next fast finish.
    GlobalwriteableBitmap.Freeze()

    Globalbmp(Wave).UnlockBits(bmData)


    WaveImage = New System.Windows.Controls.Image
    WaveImage.Stretch = System.Windows.Media.Stretch.None
    WaveImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
    WaveImage.VerticalAlignment = System.Windows.VerticalAlignment.Top
    WaveImage.Source = GlobalwriteableBitmap

    WaveImage.Opacity = opacity
    WaveImage.Effect = effect
    WaveImage.Margin = New Thickness(0, 0, 0, 0)
    WaveImage.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
    WaveImage.VerticalAlignment = System.Windows.VerticalAlignment.Top
    WaveGraphControl(Wave).Children.Clear()
    WaveGraphControl(Wave).SnapsToDevicePixels = True
    WaveGraphControl(Wave).Children.Add(WaveImage)
    WaveImage = Nothing
    GlobalwriteableBitmap = Nothing
  End Sub

  ''' <summary>
  ''' Same pixel copy as FinishFastDrawingWave, but the image is added over existing children
  ''' without clearing them and keeps default layout settings.
  ''' </summary>
  Public Sub FinishFastDrawingWaveLeave(Wave As Integer, opacity As Double, effect As Effect)

    If WPFInsteadofGDI = True Then
      FinishDrawingWaveLeave(Wave, opacity, effect)
      Exit Sub
    End If

    Dim bmData As BitmapData = Globalbmp(Wave).LockBits(GlobalimageRect, System.Drawing.Imaging.ImageLockMode.ReadOnly, Globalbmp(Wave).PixelFormat)
    Dim WaveImage As System.Windows.Controls.Image
    GlobalwriteableBitmap.WritePixels(New Int32Rect(0, 0, Globalpixelwidth, Globalpixelheight), bmData.Scan0, bmData.Stride * Globalpixelheight, bmData.Stride)
    GlobalwriteableBitmap.Freeze()

    Globalbmp(Wave).UnlockBits(bmData)


    WaveImage = New System.Windows.Controls.Image
    WaveImage.Source = GlobalwriteableBitmap

    WaveImage.Opacity = opacity
    WaveImage.Effect = effect

    WaveGraphControl(Wave).SnapsToDevicePixels = True
    WaveGraphControl(Wave).Children.Add(WaveImage)
    WaveImage = Nothing
    GlobalwriteableBitmap = Nothing

  End Sub
  ''' <summary>
  ''' In System.Drawing mode, it fills the rectangle grown by WAVE_DRAW_WIDTH, imitating a stroked
  ''' outline with the fill brush.
  ''' </summary>
  Public Sub DrawFastRectangleWave(wave As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
    If WPFInsteadofGDI = True Then
      DrawRectangleWave(wave, x1, y1, x2, y2)
      Exit Sub
    End If

    Dim tmp As Integer
    Dim width As Integer
    If x1 > x2 Then
      tmp = x1 : x1 = x2 : x2 = tmp
    End If
    If y1 > y2 Then
      tmp = y1 : y1 = y2 : y2 = tmp
    End If
    width = WAVE_DRAW_WIDTH
    ' The offset uses CInt, which rounds halves to even. With a width of 3, CInt(1.5) is 2, so
    ' x1=10 and x2=20 give a fill from x=8 that is 13 wide.
    Globalg.FillRectangle(Globalbr, x1 - CInt(width / 2), y1 - CInt(width / 2), x2 - x1 + width, y2 - y1 + width)
  End Sub
End Module
