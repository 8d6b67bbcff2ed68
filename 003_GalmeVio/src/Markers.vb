' Builds, places and edits the marker cards drawn over the wave graphs, using per-slot state in
' the SavedVariable marker arrays. DrawMarkers scans the slots and, for each slot that is on,
' reads the type byte of MarkerDirection to choose a placer. Sticky notes go to PlaceStickyMarker.
' Smart measuring markers go to PlaceSmartMarker after their signal edges are measured. Standard
' markers go to PlaceSampleMarker. Each placer builds its card with BuildMarker, whose controls
' carry the slot number in Tag so the shared handlers edit the right slot and call DrawWaves to
' redraw. A drag begins in StartMoving and is driven by the mouse-move and mouse-up handlers of
' the overlay canvas it creates.
Imports System.Drawing.Printing
Imports System.Xaml
Imports System.Windows.Xps.Serialization
Imports System.Windows.Markup
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports System.Reflection
Imports System.Windows.Media.Effects
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Module Markers

    ''' <summary>
    ''' MarkerDirection packs several fields into one Integer. The low byte (MARKER_MODE_MASK) is
    ''' the mode; its bit 0 also sets the label side of a standard marker. The second byte
    ''' (MARKER_TYPE_MASK) is the marker type. For example, &amp;H302 is a smart marker in period
    ''' mode, and &amp;H101 is a standard marker with its label on the right.
    ''' </summary>
    Public Const MARKER_MODE_MASK As Integer = &HFF
    Public Const SMART_MARKER_MODE_NONE As Integer = 0
    Public Const SMART_MARKER_MODE_WIDTH As Integer = 1
    Public Const SMART_MARKER_MODE_PERIOD As Integer = 2
    Public Const SMART_MARKER_MODE_FREQUENCY As Integer = 3
    Public Const SMART_MARKER_MODE_DUTYCYCLE As Integer = 4
    Public Const MARKER_TYPE_MASK As Integer = &HFF00
    Public Const MARKER_TYPE_MARKER As Integer = &H100
    Public Const MARKER_TYPE_STICKY As Integer = &H200
    Public Const MARKER_TYPE_SMART As Integer = &H300
    ''' <summary>
    ''' The two high bytes hold wave fields. A field is read by masking and then shifting right by
    ''' its shift count, e.g. (value And MARKER_END_WAVE_MASK) &gt;&gt; MARKER_END_WAVE_SHIFT.
    ''' </summary>
    Public Const MARKER_START_WAVE_MASK As Integer = &HFF000000
    Public Const MARKER_END_WAVE_MASK As Integer = &HFF0000
    Public Const MARKER_END_WAVE_SHIFT As Integer = 16
    Public Const MARKER_START_WAVE_SHIFT As Integer = 24

#Region "Marker Handler Stuff"

    Private moveX As Integer              ' X coord of "drop" 
    Private moveY As Integer              ' Y coord of "drop"
    Private moveWidth As Integer         ' Width of the box
    Private moveHeight As Integer         ' Height of the box
    Private omoveX As Integer             ' X coord of "pickup"
    Private omoveY As Integer             ' Y coord of "pickup"
    Public MovingMarker As Boolean = False
    Public movePenSize As Integer = 1
    Public movePenColor As System.Drawing.Color = System.Drawing.Color.Yellow
    Public moveDashStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
    Public movePen As System.Drawing.Pen

    ''' <summary>
    ''' StartMoving sets this slot, and MovePictureBox_MouseMove writes to this index of the
    ''' SavedVariable arrays on every move. Calling StartMoving again redirects a drag already in
    ''' progress.
    ''' </summary>
    Public MarkerIndex As Integer               ' Index number of markers
    ''' <summary>
    ''' This overlay receives the pointer events of a drag. StartMoving creates a fresh one for each
    ''' drag, and MovePictureBox_MouseUp takes it off WholeThing again.
    ''' </summary>
    Public MoveCanvas As System.Windows.Controls.Canvas

    ' Starts the labels' moving
    Public Sub StartMoving(ByVal Marker As Integer)

        ' Records which slot is being dragged, then lays a full-window overlay over the form so
        ' every later move and the release reach this module's handlers, wherever the pointer
        ' goes.
        MarkerIndex = Marker

        ' The canvas spans the form's width and actual height. Its Transparent background, unlike
        ' a Nothing background, makes it hit-testable everywhere, so it catches the pointer above
        ' the graphs and cards.
        MoveCanvas = New Canvas
        MoveCanvas.Width = Form1.Width
        MoveCanvas.Height = Form1.ActualHeight
        MoveCanvas.Margin = New Thickness(0)
        MoveCanvas.Background = Brushes.Transparent
        MoveCanvas.Opacity = 1

        ' Only move and release are wired. The drag therefore starts at once, without a press on
        ' the overlay, after the Move label's MouseUp calls StartMoving.
        AddHandler MoveCanvas.MouseMove, AddressOf MovePictureBox_MouseMove
        AddHandler MoveCanvas.MouseUp, AddressOf MovePictureBox_MouseUp

        ' The overlay must be removed from WholeThing when the drag ends. Until then it covers the
        ' controls beneath it.
        Form1.WholeThing.Children.Add(MoveCanvas)

        MoveCanvas.SetValue(Panel.ZIndexProperty, 0)
        MoveCanvas.Visibility = Visibility.Visible

        MoveCanvas.Cursor = Cursors.SizeAll

    End Sub


    ''' <summary>
    ''' Runs on each pointer move over the overlay. It rewrites the dragged slot's position and wave
    ''' according to its type byte, then calls DrawWaves so the marker follows the pointer live.
    ''' </summary>
    Public Sub MovePictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Static MovingPictureBox As Boolean = False

        Dim mpos As System.Windows.Point
        Dim X As Integer
        Dim Y As Double
        Dim MovePoint As System.Windows.Point

        ' Sticky notes keep raw overlay coordinates, rounded to Integer. X goes into
        ' MarkerPosition and Y into MarkerWave. DrawMarkers later passes these two values back to
        ' PlaceStickyMarker as left and top.
        If (SavedVariable.MarkerDirection(MarkerIndex) And MARKER_TYPE_MASK) = MARKER_TYPE_STICKY Then
            mpos = e.GetPosition(MoveCanvas)
            moveX = mpos.X
            moveY = mpos.Y
            SavedVariable.MarkerWave(MarkerIndex) = moveY
            SavedVariable.MarkerPosition(MarkerIndex) = moveX
        ElseIf (SavedVariable.MarkerDirection(MarkerIndex) And MARKER_TYPE_MASK) = MARKER_TYPE_SMART Then

            ' Smart markers store a sample index, not a pixel. The X relative to PaintGrid is
            ' rounded to a whole pixel and converted with SampleGivenPixel.
            MovePoint = e.GetPosition(Form1.PaintGrid)
            X = MovePoint.X
            Dim X2 As Double = SampleGivenPixel(X)
            MovePoint.X = X
            Y = X2

            ' Picks the in-use wave whose graph contains the pointer vertically, checking all 32
            ' wave slots. If graphs overlapped, the highest matching index would win.
            Dim WaveGraph As Integer = -1
            For i As Integer = 0 To 31 Step 1
                If SavedVariable.WaveInUse(i) = True Then
                    Dim MovePoint2 As System.Windows.Point
                    MovePoint2 = e.GetPosition(WaveGraphControl(i))
                    If ((MovePoint2.Y >= 0) And (MovePoint2.Y < WaveGraphControl(i).ActualHeight)) Then
                        WaveGraph = i
                    End If
                End If
            Next
            ' If the pointer is outside every graph, the slot keeps its old position and wave and
            ' no redraw happens.
            If WaveGraph = -1 Then
                Exit Sub
            End If

            ' The wave index and sample are stored together, so the marker jumps to the graph
            ' under the pointer as well as along time.
            SavedVariable.MarkerWave(MarkerIndex) = WaveGraph
            SavedVariable.MarkerPosition(MarkerIndex) = Y

        ElseIf (SavedVariable.MarkerDirection(MarkerIndex) And MARKER_TYPE_MASK) = MARKER_TYPE_MARKER Then

            ' Standard markers are moved in the same way as smart ones: the sample comes from X
            ' and the wave from the graph under the pointer.
            MovePoint = e.GetPosition(Form1.PaintGrid)
            X = MovePoint.X
            Dim X2 As Double = SampleGivenPixel(X)
            MovePoint.X = X
            Y = X2

            ' This search works as in the smart branch: the last in-use graph containing the
            ' pointer wins, and if none matches the handler leaves without storing or redrawing.
            Dim WaveGraph As Integer = -1
            For i As Integer = 0 To 31 Step 1
                If SavedVariable.WaveInUse(i) = True Then
                    Dim MovePoint2 As System.Windows.Point
                    MovePoint2 = e.GetPosition(WaveGraphControl(i))
                    If ((MovePoint2.Y >= 0) And (MovePoint2.Y < WaveGraphControl(i).ActualHeight)) Then
                        WaveGraph = i
                    End If
                End If
            Next
            If WaveGraph = -1 Then
                Exit Sub
            End If
            SavedVariable.MarkerWave(MarkerIndex) = WaveGraph
            SavedVariable.MarkerPosition(MarkerIndex) = Y
        End If

        ' Redraws after every accepted move. For sticky notes this happens unconditionally.
        DrawWaves()

    End Sub


    ''' <summary>
    ''' Ends the drag with one last redraw, then removes the overlay so later clicks reach the
    ''' graphs and cards below.
    ''' </summary>
    Public Sub MovePictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Static MovingPictureBox As Boolean = False

        DrawWaves()

        Form1.WholeThing.Children.Remove(MoveCanvas)

    End Sub

    ''' <summary>
    ''' Tag holds the slot number that BuildMarker set. A left click prompts for text, a right click
    ''' switches the marker off, and a middle click flips bit 0 of MarkerDirection. If several
    ''' buttons are down together, each matching action runs in that order before a single redraw.
    ''' </summary>
    Public Sub MarkerClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        ' If ThouShaltNotStealOrAreDamnedToHellSweetDreams returns False, the handler exits with
        ' no change. The card handlers below share this same guard.
        If Not ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then Exit Sub

        Dim TagString As Integer = CInt(sender.Tag)

        'Is Left Mouse Button
        If e.LeftButton Then
            ' An empty reply, which is also what Cancel returns, keeps the existing text.
            Dim InputString As String = InputBox("Enter Marker Text", "", "")
            If InputString <> "" Then
                SavedVariable.MarkerText(TagString) = InputString
            End If
        End If

        'Is Right Mouse Button
        If e.RightButton Then
            SavedVariable.MarkerOn(TagString) = False
        End If

        'Is Middle Mouse Button
        If e.MiddleButton Then
            ' Bit 0 is the lowest mode bit. On a standard marker this swaps the label side. On a
            ' smart marker it steps between neighbouring modes, e.g. period (2) and frequency (3).
            SavedVariable.MarkerDirection(TagString) = SavedVariable.MarkerDirection(TagString) Xor 1
        End If

        DrawWaves()

    End Sub

    Public Sub MarkerTextGotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim value As System.Windows.Controls.TextBox = sender
    End Sub

    ''' <summary>
    ''' This handler is bound to the " X " label's MouseDown. It switches the slot off, and
    ''' DrawMarkers skips slots that are off on the next redraw.
    ''' </summary>
    Public Sub MarkerHandlerDeleteMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If Not ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then Exit Sub
        Dim TagString As Integer = CInt(sender.Tag)
        SavedVariable.MarkerOn(TagString) = False
        DrawWaves()
    End Sub

    ''' <summary>
    ''' This handler is bound to the Move label's MouseUp and begins a drag of that card's slot.
    ''' </summary>
    Public Sub MarkerHandlerMoveMouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If Not ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then Exit Sub
        Dim TagString As Integer = CInt(sender.Tag)
        StartMoving(TagString)
    End Sub

    ''' <summary>
    ''' This handler is bound to the card text box's TextChanged. It copies each edit into
    ''' MarkerText, which BuildMarker reads back when the card is rebuilt.
    ''' </summary>
    Public Sub MarkerHandlerTextChange(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then Exit Sub
        Dim TagString As Integer = CInt(sender.Tag)
        SavedVariable.MarkerText(TagString) = sender.Text
    End Sub

    ''' <summary>
    ''' This handler is bound to the Mode label. For smart markers it advances the measurement mode;
    ''' for standard markers it flips the label side.
    ''' </summary>
    Public Sub MarkerHandlerModeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        If Not ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then Exit Sub

        Dim TagString As Integer = CInt(sender.Tag)

        ' Sticky notes have no modes, so clicking Mode on one does nothing.
        If ((SavedVariable.MarkerDirection(TagString) And MARKER_TYPE_MASK) <> MARKER_TYPE_STICKY) Then

            If ((SavedVariable.MarkerDirection(TagString) And MARKER_TYPE_MASK) = MARKER_TYPE_SMART) Then
                ' Cycles the low byte through 0 to 4 and back. For example, &H304 (duty cycle)
                ' would become mode 5, which wraps to 0 and gives &H300.
                Dim Mode As Integer = SavedVariable.MarkerDirection(TagString) And MARKER_MODE_MASK
                Mode += 1
                If (Mode > SMART_MARKER_MODE_DUTYCYCLE) Then
                    Mode = SMART_MARKER_MODE_NONE
                End If
                ' Clearing only the low byte keeps the type byte and the wave bytes above it
                ' intact before the new mode is added.
                SavedVariable.MarkerDirection(TagString) = (SavedVariable.MarkerDirection(TagString) And &HFFFFFF00)
                SavedVariable.MarkerDirection(TagString) += Mode
                DrawWaves()

            ElseIf (SavedVariable.MarkerDirection(TagString) And MARKER_TYPE_MASK) = MARKER_TYPE_MARKER Then

                ' With bit 0 set, PlaceSampleMarker draws the arrow and card to the right of the
                ' point; with it clear, to the left.
                SavedVariable.MarkerDirection(TagString) = SavedVariable.MarkerDirection(TagString) Xor 1     'invert bit 0 indicating the direction
                DrawWaves()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds one marker card: a rounded Border containing a row of X, Mode and Move labels, an
    ''' editable text box with the slot's text, and, for smart markers in a nonzero mode, a
    ''' read-only line with MeasureString. It returns the Border without adding it anywhere, and the
    ''' caller must place it.
    ''' </summary>
    Public Function BuildMarker(ByVal MarkerNumber As Integer, ByVal FColor As Color, ByVal BColor As Color, ByVal MeasureString As String)

        'Allocate all the objects
        Dim FinalControl As New System.Windows.Controls.Border
        With FinalControl
            .CornerRadius = New CornerRadius(5)
        End With

        Dim MyEffect As New DropShadowEffect
        ' A zero shadow depth with a blur radius of 10 gives an even glow on all sides rather than
        ' an offset shadow.
        MyEffect.ShadowDepth = 0
        MyEffect.BlurRadius = 10
        MyEffect.Freeze()
        FinalControl.Effect = MyEffect

        Dim BorderBrush As New LinearGradientBrush
        With BorderBrush
            .StartPoint = New Point(0.5, 0)
            .EndPoint = New Point(1, 1)
            .GradientStops.Clear()
            .GradientStops.Add(New GradientStop(BColor, 0))
            .GradientStops.Add(New GradientStop(BColor, 0.8))
            ' The last stop lies past offset 1, so the gradient never reaches black. At the end
            ' point it is (1-0.8)/(1.25-0.8), about 44%, of the way from BColor to black.
            .GradientStops.Add(New GradientStop(Colors.Black, 1.25))
            .Opacity = 1
            .Freeze()
        End With
        FinalControl.Background = BorderBrush

        Dim PosLabel As New Label
        Dim ModLabel As New Label
        Dim MovLabel As New Label
        Dim MyStackPanel As New StackPanel
        Dim ButtonPanel As New StackPanel

        'Build the label information
        With PosLabel
            .Content = " X "
            .FontSize = 8
            .IsHitTestVisible = True
            ' Every interactive control gets the slot number as its Tag. The shared handlers read
            ' it back with CInt(sender.Tag).
            .Tag = MarkerNumber
            .Padding = New Thickness(0)
            .Margin = New Thickness(5, 0, 0, 0)
            .Background = Brushes.Transparent
            .Foreground = New SolidColorBrush(FColor)
            .Opacity = 0.5
        End With


        With ModLabel
            .Content = " Mode "
            .FontSize = 8
            .IsHitTestVisible = True
            .Tag = MarkerNumber
            .Padding = New Thickness(0)
            .Background = Brushes.Transparent
            .Foreground = New SolidColorBrush(FColor)
            .Opacity = 0.5
        End With

        With MovLabel
            .Content = " Move "
            .FontSize = 8
            .IsHitTestVisible = True
            .Tag = MarkerNumber
            .Padding = New Thickness(0)
            .Background = Brushes.Transparent
            .Foreground = New SolidColorBrush(FColor)
            .Opacity = 0.5
        End With

        'Build the button stack
        With ButtonPanel
            .Orientation = Orientation.Horizontal
            ' Right-to-left flow puts the first child at the right, so from left to right the row
            ' reads Move, Mode, X.
            .FlowDirection = Windows.FlowDirection.RightToLeft
            .Children.Add(PosLabel)
            .Children.Add(ModLabel)
            .Children.Add(MovLabel)
        End With

        With FinalControl
            .Child = MyStackPanel
        End With
        MyStackPanel.Children.Add(ButtonPanel)

        'Build the comments box
        Dim MyTextBox As New System.Windows.Controls.TextBox
        With MyTextBox
            .BorderThickness = New Thickness(0)
            .Foreground = New SolidColorBrush(FColor)
            .Background = Brushes.Transparent
            ' The box starts with the stored text. MarkerHandlerTextChange writes edits straight
            ' back to the same slot.
            .Text = SavedVariable.MarkerText(MarkerNumber)
            .TextWrapping = Windows.TextWrapping.Wrap
            .AcceptsReturn = True
            .IsHitTestVisible = True
            .Tag = MarkerNumber
        End With

        MyStackPanel.Children.Add(MyTextBox)

        ' The measurement line appears only for smart markers whose mode byte is nonzero, because
        ' the bare Integer counts as True when it is not 0.
        If ((SavedVariable.MarkerDirection(MarkerNumber) And MARKER_TYPE_MASK) = MARKER_TYPE_SMART) AndAlso ((SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK)) Then

            Dim MyMeasureBox As New System.Windows.Controls.TextBox
            With MyMeasureBox
                .HorizontalAlignment = Windows.HorizontalAlignment.Center
                .BorderThickness = New Thickness(0)
                .Foreground = New SolidColorBrush(FColor)
                .Background = Brushes.Transparent
                .Text = MeasureString
                .TextWrapping = Windows.TextWrapping.WrapWithOverflow
                .AcceptsReturn = True
                ' This box is not hit-testable, so the measurement cannot be clicked or edited.
                .IsHitTestVisible = False
                .Tag = MarkerNumber
            End With

            MyStackPanel.Children.Add(MyMeasureBox)

        End If


        ' Delete reacts to the press, while Move and Mode react to the release.
        AddHandler PosLabel.MouseDown, AddressOf MarkerHandlerDeleteMouseDown
        AddHandler MovLabel.MouseUp, AddressOf MarkerHandlerMoveMouseUp
        AddHandler ModLabel.MouseUp, AddressOf MarkerHandlerModeMouseUp
        AddHandler MyTextBox.TextChanged, AddressOf MarkerHandlerTextChange
        AddHandler MyTextBox.GotFocus, AddressOf MarkerTextGotFocus

        Return FinalControl

    End Function

    ''' <summary>
    ''' Draws a smart marker's measurement arrow on PaintGrid and places its card. tPrev, tNext and
    ''' tNextNext are pixel X positions of the three edges that DrawMarkers found, already clamped
    ''' to the graph.
    ''' </summary>
    Public Sub PlaceSmartMarker(ByVal MeasureString As String, ByVal MarkerNumber As Integer, ByVal FColor As Color, ByVal BColor As Color, ByVal Direction As Integer, ByVal Wave As Integer, ByVal Sample As Integer, ByVal tPrev As Integer, ByVal tNext As Integer, ByVal tNextNext As Integer)

        ' The samples at pixel 0 and at the right edge of PaintGrid bound the visible range.
        ' Markers exactly on or outside these bounds are not drawn at all.
        Dim P1 As Integer = 0
        Dim P2 As Double = SampleGivenPixel(P1)
        Dim P3 As Integer = Form1.PaintGrid.ActualWidth
        Dim P4 As Double = SampleGivenPixel(P3)
        'P2 = Starting Time
        'P4 = Ending Time

        If (P2 < SavedVariable.MarkerPosition(MarkerNumber)) And (SavedVariable.MarkerPosition(MarkerNumber) < P4) Then
            'If the marker is within the grid area, continue...

            Dim Mark = BuildMarker(MarkerNumber, FColor, BColor, MeasureString)
            Dim TimePixel = PixelGivenSample(SavedVariable.MarkerPosition(MarkerNumber))
            ' MarkerTop is the vertical centre of the marker's wave graph: its top margin plus
            ' half its height. For example, a graph at top 120 that is 60 high gives 150.
            Dim MarkerTop = WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).Margin.Top + (WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).ActualHeight / 2)
            Dim Box As Single

            ' The card is added and laid out first so that its ActualHeight is known when its
            ' margin is computed at the end.
            Form1.PaintGrid.Children.Add(Mark)
            Mark.UpdateLayout()
            Box = 0


            ' Frequency, duty cycle and period draw the same double-headed arrow across a full
            ' period, from the first edge to the third. Width spans only the first two edges. Mode
            ' 0 draws a small arrow at the marker's own pixel. Each arrowhead is a pair of 2-pixel
            ' diagonals.
            If (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_FREQUENCY Then

                StartDrawing()
                SetBrushes(New SolidColorBrush(FColor), New SolidColorBrush(FColor), 2)
                DrawLine(tPrev, MarkerTop, tNextNext, MarkerTop)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop - 2)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop + 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop - 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)

                ' Box pushes the card down by half its height plus 3, so its top sits 3 pixels
                ' below the arrow. With a 40-high card, the top margin is MarkerTop - 20 + 23 =
                ' MarkerTop + 3.
                Box = Mark.ActualHeight / 2 + 3

            ElseIf (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_WIDTH Then

                StartDrawing()
                SetBrushes(New SolidColorBrush(FColor), New SolidColorBrush(FColor), 2)
                DrawLine(tPrev, MarkerTop, tNext, MarkerTop)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop - 2)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop + 2)
                DrawLine(tNext, MarkerTop, (tNext - 2), MarkerTop - 2)
                DrawLine(tNext, MarkerTop, (tNext - 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)
                Box = Mark.ActualHeight / 2 + 3

            ElseIf (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_NONE Then

                StartDrawing()
                SetBrushes(New SolidColorBrush(FColor), New SolidColorBrush(FColor), 2)
                DrawLine(TimePixel, MarkerTop, (TimePixel + 5), MarkerTop)
                DrawLine(TimePixel, MarkerTop, (TimePixel + 2), MarkerTop - 2)
                DrawLine(TimePixel, MarkerTop, (TimePixel + 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)
                ' In mode 0 the card stays vertically centred on the line, beside the short arrow.
                Box = 0

            ElseIf (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_DUTYCYCLE Then

                StartDrawing()
                SetBrushes(New SolidColorBrush(FColor), New SolidColorBrush(FColor), 2)
                DrawLine(tPrev, MarkerTop, tNextNext, MarkerTop)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop - 2)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop + 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop - 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)
                Box = Mark.ActualHeight / 2 + 3

            ElseIf (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_PERIOD Then

                StartDrawing()
                SetBrushes(New SolidColorBrush(FColor), New SolidColorBrush(FColor), 2)
                DrawLine(tPrev, MarkerTop, tNextNext, MarkerTop)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop - 2)
                DrawLine(tPrev, MarkerTop, (tPrev + 2), MarkerTop + 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop - 2)
                DrawLine(tNextNext, MarkerTop, (tNextNext - 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)
                Box = Mark.ActualHeight / 2 + 3

            End If

            ' The card's left edge is always 5 pixels right of the marker's sample pixel, whatever
            ' span the arrow covers.
            Mark.Margin = New Thickness(TimePixel + 5, MarkerTop - (Mark.ActualHeight / 2) + Box, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Sticky cards go on StickyNoteDisplayCanvas at the stored X and Y, which are the overlay
    ''' coordinates saved during a drag. There is no visibility test and no measurement line.
    ''' </summary>
    Public Sub PlaceStickyMarker(ByVal MarkerNumber As Integer, ByVal FColor As Color, ByVal BColor As Color, ByVal X As Integer, ByVal Y As Integer)
        Dim Mark = BuildMarker(MarkerNumber, FColor, BColor, "")
        Dim Left = X
        Dim Top = Y
        StickyNoteDisplayCanvas.Children.Add(Mark)
        ' Laying the card out before setting its margin matches the other placers, though only the
        ' stored coordinates are used here.
        Mark.UpdateLayout()
        Mark.Margin = New Thickness(Left, Top, 0, 0)
    End Sub

    ''' <summary>
    ''' Draws a standard marker's short DarkCyan arrow at its sample pixel and sets its card beside
    ''' it. As in PlaceSmartMarker, only markers strictly inside the visible sample range are drawn.
    ''' </summary>
    Public Sub PlaceSampleMarker(ByVal MarkerNumber As Integer, ByVal FColor As Color, ByVal BColor As Color, ByVal Direction As Integer, ByVal Wave As Integer, ByVal Sample As Integer)

        Dim P1 As Integer = 0
        Dim P2 As Double = SampleGivenPixel(P1)
        Dim P3 As Integer = Form1.PaintGrid.ActualWidth
        Dim P4 As Double = SampleGivenPixel(P3)
        'P2 = Starting Time
        'P4 = Ending Time

        If (P2 < SavedVariable.MarkerPosition(MarkerNumber)) And (SavedVariable.MarkerPosition(MarkerNumber) < P4) Then
            'If the marker is within the grid area, continue...

            Dim timepixel As Integer
            Dim Mark = BuildMarker(MarkerNumber, FColor, BColor, "")

            ' Mode bit 0 chooses the side. The value 1, the same as SMART_MARKER_MODE_WIDTH, puts
            ' the arrow and card to the right of the point; any other mode puts them to the left.
            If (SavedVariable.MarkerDirection(MarkerNumber) And MARKER_MODE_MASK) = SMART_MARKER_MODE_WIDTH Then

                timepixel = PixelGivenSample(SavedVariable.MarkerPosition(MarkerNumber))
                Dim MarkerTop = WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).Margin.Top + (WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).ActualHeight / 2)
                StartDrawing()
                SetBrushes(Brushes.DarkCyan, Brushes.DarkCyan, 1)
                DrawLine(timepixel, MarkerTop, (timepixel + 5), MarkerTop)
                DrawLine(timepixel, MarkerTop, (timepixel + 2), MarkerTop - 2)
                DrawLine(timepixel, MarkerTop, (timepixel + 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)

                Form1.PaintGrid.Children.Add(Mark)
                Mark.UpdateLayout()
                ' On the right-hand side, the card's left edge sits 5 pixels past the point,
                ' vertically centred on the graph's middle line.
                Mark.Margin = New Thickness((timepixel + 5), MarkerTop - (Mark.ActualHeight / 2), 0, 0)

            Else

                timepixel = PixelGivenSample(SavedVariable.MarkerPosition(MarkerNumber))
                Dim MarkerTop = WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).Margin.Top + (WaveGraphControl(SavedVariable.MarkerWave(MarkerNumber)).ActualHeight / 2)
                StartDrawing()
                SetBrushes(Brushes.DarkCyan, Brushes.DarkCyan, 1)
                DrawLine(timepixel, MarkerTop, (timepixel - 5), MarkerTop)
                DrawLine(timepixel, MarkerTop, (timepixel - 2), MarkerTop - 2)
                DrawLine(timepixel, MarkerTop, (timepixel - 2), MarkerTop + 2)
                FinishDrawingLeave(Form1.PaintGrid.Children, 1, Nothing)

                Form1.PaintGrid.Children.Add(Mark)
                ' Layout must run first so that ActualWidth can place the card to the left of the
                ' point.
                Mark.UpdateLayout()
                ' On the left-hand side, the card's right edge ends 5 pixels before the point. For
                ' example, a timepixel of 300 and a width of 80 put the left edge at 215 and the
                ' right edge at 295.
                Mark.Margin = New Thickness((timepixel - 5) - (Mark.ActualWidth), MarkerTop - (Mark.ActualHeight / 2), 0, 0)

            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Places the card of every marker slot that is on. For smart markers it first finds the signal
    ''' edges around the marker and turns them into a measurement string and three arrow pixels.
    ''' </summary>
    Public Sub DrawMarkers()
        Dim fWidth, fFrequency As Double
        Dim Pixel1, Pixel2, Pixel3 As Long
        Dim VBits(4) As Integer
        Dim T1L, T2L, T3L As Long
        ' While the marker menu item is unchecked, nothing is placed and the sticky canvas is left
        ' as it is.
        If (Form1.ShowMarkerMenu.IsChecked = True) Then
            ' Sticky cards are cleared and rebuilt on every call. This routine does not clear
            ' PaintGrid.
            StickyNoteDisplayCanvas.Children.Clear()

            Dim To1 As Integer
            Dim Difference As Double

            ' Scans slots 0 through 100 inclusive, 101 in all, so the SavedVariable marker arrays
            ' must hold at least that many entries.
            For loop1 As Integer = 0 To 100 Step 1
                'For all the markers
                If SavedVariable.MarkerOn(loop1) = True Then

                    ' Card colours depend on the type: black on khaki for sticky notes, white on
                    ' dark red for smart markers, and white on dark cyan for standard markers.
                    If ((SavedVariable.MarkerDirection(loop1) And MARKER_TYPE_MASK) = MARKER_TYPE_STICKY) Then

                        'this is a sticky note

                        PlaceStickyMarker(loop1, Colors.Black, Colors.Khaki, SavedVariable.MarkerPosition(loop1), SavedVariable.MarkerWave(loop1))

                    ElseIf ((SavedVariable.MarkerDirection(loop1) And MARKER_TYPE_MASK) = MARKER_TYPE_SMART) Then

                        'this is smart measuring tool

                        Dim tf1, tf2 As Long
                        Dim WaveNumber As Integer

                        'variable assignment
                        tf1 = SavedVariable.MarkerPosition(loop1)
                        ' WaveNumber selects both the signal bit to measure and the graph whose
                        ' width clamps the arrow pixels.
                        WaveNumber = SavedVariable.MarkerWave(loop1)

                        'setting safe limits for the range: -infinity, +infinity
                        If tf1 < 0 Then
                            ' Clamps the sample index to 0 .. ActualNumberOfSamples - 1 so
                            ' LoggedData is read inside the capture. For example, with 1000
                            ' samples, a marker at 1200 reads sample 999.
                            tf1 = 0
                        End If
                        If tf1 >= SavedVariable.ActualNumberOfSamples Then
                            tf1 = SavedVariable.ActualNumberOfSamples - 1
                        End If

                        'reading the sample
                        To1 = LoggedData(tf1)

                        'use of the xor to toggle the bit
                        tf2 = To1 Xor (2 ^ SavedVariable.WaveSignals(WaveNumber))
                        ' 2 ^ WaveSignals gives the bit of this wave's signal within a logged
                        ' sample; signal 3, for example, gives mask 8. FindNextEdge searches with
                        ' this mask.
                        VBits(0) = (2 ^ SavedVariable.WaveSignals(WaveNumber))
                        VBits(1) = (tf2 And (2 ^ SavedVariable.WaveSignals(WaveNumber)))
                        ' The edge before the marker, the edge after it and the next one after that, as
                        ' InstaMeasure finds them: width is T1L to T2L, period T1L to T3L.
                        T1L = FindNextEdge(tf1, VBits(0), 0)
                        T2L = FindNextEdge(tf1, VBits(0), 1)
                        ' Difference is the span between the first two edges. fWidth holds the
                        ' span from the first edge to the third. For example, edges at 100, 350
                        ' and 1100 give 250 and 1000.
                        Difference = Math.Abs(T1L - T2L)
                        VBits(1) = (To1 And (2 ^ SavedVariable.WaveSignals(WaveNumber)))
                        T3L = FindNextEdge(T2L, VBits(0), 1)
                        fWidth = Math.Abs(T1L - T3L)

                        If (fWidth <> 0) Then
                            fFrequency = (1 / fWidth) * 1000000000
                        Else
                            fFrequency = 0
                        End If

                        'finding the coorect boundaries
                        Pixel1 = PixelGivenSample(T1L) + 2
                        Pixel2 = PixelGivenSample(T2L)
                        Pixel3 = PixelGivenSample(T3L)

                        'the direction of the line
                        Dim DirectionOne As Integer = 2
                        'setting height range
                        Dim LineHeightOne As Double = WaveGraphControl(WaveNumber).ActualHeight / 2
                        Dim LineHeightTwo As Double = WaveGraphControl(WaveNumber).ActualHeight / 3
                        Dim LineHeightThree As Double = (WaveGraphControl(WaveNumber).ActualHeight / 3) * 2

                        'setting safe limits for the range -infinity, +infinity
                        If (Pixel1 < 0) Then
                            ' All three pixels are clamped to 0 .. graph width, so arrows whose
                            ' edges lie off screen are cut at the graph border. An edge at pixel
                            ' -40, for example, is drawn from 0.
                            Pixel1 = 0
                        End If
                        If (Pixel2 < 0) Then
                            Pixel2 = 0
                        End If
                        If (Pixel3 < 0) Then
                            Pixel3 = 0
                        End If
                        Dim GraphWidth As Double = WaveGraphControl(WaveNumber).ActualWidth
                        If (Pixel1 > GraphWidth) Then
                            Pixel1 = GraphWidth
                        End If
                        If (Pixel2 > GraphWidth) Then
                            Pixel2 = GraphWidth
                        End If
                        If (Pixel3 > GraphWidth) Then
                            Pixel3 = GraphWidth
                        End If

                        'This code writes the text
                        Dim MarkerString As String = ""

                        ' Chooses the text by mode. Frequency is derived from the first-to-third
                        ' edge span. Duty cycle is Difference as a percentage of that span. Width
                        ' and period are shown as times, and mode 0 shows the marker's own time.
                        If (SavedVariable.MarkerDirection(loop1) And MARKER_MODE_MASK) = SMART_MARKER_MODE_FREQUENCY Then
                            MarkerString = AbsoluteFrequencyString(fWidth)
                        ElseIf (SavedVariable.MarkerDirection(loop1) And MARKER_MODE_MASK) = SMART_MARKER_MODE_DUTYCYCLE Then

                            'MarkerString "The percent a wave is on"
                            If (fWidth <> 0) Then
                                ' For example, Difference 333 and fWidth 1000 give 33.3, shown as
                                ' "33.3%". A zero span shows "- %" instead of dividing.
                                MarkerString = Format(((Difference / fWidth) * 100), "#0.#") & "%"
                            Else
                                MarkerString = "- %"
                            End If

                        ElseIf (SavedVariable.MarkerDirection(loop1) And MARKER_MODE_MASK) = SMART_MARKER_MODE_NONE Then
                            MarkerString = TimeString_Renamed(SavedVariable.MarkerPosition(loop1))
                        ElseIf (SavedVariable.MarkerDirection(loop1) And MARKER_MODE_MASK) = SMART_MARKER_MODE_PERIOD Then
                            MarkerString = AbsoluteTimeString(fWidth)
                        ElseIf (SavedVariable.MarkerDirection(loop1) And MARKER_MODE_MASK) = SMART_MARKER_MODE_WIDTH Then
                            MarkerString = AbsoluteTimeString(Difference)
                        End If
                        'End writing

                        'Call PlaceSmartMarker
                        PlaceSmartMarker(MarkerString, loop1, Colors.White, Colors.DarkRed, 1, SavedVariable.MarkerWave(loop1), SavedVariable.MarkerPosition(loop1), Pixel1, Pixel2, Pixel3)


                    ElseIf (SavedVariable.MarkerDirection(loop1) And MARKER_TYPE_MASK) = MARKER_TYPE_MARKER Then
                        'this is a standard marker

                        PlaceSampleMarker(loop1, Colors.White, Colors.DarkCyan, 1, SavedVariable.MarkerWave(loop1), SavedVariable.MarkerPosition(loop1))

                    End If
                End If
            Next

        End If

    End Sub

End Module
