' Turns pointer input on a round dial into one of a fixed set of sectors and animates the dial
' toward it. Mouse presses, drags and wheel turns are converted to an angle, snapped to a sector,
' and passed to SetSector. SetSector stores the sector, sets the target Angle and raises
' ValueChanged. SetAngle then hooks the per-frame rendering callback, which eases the drawn
' rotation toward Angle and unhooks itself on arrival.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports System.Windows.Media.Animation

''' <summary>
''' Interaction logic for Knob_VDivCH1.xaml
''' </summary>
Partial Public Class Knob_VDivCH1

    Const NumberOfSectorsInValidRegion As Double = 13
    ''' <summary>
    ''' Snapped angles outside CCWMax..CWMax are rejected, so only sectors -6 through 6 are
    ''' reachable.
    ''' </summary>
    Const CCWMax As Double = -135
    Const CWMax As Double = 135


    ' The angle of the rot in degrees
    Public Angle As Double = 0
    Public Sector As Integer = 0

    Public AnglesPerSector As Double = 22.5
    ''' <summary>
    ''' 360 / 22.5 gives 16 sectors of 22.5 degrees each around the full circle.
    ''' </summary>
    Public NumberOfSectors As Double = 360 / AnglesPerSector
    Public Shared Event Rendering As EventHandler
    ' Declare the event.
    Public Event ValueChanged(ByVal sector As Integer)
    Public PMouseDown As Boolean = False


    ''' <summary>
    ''' Runs once per rendered frame while hooked. The static ActualAngle keeps the drawn angle
    ''' between frames and moves half the remaining gap each time. For example, going from 0 to 90
    ''' it draws 45, 67.5, 78.75 and so on, then jumps to 90 once the gap is under 2 degrees.
    ''' </summary>
    Private Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As EventArgs)

        ' Slowly approach the ActualAngle to the Angle
        Static ActualAngle As Double = 0
        Static counter As Integer = 0

        If ActualAngle = Angle Then Exit Sub
        Dim diff As Double = Math.Abs(ActualAngle - Angle)
        If Math.Abs(ActualAngle - Angle) < 2 Then
            ActualAngle = Angle
            StopAnimating()
        Else
            If ActualAngle < Angle Then
                ActualAngle += diff * 0.5
            Else
                ActualAngle -= diff * 0.5
            End If
        End If
        SetActualAngle(ActualAngle)
    End Sub

    '-- START ANIMATING
    Public Sub StartAnimating()
        ' Removing first keeps repeated calls from attaching the handler more than once.
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
        AddHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub

    '-- STOP ANIMATING
    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub

    '-- SET ACTUAL ANGLE
    Public Sub SetActualAngle(ByVal Angle As Double)
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)
    End Sub

    ' Sets discrete angle for knob
    Public Sub SetAngle(ByVal tAngle As Double)
        If tAngle = Angle Then Exit Sub
        Angle = tAngle
        ' Keeps the target in the same -180..180 range that CalculatePointerInDegrees returns.
        If Angle > 180 Then Angle -= 360
        StartAnimating()

    End Sub

    ' Returns mouse pos in reference to the image
    Public Function CalculatePointerInDegrees(ByVal pt As Point) As Double
        Dim Rad As Double
        Dim dx As Double = pt.X - Me.ActualWidth / 2
        Dim dy As Double = Me.ActualHeight / 2 - pt.Y
        ' Stops a division by zero when the pointer is level with the center.
        If Math.Abs(dy) < 0.001 Then
            dy = 0.001
            If Math.Abs(dy) < 0 Then dy = -0.01
        End If
        Rad = Math.Atan(dx / dy)
        ' Atan only covers the upper half, so points below the center are shifted by half a turn.
        If dy < 0 Then Rad += Math.PI
        Dim Angle As Double = Rad * 360 / 2 / Math.PI
        If Angle > 180 Then Angle -= 360
        Return Angle
    End Function


    Public Function SnapAngleToSector(ByVal tAngle As Double) As Integer

        Dim DEG_PER_SECTOR As Double = 360 / (NumberOfSectors)
        ' Int floors, so adding 0.5 rounds to the nearest sector. For example, 50 / 22.5 + 0.5 =
        ' 2.72, which gives sector 2 at 45 degrees.
        Dim tSector As Integer = CType(Int(tAngle / DEG_PER_SECTOR + 0.5), Integer)

        Dim NewAngle As Double = tSector * DEG_PER_SECTOR
        ' An angle past either stop, such as 170 snapping to 180, keeps the current sector
        ' instead.
        If ((NewAngle < CCWMax) Or (NewAngle > CWMax)) Then


            Return Sector
        Else
            Return tSector
        End If
    End Function


    Public Sub SetSector(ByVal tSector As Integer)
        Dim iLastSector As Integer = Sector
        Dim DEG_PER_SECTOR As Double = 360 / (NumberOfSectors)
        Dim NewAngle As Double = tSector * DEG_PER_SECTOR

        ' Same-sector drags therefore neither restart the animation nor raise ValueChanged.
        If iLastSector = tSector Then Exit Sub

        Sector = tSector
        SetAngle(NewAngle)
        RaiseEvent ValueChanged(Sector)

    End Sub

    Public Function GetSector() As Integer
        Return Sector
    End Function

    Private Sub PART_Background_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseDown

        ' Capturing the mouse lets drags keep updating the dial after the pointer leaves the
        ' background.
        PART_Background.CaptureMouse()
        Dim N_alpha As Double = CalculatePointerInDegrees(e.GetPosition(sender))
        Dim tSector As Integer = SnapAngleToSector(N_alpha)
        SetSector(tSector)
        PMouseDown = True
    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles PART_Background.MouseMove
        If PMouseDown = False Then Exit Sub
        Dim N_alpha As Double = CalculatePointerInDegrees(e.GetPosition(sender))
        Dim tSector As Integer = SnapAngleToSector(N_alpha)
        SetSector(tSector)
    End Sub


    Private Sub PART_Background_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False

        PART_Background.ReleaseMouseCapture()
    End Sub

    Private Sub PART_Background_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PART_Background.MouseWheel
        Dim DEG_PER_SECTOR As Double = 360 / (NumberOfSectors)
        e.Handled = True
        ' Wheel-up steps one sector counterclockwise from the target Angle, not the drawn one.
        ' Snapping holds the dial at the stops.
        If e.Delta > 0 Then
            Dim newSector As Integer = SnapAngleToSector(Angle - DEG_PER_SECTOR)
            SetSector(newSector)
        Else

            Dim newSector As Integer = SnapAngleToSector(Angle + DEG_PER_SECTOR)
            SetSector(newSector)
        End If

    End Sub

End Class
