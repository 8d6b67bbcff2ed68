' A rotary dial control whose pointer turns in steps ("sectors") between -135 and +135 degrees
' from straight up. Mouse presses, drags and wheel turns on PART_Background become an angle, which
' SnapAngleToSector rounds to a sector number and SetSector applies. SetSector stores the sector,
' hands its angle to SetAngle and raises ValueChanged. When Animate is set, a per-frame rendering
' handler moves the drawn dial halfway to the target each frame until it is within 2 degrees.
' Angle holds the target, while the drawn angle lives only inside the frame handler.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


Partial Public Class Knob_Zoom
    Inherits System.Windows.Controls.UserControl

    Private Const NumberOfSectorsInValidRegion As Double = 89
    ''' <summary>
    ''' Sector angles outside these limits are rejected by SnapAngleToSector, so the dial stays
    ''' within a 270 degree sweep.
    ''' </summary>
    Private Const CCWMax As Double = -135
    Private Const CWMax As Double = 135

#Region " Public Variables "

    Public Angle As Double = 0 'An angle assigned to Value
    Public Sector As Integer 'A sector assigned to Value
    Public AnglesPerSector As Double = 270 / 88 'How many angles to jump between sectors

    ''' <summary>
    ''' Works out to about 117.33, so 360 / NumberOfSectors gives back 270 / 88 (about 3.068
    ''' degrees); sectors -44 to 44 therefore span -135 to +135.
    ''' </summary>
    Public NumberOfSectors As Double = (360 / AnglesPerSector) '

    Public Animate As Boolean = True

#Region " Timing of Changing Angles "

    '0. Detect changes in the Angle (to be over the Threshold value - can change)
    '1. ON: "StartAnimating" (in value change)
    '2. Calculate the New Animate Angle
    '3. Change (move) position of the Animate Angle
    '4. OFF: "Stop animating" - if Animate Angle reach the NEW Angle

#End Region


#End Region

#Region " Public Shared Events "
    Public Shared Event Rendering As EventHandler

#End Region


#Region " Public Events "

    Public Delegate Sub ValueChangedEventHandler(ByVal sector As Integer)
    Public Event ValueChanged As ValueChangedEventHandler


#End Region

    Public PMouseDown As Boolean = False


#Region " INITIALIZE "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

#Region " ANIMATION "

    Private Sub CompositionTarget_Rendering(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Static locals are kept per instance between frames; ShownAngle is the angle
        ' currently drawn.
        Static LocalFrame As Integer = 0
        Static ShownAngle As Double = 0

        ' Example, 0 to 30 degrees: 15, 22.5, 26.25, 28.125, then within 2 it snaps to 30 and the
        ' handler detaches itself.
        If ShownAngle = Angle Then Return

        Dim Offset As Double = Math.Abs(ShownAngle - Angle)

        If Math.Abs(ShownAngle - Angle) < 2 Then
            ShownAngle = Angle
            StopAnimating()
        ElseIf ShownAngle < Angle Then
            ShownAngle += Offset * 0.5
        Else
            ShownAngle -= Offset * 0.5
        End If

        SetActualAngle(ShownAngle)
    End Sub

    Public Sub StartAnimating()
        ' Removing first stops the handler from being attached twice when animation is restarted;
        ' a new delegate to the same method on the same instance counts as equal for removal.
        RemoveHandler CompositionTarget.Rendering, New EventHandler(AddressOf CompositionTarget_Rendering)
        AddHandler CompositionTarget.Rendering, New EventHandler(AddressOf CompositionTarget_Rendering)
    End Sub

    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, New EventHandler(AddressOf CompositionTarget_Rendering)
    End Sub

    Public Sub SetActualAngle(ByVal Angle As Double)
        ' Rotation is about the centre of PART_Dial; 0 degrees points straight up.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)
    End Sub

    Public Sub SetAngle(ByVal tAngle As Double)
        ' The comparison runs before normalising, and values above 180 are shifted into -180..180
        ' to match the pointer angles.
        If tAngle = Angle Then Return
        Angle = tAngle
        If Angle > 180 Then Angle -= 360
        If Animate = True Then
            StartAnimating()
        Else
            SetActualAngle(Angle)
        End If
    End Sub

#End Region

#Region " CALCULATIONS CONTROL "

    Public Function CalculatePointerInDegrees(ByVal pt As System.Windows.Point) As Double
        Dim AngleRadians As Double

        ' Offsets from the control's centre: OppositeLength is positive to the right,
        ' AdjacentLength positive above, so the angle counts clockwise from 12 o'clock.
        Dim OppositeLength As Double = pt.X - Me.ActualWidth / 2
        Dim AdjacentLength As Double = Me.ActualHeight / 2 - pt.Y

        Const Threshold As Double = 0.001
        ' Keeps Atan from dividing by zero; a pointer level with the centre is treated as slightly
        ' above it, giving about +90 or -90.
        If Math.Abs(AdjacentLength) < Threshold Then
            AdjacentLength = Threshold
            If Math.Abs(AdjacentLength) < 0 Then
                AdjacentLength = -0.01
            End If
        End If

        AngleRadians = Math.Atan(OppositeLength / AdjacentLength)

        ' Atan only covers -90..90, so points below the centre get 180 added. Example: 10 left and
        ' 10 below gives 45 + 180 = 225, returned as -135.
        If AdjacentLength < 0 Then AngleRadians += Math.PI

        Dim AngleDegrees As Double = AngleRadians * 360 / 2 / Math.PI

        If AngleDegrees > 180 Then AngleDegrees -= 360
        Return AngleDegrees 'Value in Degrees
    End Function

    Public Function SnapAngleToSector(ByVal tAngle As Double) As Integer

        Dim AnglesPerSector As Double = 360 / NumberOfSectors

        ' Int floors, so adding 0.5 rounds to the nearest sector: 10 / 3.068 = 3.26 gives 3 (9.2
        ' degrees); -10 gives -3.
        Dim DSector As Integer = Int(tAngle / AnglesPerSector + 0.5)
        Dim DAngle As Double = DSector * AnglesPerSector

        ' Example: 140 degrees snaps to sector 46 (141.1), beyond CWMax, so the current Sector is
        ' returned and the dial stays at its limit.
        If DAngle < CCWMax Or DAngle > CWMax Then
            Return Sector
        Else
            Return DSector
        End If

    End Function

    Public Sub SetSector(ByVal tSector As Integer)
        Dim OSector As Integer = Sector
        Dim AnglesPerSector As Double = 360 / NumberOfSectors
        Dim DAngle As Double = tSector * AnglesPerSector

        ' Repeated positions during a drag return here without moving the dial or raising
        ' ValueChanged.
        If OSector = tSector Then Return 'nothing has changed
        Sector = tSector
        SetAngle(DAngle)
        RaiseEvent ValueChanged(Sector)
    End Sub

#End Region

    Private Sub PART_Background_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles PART_Background.MouseDown
        ' Capture keeps MouseMove and MouseUp arriving while the pointer drags outside the
        ' control.
        PART_Background.CaptureMouse()
        Dim pt As Point = e.GetPosition(DirectCast(sender, IInputElement))
        Dim angle_mouse As Double = CalculatePointerInDegrees(pt)
        Dim DSector As Integer = SnapAngleToSector(angle_mouse)
        SetSector(DSector)

        PMouseDown = True
    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PART_Background.MouseMove
        If PMouseDown = False Then Exit Sub

        Dim pt As Point = e.GetPosition(DirectCast(sender, IInputElement))
        Dim angle_mouse As Double = CalculatePointerInDegrees(pt)
        Dim DSector As Integer = SnapAngleToSector(angle_mouse)

        SetSector(DSector)

    End Sub

    Private Sub PART_Background_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        PART_Background.ReleaseMouseCapture()
    End Sub

    Private Sub PART_Background_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs) Handles PART_Background.MouseWheel

        Dim AnglesPerSector As Double = 360 / NumberOfSectors
        If e.Delta > 0 Then
            Dim DSector As Integer
            ' Steps from the target Angle, not the drawn one, so quick wheel turns during an
            ' animation still advance one sector each; at a limit the snap keeps the current
            ' sector.
            DSector = SnapAngleToSector(Angle + AnglesPerSector)
            SetSector(DSector)
        Else
            Dim DSector As Integer
            DSector = SnapAngleToSector(Angle - AnglesPerSector)
            SetSector(DSector)
        End If
    End Sub

End Class
