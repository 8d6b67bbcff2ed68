' Turns pointer drags and wheel notches on PART_Background into a rotation of PART_Dial and into
' integer steps reported through ValueChanged. Pointer positions become degrees measured clockwise
' from straight up and are folded into -180..180. Each move is reduced to the shortest signed
' difference from the previous angle. SetAngle stores the target in Angle and hooks a per-frame
' rendering handler that eases the drawn angle toward it and then unhooks itself; with AnimationOn
' false the dial jumps straight there. MouseMove acts only after MouseDown has set PMouseDown and
' OriginalAngle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Interaction logic for Knob_OffsetCH1.xaml
''' </summary>
Partial Public Class Knob_OffsetCH1
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Target angle in degrees that the dial is heading for; while animating, the drawn angle lags
    ''' behind it.
    ''' </summary>
    Public Angle As Double = 0.0
    ''' <summary>
    ''' Carries a signed step count equal to the negated angle change, so clockwise turning reports
    ''' negative values.
    ''' </summary>
    Public Event ValueChanged(ByVal sector As Integer)

    Public Shared Event Rendering As EventHandler
    ''' <summary>
    ''' Frame counter that StartAnimating resets and the rendering handler increments once per
    ''' frame.
    ''' </summary>
    Public tCount As Integer

    Sub New()
        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Runs once per frame while hooked. The static tAngle holds the drawn angle, and each frame it
    ''' covers half of the remaining shortest-way distance. Once that distance is under 2 degrees it
    ''' snaps to the target and unhooks. Going from 0 toward 20 it draws 10, 15, 17.5, 18.75 and
    ''' then 20.
    ''' </summary>
    Private Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As System.EventArgs)
        Static tCount As Integer = 0
        Static tAngle As Double = 0.0
        Me.tCount += 1

        If tAngle = Angle Then Exit Sub

        Dim NewAngle As Double
        Dim nAngle As Double
        nAngle = Angle
        nAngle = FixAngle(nAngle)

        ' These branches wrap across the 180 seam: from 170 to -170 the difference is 20 rather
        ' than -340, and from -170 to 170 it is -20.
        If tAngle < 0.0 Then
            If nAngle < tAngle Then
                NewAngle = nAngle - tAngle
            ElseIf (nAngle - tAngle) > 180.0 Then
                NewAngle = -(180.0 - nAngle + (180.0 + tAngle))
            Else
                NewAngle = nAngle - tAngle
            End If
        Else
            If nAngle > tAngle Then
                NewAngle = nAngle - tAngle
            ElseIf (tAngle - nAngle) > 180.0 Then
                NewAngle = 180.0 + nAngle + (180.0 - tAngle)
            Else
                NewAngle = nAngle - tAngle
            End If
        End If

        If Math.Abs(NewAngle) < 2.0 Then
            tAngle = Angle
            StopAnimating()
        Else
            tAngle += NewAngle * 0.5
        End If
        tAngle = FixAngle(tAngle)

        SetActualAngle(tAngle)

    End Sub

    Public AnimationOn As Boolean = True
    Public PMouseDown As Boolean = False
    Public OriginalAngle As Double = 0.0

    Public Sub StartAnimating()
        tCount = 0
        If AnimationOn Then
            ' Removing the handler first stops repeated calls from hooking it twice.
            RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
            AddHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
        Else
            SetActualAngle(Angle)
        End If

    End Sub
    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub
    Public Sub SetAngle(ByVal tAngle As Double)
        If tAngle = Angle Then Exit Sub
        Angle = tAngle
        If Angle > 180.0 Then Angle -= 360.0
        StartAnimating()
    End Sub
    Public Sub SetActualAngle(ByVal Angle As Double)
        ' Placing the origin at the centre makes the dial turn about its middle.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0.0, 0.0)
    End Sub
    Public Function FixAngle(ByVal tAngle As Double) As Double
        ' Mod keeps the sign of the input. Values above 180 shift down by 360, so 270 becomes -90,
        ' and values below -180 shift up, so -270 becomes 90.
        tAngle = tAngle Mod 360.0
        If tAngle > 180.0 Then tAngle -= 360.0
        If tAngle < -180.0 Then tAngle += 360.0
        Return tAngle
    End Function
    ''' <summary>
    ''' Atan only covers -90..90, so points below the centre get pi added. For example, lower-left
    ''' (-1,-1) gives 45+180 = 225, which folds to -135.
    ''' </summary>
    Public Function CalculatePointerInDegrees(ByVal pt As System.Windows.Point) As Double
        Dim x As Double = pt.X - (Me.ActualWidth / 2.0)
        Dim y As Double = (Me.ActualHeight / 2.0) - pt.Y
        ' Keeps the division defined when the pointer is level with the centre.
        If Math.Abs(y) < 0.001 Then
            y = 0.001
            If Math.Abs(y) < 0.0 Then y = -0.01
        End If

        Dim Angle As Double = Math.Atan(x / y)
        If y < 0.0 Then Angle += Math.PI
        Dim Degrees As Double = (Angle * 360.0) / 2.0 / Math.PI
        Degrees = FixAngle(Degrees)

        Return Degrees
    End Function

    Private Sub PART_Background_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseDown
        Dim Angle As Double = CalculatePointerInDegrees(e.GetPosition(CType(sender, IInputElement)))
        OriginalAngle = FixAngle(Angle)
        PMouseDown = True
        ' Capture keeps MouseMove and MouseUp arriving after the pointer leaves the control.
        Me.PART_Background.CaptureMouse()
    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles PART_Background.MouseMove
        If Not PMouseDown Then Exit Sub
        Dim Angle As Double = CalculatePointerInDegrees(e.GetPosition(CType(sender, IInputElement)))
        Dim NewAngle As Double
        Angle = FixAngle(Angle)
        If OriginalAngle < 0.0 Then
            If Angle < OriginalAngle Then
                NewAngle = Angle - OriginalAngle
            ElseIf (Angle - OriginalAngle) > 180.0 Then
                NewAngle = -(180.0 - Angle + (180.0 + OriginalAngle))
            Else
                NewAngle = Angle - OriginalAngle
            End If
        Else
            If Angle > OriginalAngle Then
                NewAngle = Angle - OriginalAngle
            ElseIf (OriginalAngle - Angle) > 180.0 Then
                NewAngle = 180.0 + Angle + (180.0 - OriginalAngle)
            Else
                NewAngle = Angle - OriginalAngle
            End If
        End If

        Angle = FixAngle(Me.Angle + NewAngle)
        ' Advancing OriginalAngle makes the next move measure from this pointer position.
        OriginalAngle = FixAngle(OriginalAngle + NewAngle)
        ' The delta is negated and rounded to an integer; the unreported fraction carries over
        ' to later moves.
        Static PendingDelta As Double = 0.0
        PendingDelta += -NewAngle
        Dim Steps As Integer = CInt(PendingDelta)
        ' CInt rounds to nearest, so two moves of +0.4 degrees first report nothing, then -1,
        ' leaving 0.2 pending.
        PendingDelta -= Steps
        If Steps <> 0 Then RaiseEvent ValueChanged(Steps)
        SetAngle(Angle)
    End Sub

    Private Sub PART_Background_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        Me.PART_Background.ReleaseMouseCapture()
    End Sub

    Private Sub PART_Background_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PART_Background.MouseWheel
        ' Marks the wheel event as consumed so that enclosing controls do not scroll as well.
        e.Handled = True
        ' One notch (120 units) turns the dial 45 degrees and reports -45.
        Dim NeedleMovement As Double = e.Delta / Mouse.MouseWheelDeltaForOneLine
        NeedleMovement *= 45.0
        Dim Angle As Double = FixAngle(Me.Angle + NeedleMovement)

        If NeedleMovement <> 0.0 Then RaiseEvent ValueChanged(CInt(-NeedleMovement))

        SetAngle(Angle)

    End Sub

End Class
