' A rotary knob: dragging or wheeling over PART_Background changes a target angle, and PART_Dial
' is turned toward it about its centre. SetAngle stores the target in Angle and calls
' StartAnimating, which hooks a per-frame handler that moves the shown angle half of the shortest
' signed gap each frame until the gap is under 2 degrees. Drag and wheel input also raise
' ValueChanged with whole-degree steps.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Markup

Public Class Knob_OffsetCH2

    Public Angle As Double = 0

    Public Event ValueChanged(ByVal sector As Integer)

    Public Shared Event Rendering As EventHandler

    Public tCount As Integer
    Public AnimationOn As Boolean = True

    Private Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As EventArgs)
        Static pValue As Integer = 0
        ' The angle currently shown on the dial, kept between frames so each frame continues from
        ' the last one.
        Static pAngle As Double = 0
        tCount += 1
        If pAngle = Angle Then Exit Sub
        Dim tempAngle As Double
        Dim tangle As Double = Angle
        tangle = FixAngle(tangle)
        ' This finds the shortest signed turn, wrapping across ±180. For example, pAngle -170 and
        ' target 170 differ by 340, so the result is -20, which turns the short way across the
        ' -180 boundary.
        If pAngle < 0 Then
            If tangle < pAngle Then
                tempAngle = tangle - pAngle
            Else
                If tangle - pAngle > 180 Then
                    tempAngle = -(180 - tangle + (180 + pAngle))
                Else
                    tempAngle = tangle - pAngle
                End If
            End If
        Else
            If tangle > pAngle Then
                tempAngle = tangle - pAngle
            Else
                If pAngle - tangle > 180 Then
                    tempAngle = 180 + tangle + (180 - pAngle)
                Else
                    tempAngle = tangle - pAngle
                End If
            End If
        End If

        ' A gap of 40 moves 20, 10, 5 and 2.5 over the next frames, then the 1.25 left is snapped
        ' and the frame hook is removed.
        If Math.Abs(tempAngle) < 2 Then
            pAngle = Angle
            Me.StopAnimating()
        Else
            pAngle += tempAngle * 0.5
        End If

        pAngle = FixAngle(pAngle)

        SetActualAngle(pAngle)

    End Sub

    Public Sub StartAnimating()
        tCount = 0
        If AnimationOn = True Then
            ' Removing before adding keeps a single hook, so repeated calls during a drag never
            ' step the dial twice per frame.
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
        ' An equal target returns before restarting the animation. Only values above 180 are
        ' folded here, and drag and wheel pass FixAngle results.
        If tAngle = Angle Then Exit Sub
        Angle = tAngle
        If Angle > 180 Then
            Angle -= 360
        End If


        StartAnimating()
    End Sub

    Public Sub SetActualAngle(ByVal Angle As Double)
        ' Centring the origin makes RotateTransform turn the dial about its middle.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)
    End Sub

    Public Function FixAngle(ByVal tAngle As Double) As Double
        ' Mod keeps the sign of the dividend, so 370 gives 10, 200 gives -160, and -200 gives
        ' 160.
        tAngle = tAngle Mod 360
        If tAngle > 180 Then tAngle -= 360
        If tAngle < -180 Then tAngle += 360
        Return tAngle

    End Function

    ''' <summary>
    ''' Returns pointer degrees with 0 straight up and positive clockwise. A point right of centre
    ''' gives about 90, one below gives 180, and one down-left gives 45+180=225, which folds to
    ''' -135.
    ''' </summary>
    Public Function CalculatePointerInDegrees(ByVal pt As Point) As Double
        Dim tx As Double = pt.X - Me.ActualWidth / 2
        Dim ty As Double = Me.ActualHeight / 2 - pt.Y
        Dim tAngle As Double
        ' Keeps ty away from zero so the division cannot fail when the pointer is level with the
        ' centre.
        If (Math.Abs(ty) < 0.001) Then
            ty = 0.001
            If (Math.Abs(ty) < 0) Then
                ty = -0.01
            End If
        End If
        tAngle = Math.Atan(tx / ty)
        If ty < 0 Then
            tAngle += Math.PI
        End If

        tAngle = tAngle * 360.0 / 2.0 / Math.PI

        tAngle = FixAngle(tAngle)

        Return tAngle
    End Function

    ''' <summary>
    ''' The pointer angle at the last drag event, used as the reference for measuring each move.
    ''' </summary>
    Public OriginalAngle As Double = 0
    Public PMouseDown As Boolean = False
    Private DragRemainder As Double = 0
    Private Sub PART_Background_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseDown
        Dim tAngle As Double
        tAngle = CalculatePointerInDegrees(e.GetPosition(sender))
        OriginalAngle = FixAngle(tAngle)
        PMouseDown = True
        PART_Background.CaptureMouse()
    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles PART_Background.MouseMove
        If PMouseDown = False Then Return
        Dim tDeg As Double
        Dim tangle As Double
        tangle = CalculatePointerInDegrees(e.GetPosition(sender))
        tangle = FixAngle(tangle)
        If OriginalAngle < 0 Then
            If tangle < OriginalAngle Then
                tDeg = tangle - OriginalAngle
            Else
                If tangle - OriginalAngle > 180 Then
                    tDeg = -(180 - tangle + (180 + OriginalAngle))
                Else
                    tDeg = tangle - OriginalAngle
                End If
            End If
        Else
            If tangle > OriginalAngle Then
                tDeg = tangle - OriginalAngle
            Else
                If OriginalAngle - tangle > 180 Then
                    tDeg = 180 + tangle + (180 - OriginalAngle)
                Else
                    tDeg = tangle - OriginalAngle
                End If
            End If
        End If

        Dim nangle As Double
        ' The target shifts by the pointer's motion rather than jumping to the pointer, so
        ' grabbing anywhere on the knob causes no jump.
        nangle = Angle + tDeg
        nangle = FixAngle(nangle)
        ' Moves the reference forward so the next event measures only the new motion.
        OriginalAngle += tDeg
        OriginalAngle = FixAngle(OriginalAngle)
        ' Clockwise is reported as negative, and the fraction CInt leaves is carried to the next move.
        DragRemainder += tDeg
        ' For example, 0.7 rounds to 1 and leaves -0.3 for the next move.
        Dim tStep As Integer = CInt(DragRemainder)
        If tStep <> 0 Then RaiseEvent ValueChanged(-tStep)
        DragRemainder -= tStep
        SetAngle(nangle)
    End Sub

    Private Sub PART_Background_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        PART_Background.ReleaseMouseCapture()
    End Sub


    Private Sub PART_Background_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PART_Background.MouseWheel
        ' Marks the wheel event handled so it is not passed on to other elements.
        e.Handled = True
        Dim tDeg As Double
        tDeg = e.Delta / Mouse.MouseWheelDeltaForOneLine
        ' Each notch of MouseWheelDeltaForOneLine turns 45 degrees. A delta of 120 gives 45 and
        ' reports -45.
        tDeg = tDeg * 45

        Dim nangle As Double
        nangle = Angle + tDeg
        nangle = FixAngle(nangle)

        If tDeg <> 0 Then RaiseEvent ValueChanged(CInt(-tDeg))

        SetAngle(nangle)
    End Sub

End Class
