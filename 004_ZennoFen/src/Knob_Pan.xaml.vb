' A rotary knob whose dial part is turned by a rotate transform. Dragging on the background tracks
' the pointer angle, with 0 straight up and positive clockwise. The wheel turns it in 45-degree
' steps. Both raise ValueChanged with the negated step and pass a new target to SetAngle, which
' stores it in Angle. Unless Animate is off, SetAngle then hooks per-frame rendering, which eases
' the displayed angle toward Angle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class Knob_Pan

    Public Angle As Double = 0
    ''' <summary>
    ''' Receives the negated whole-degree step of each drag or wheel turn, not the absolute angle.
    ''' </summary>
    Public Event ValueChanged(sector As Integer)
    Public Shared Event Rendering As EventHandler
    Public tCount As Integer
    Public Animate As Boolean = True
    Public PMouseDown As Boolean = False
    Public OriginalAngle As Double = 0

    Private Sub CompositionTarget_Rendering(sender As Object, e As EventArgs)
        ' Static locals keep their values between frames; tPreviousAngle is the angle currently
        ' shown, starting at 0.
        Static tPreviousRenderTime As Integer
        Static tPreviousAngle As Double
        tCount += 1
        If tPreviousAngle = Angle Then
            Me.StopAnimating()
            Return
        End If
        Dim tDelta As Double
        Dim tCurrentAngle = Angle
        tCurrentAngle = FixAngle(tCurrentAngle)
        ' Finds the signed shortest turn across the ±180 seam, e.g. shown 170 and target -170
        ' gives 180 - 170 + 10 = 20, not -340.
        If tPreviousAngle < 0 Then
            If tCurrentAngle < tPreviousAngle Then
                tDelta = tCurrentAngle - tPreviousAngle
            Else
                If tCurrentAngle - tPreviousAngle > 180 Then
                    tDelta = -(180 - tCurrentAngle + (180 + tPreviousAngle))
                Else
                    tDelta = tCurrentAngle - tPreviousAngle
                End If
            End If
        Else
            If tCurrentAngle > tPreviousAngle Then
                tDelta = tCurrentAngle - tPreviousAngle
            Else
                If tPreviousAngle - tCurrentAngle > 180 Then
                    tDelta = 180 + tCurrentAngle + (180 - tPreviousAngle)
                Else
                    tDelta = tCurrentAngle - tPreviousAngle
                End If
            End If
        End If
        ' Under 2 degrees it snaps exactly onto the target and unhooks, ending the easing.
        If Math.Abs(tDelta) < 2 Then
            tPreviousAngle = Angle
            Me.StopAnimating()
        Else
            ' Halves the remaining gap each frame, e.g. 0 to 90 shows 45, 67.5, 78.75 and so on.
            tPreviousAngle += tDelta * 0.5
        End If
        tPreviousAngle = FixAngle(tPreviousAngle)
        SetActualAngle(tPreviousAngle)
    End Sub

    Public Sub StartAnimating()
        ' Removing first keeps a repeated start from subscribing twice, which would run the step
        ' more than once per frame.
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
        AddHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering

    End Sub
    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub
    Public Sub SetAngle(tAngle As Double)
        ' Callers pass angles already folded by FixAngle, so only values above 180 need wrapping
        ' here.
        If tAngle = Angle Then Return
        Angle = tAngle
        If Angle > 180 Then Angle -= 360
        If Animate Then
            Me.StartAnimating()
        Else
            SetActualAngle(Angle)
        End If
    End Sub


    Public Sub SetActualAngle(Angle As Double)
        ' Rotates about the centre of the dial rather than its top-left corner.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)
    End Sub

    ''' <summary>
    ''' Mod keeps the dividend's sign, so 540 becomes 180, 200 becomes -160 and -200 becomes 160.
    ''' </summary>
    Public Function FixAngle(tAngle As Double) As Double
        tAngle = tAngle Mod 360
        If tAngle > 180 Then
            tAngle -= 360
        ElseIf tAngle < -180 Then
            tAngle += 360
        End If
        Return tAngle
    End Function

    Public Function CalculatePointerInDegrees(pt As Point) As Double

        ' Gives coordinates relative to the centre, with y made positive upward, so atan(x/y)
        ' measures clockwise from straight up.
        Dim x As Double = pt.X - ActualWidth / 2
        Dim y As Double = ActualHeight / 2 - pt.Y
        ' Avoids dividing by zero at centre height; a point level with the centre to the right
        ' then gives about 90.
        If Math.Abs(y) < 0.001 Then
            y = 0.001
            If Math.Abs(y) < 0 Then
                y = -0.01
            End If
        End If
        Dim t As Double
        t = Math.Atan(x / y)
        ' Below the centre the arctangent is off by half a turn, e.g. x = -1, y = -1 gives 45 +
        ' 180 = 225, folded to -135.
        If y < 0 Then t += Math.PI 'Add 180 degrees
        Dim ta = t * 360 / 2 / Math.PI
        ta = FixAngle(ta)
        Return ta

    End Function

    Private Sub PART_Background_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles PART_Background.MouseDown
        Dim tMouseAngle As Double
        tMouseAngle = CalculatePointerInDegrees(e.GetPosition(sender))
        ' Sets the drag reference that each move measures its delta against.
        OriginalAngle = FixAngle(tMouseAngle)
        PMouseDown = True
        ' Capture keeps moves and the release arriving even when the pointer leaves the knob.
        PART_Background.CaptureMouse()
    End Sub

    Private Sub PART_Background_MouseMove(sender As Object, e As MouseEventArgs) Handles PART_Background.MouseMove
        If PMouseDown = False Then Return
        Dim tMouseAngle As Double
        tMouseAngle = CalculatePointerInDegrees(e.GetPosition(sender))
        tMouseAngle = FixAngle(tMouseAngle)

        Dim tDegreeDelta As Double
        If OriginalAngle < 0 Then
            If tMouseAngle < OriginalAngle Then
                tDegreeDelta = tMouseAngle - OriginalAngle
            Else
                If tMouseAngle - OriginalAngle > 180 Then
                    tDegreeDelta = -(180 - tMouseAngle + (180 + OriginalAngle))
                Else
                    tDegreeDelta = tMouseAngle - OriginalAngle
                End If
            End If
        Else
            If tMouseAngle > OriginalAngle Then
                tDegreeDelta = tMouseAngle - OriginalAngle
            Else
                If OriginalAngle - tMouseAngle > 180 Then
                    tDegreeDelta = 180 + tMouseAngle + (180 - OriginalAngle)
                Else
                    tDegreeDelta = tMouseAngle - OriginalAngle
                End If
            End If
        End If
        ' Only whole degrees are applied; the remainder stays between OriginalAngle and the pointer.
        tDegreeDelta = CInt(tDegreeDelta)
        ' The new target is the stored Angle plus the step, not the raw pointer angle.
        tMouseAngle = FixAngle(Angle + tDegreeDelta)
        ' Advances the reference by only the applied step.
        OriginalAngle = FixAngle(OriginalAngle + tDegreeDelta)


        ' The sign is inverted; a move under half a degree is carried into the next one.
        If tDegreeDelta <> 0 Then RaiseEvent ValueChanged(CInt(-(tDegreeDelta)))

        SetAngle(tMouseAngle)
    End Sub

    Private Sub PART_Background_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        PART_Background.ReleaseMouseCapture()
    End Sub

    Private Sub PART_Background_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles PART_Background.MouseWheel
        Dim tDegreeDelta As Double
        ' One standard notch, where Delta equals MouseWheelDeltaForOneLine, gives 1 × 45 = 45
        ' degrees and raises ValueChanged(-45).
        tDegreeDelta = e.Delta / Mouse.MouseWheelDeltaForOneLine
        tDegreeDelta *= 45
        Dim tMouseAngle As Double
        tMouseAngle = FixAngle(Angle + tDegreeDelta)
        If tDegreeDelta <> 0 Then RaiseEvent ValueChanged(CInt(-(tDegreeDelta)))

        SetAngle(tMouseAngle)
    End Sub

End Class
