' Turns presses, drags and wheel turns on a background element into a whole sector number for a
' rotary dial, and animates the dial toward that sector's angle. Mouse handlers turn a point into
' degrees with CalculatePointerInDegrees, round it with SnapAngleToSector and pass it to
' SetSector. SetSector stores the sector, calls SetAngle and raises ValueChanged. SetAngle records
' the target in Angle and hooks a per-frame callback, which eases the drawn rotation toward Angle
' and unhooks itself once close enough.
Imports System.Windows
Imports System.Windows.Media
Partial Public Class Knob_ScaleSpectrum

    Private Const NumberOfSectorsInValidRegion As Double = 45
    ''' <summary>
    ''' Snapped angles outside -135 to +135 degrees are rejected, which leaves a dead zone at the
    ''' bottom of the dial.
    ''' </summary>
    Private Const CCWMax As Double = -135
    Private Const CWMax As Double = +135

    ''------------------------------------------------------------------------------------------------------------------    
    Public Shared Event Rendering As EventHandler
    Public Event ValueChanged(ByVal sector As Integer)
    Public Angle As Double = 0
    Public Sector As Integer = 0
    Public AnglesPerSector As Double = 6.136363636363637
    ''' <summary>
    ''' This works out to about 58.67, so dividing 360 by it in the methods below gives back
    ''' AnglesPerSector.
    ''' </summary>
    Public NumberOfSectors As Double = 360 / AnglesPerSector
    '------------------------------------------------------------------------------------------------------------------
    Private Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As System.EventArgs)
        'Animates the knob.
        Static SliderActualAngle As Integer = 0
        ' ShownAngle is the angle currently drawn and persists between frames. Angle is where the dial
        ' should end up.
        Static ShownAngle As Double = 0
        If ShownAngle = Angle Then
            Exit Sub
        End If

        Dim Delta As Double = System.Math.Abs(ShownAngle - Angle)
        ' Each frame halves the remaining gap. Going from 0 to 60 gives 30, 45, 52.5, 56.25 and
        ' 58.125; the gap is then 1.875, under 2, so the dial snaps to 60 and the handler is
        ' unhooked.
        If System.Math.Abs(ShownAngle - Angle) < 2 Then
            'set actual angle to angle, stop animation
            ShownAngle = Angle
            StopAnimating()
        Else
            'reduce the loop, delta with some  factor,
            If ShownAngle < Angle Then
                ShownAngle += Delta * 0.5
            Else
                ShownAngle -= Delta * 0.5
            End If
        End If
        SetActualAngle(ShownAngle)
    End Sub
    '------------------------------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------------------------------
    Public Sub StartAnimating()
        ' Removing first keeps the handler attached only once, so repeated calls from SetAngle
        ' don't make it run several times per frame.
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
        AddHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Sub SetActualAngle(ByVal Angle As Double)
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = _
        New RotateTransform(Angle, 0, 0)
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Sub SetAngle(ByVal tAngle As Double)
        If tAngle = Angle Then
            Exit Sub
        End If
        Angle = tAngle
        ' Keeps the target in the -180 to 180 range that CalculatePointerInDegrees returns.
        If Angle > 180 Then Angle -= 360
        StartAnimating()
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Function CalculatePointerInDegrees(ByVal pt As Point) As Double
        Dim Angle As Double
        ' Offsets are taken from the control's centre with Y flipped so up is positive. The result
        ' is 0 at the top and grows clockwise.
        Dim OppSide As Double = (pt.X - (Me.ActualWidth / 2))
        Dim AdjSide As Double = ((Me.ActualHeight / 2) - pt.Y)
        ' A near-zero vertical offset is replaced to avoid dividing by zero, so a pointer level
        ' with the centre on the right gives about 90 degrees.
        If System.Math.Abs(AdjSide) < 0.001 Then
            AdjSide = 0.001
            If System.Math.Abs(AdjSide) < 0 Then AdjSide = -0.01
        End If
        Angle = System.Math.Atan(OppSide / AdjSide)
        ' Atan only covers the upper half, so points below the centre get 180 degrees added.
        ' Offsets (-10, -10) give 45 + 180 = 225, which becomes -135 below.
        If AdjSide < 0 Then Angle += Math.PI
        Dim AngleDegrees As Double = (Angle * 360) / 2 / Math.PI
        If AngleDegrees > 180 Then AngleDegrees -= 360
        Return AngleDegrees
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Public Function SnapAngleToSector(ByVal tAngle As Double) As Integer
        Dim AnglePerSector As Double = 360 / NumberOfSectors
        ' Int floors, so adding 0.5 rounds to the nearest sector. 20 degrees gives 3.26 + 0.5 =
        ' 3.76, which is sector 3, about 18.4 degrees.
        Dim NewSector As Integer = Int(tAngle / AnglePerSector + 0.5)
        Dim TAngleMax As Double = NewSector * AnglePerSector
        ' Outside the allowed sweep the current sector is kept, so dragging into the bottom gap
        ' leaves the dial where it was.
        If TAngleMax < CCWMax Or TAngleMax > CWMax Then
            Return Sector
        End If
        Return NewSector
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Public Sub SetSector(ByVal tSector As Integer)
        Dim oSector As Integer = Sector
        Dim AnglePerSector As Double = 360 / NumberOfSectors
        Dim TAngle As Double = tSector * AnglePerSector
        ' An unchanged sector skips both the animation and ValueChanged, so mouse moves within one
        ' sector raise nothing.
        If oSector <> tSector Then
            Sector = tSector
            SetAngle(TAngle)
            RaiseEvent ValueChanged(Sector)
        End If

        Return
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Function GetSector() As Integer

        Return Sector
    End Function
    Public PMouseDown As Boolean = False

    ''' <summary>
    ''' Capturing the mouse keeps MouseMove and MouseUp arriving while the pointer is outside the
    ''' background during a drag.
    ''' </summary>
    Private Sub PART_Background_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseDown
        'Lock the mouse
        PART_Background.CaptureMouse()
        Dim TAngle As Double = CalculatePointerInDegrees(e.GetPosition(sender))
        Dim NewSector As Integer = SnapAngleToSector(TAngle)
        SetSector(NewSector)
        PMouseDown = True
    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles PART_Background.MouseMove
        ' Moves only steer the dial between a press and its release.
        If PMouseDown = False Then
            Exit Sub
        End If
        Dim TAngle As Double = CalculatePointerInDegrees(e.GetPosition(sender))
        Dim NewSector As Integer = SnapAngleToSector(TAngle)
        SetSector(NewSector)
    End Sub

    Private Sub PART_Background_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        PART_Background.ReleaseMouseCapture()
    End Sub

    Private Sub PART_Background_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PART_Background.MouseWheel
        Dim AnglePerSector As Double = 360 / NumberOfSectors
        ' Report that event has been handled to prevent 
        ' propagating to parrent control.
        e.Handled = True
        If e.Delta > 0 Then
            ' Steps from the target Angle rather than the drawn one, so quick wheel turns add up.
            ' A positive delta moves one sector counterclockwise, and SnapAngleToSector refuses a
            ' step past ±135.
            Dim NewSector As Integer = SnapAngleToSector(Angle - AnglePerSector)
            SetSector(NewSector)
        Else
            Dim NewSector As Integer = SnapAngleToSector(Angle + AnglePerSector)
            SetSector(NewSector)
        End If
    End Sub
End Class
