' A WPF rotary knob whose dial snaps to discrete sectors and is turned by mouse press, drag or
' wheel. A pointer position becomes an angle in CalculatePointerInDegrees, SnapAngleToSector
' rounds that angle to a sector limited to ±135 degrees, and SetSector stores the sector, raises
' ValueChanged and sets the target Angle. SetAngle hooks the per-frame Rendering event, and its
' handler eases the displayed rotation toward Angle, then unhooks itself once close enough.
' PMouseDown and mouse capture tie the press, drag and release handlers together.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


Public Class Knob_VDivCH2

    Private Const NumberOfSectorsInValidRegion As Double = 13
    Private Const CCWMax As Double = -135               'maximum knob values
    Private Const CWMax As Double = +135

    Public Event ValueChanged(ByVal sector As Integer)
    Public Angle As Double = 0
    Public Sector As Integer
    Public AnglesPerSector As Double = 22.5
    ''' <summary>
    ''' 360 / 22.5 gives 16 sectors of 22.5 degrees each.
    ''' </summary>
    Public NumberOfSectors As Double = 360 / AnglesPerSector
    Public Shared Event Rendering As EventHandler
    Public PMouseDown As Boolean = False

    Public Sub New()

        'start new knob object
        Me.InitializeComponent()

    End Sub

    Private Sub CompositionTarget_Rendering(ByVal sender As Object, ByVal e As EventArgs)

        ' Static keeps the angle currently shown across frames, while Angle holds the target.
        Static StartingAngle As Double = 0  'set the starting angle for animation
        Dim difference As Double

        If StartingAngle = Angle Then
            Return
        End If
        difference = Math.Abs(StartingAngle - Angle)
        If Math.Abs(StartingAngle - Angle) < 2 Then
            StartingAngle = Angle
            StopAnimating()

        ElseIf StartingAngle < Angle Then
            ' Each frame closes half the remaining gap, so going from 0 to 90 shows 45, 67.5,
            ' 78.75 and so on until the gap is under 2 degrees.
            StartingAngle += difference * 0.5

        Else
            StartingAngle -= difference * 0.5
        End If

        SetActualAngle(StartingAngle)

    End Sub

    Public Sub StartAnimating()

        ' Removing before adding keeps a single subscription, so repeated calls do not speed up
        ' the easing.
        RemoveHandler System.Windows.Media.CompositionTarget.Rendering, _
                 New System.EventHandler(AddressOf Me.CompositionTarget_Rendering)
        AddHandler System.Windows.Media.CompositionTarget.Rendering, _
                 New System.EventHandler(AddressOf Me.CompositionTarget_Rendering)

    End Sub

    Public Sub StopAnimating()

        RemoveHandler System.Windows.Media.CompositionTarget.Rendering, _
                 New System.EventHandler(AddressOf Me.CompositionTarget_Rendering)

    End Sub

    Public Sub SetActualAngle(ByVal Angle As Double)

        ' Rotates the dial about its own centre.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)

    End Sub

    Public Sub SetAngle(ByVal tAngle As Double)
        'Turn it off because it is already set
        If tAngle = Angle Then
            Return
        End If

        Angle = tAngle

        ' Keeps the target within -180 to 180, the same range CalculatePointerInDegrees returns.
        If Angle > 180 Then
            Angle -= 360
        End If

        StartAnimating()

    End Sub

    Public Function CalculatePointerInDegrees(ByVal pt As Point) As Double

        Dim returnValue As Double
        Dim x As Double
        Dim y As Double
        Dim PointerAngle As Double

        ' Coordinates are relative to the control centre with y pointing up, so the angle is
        ' measured clockwise from straight up.
        x = pt.X - (Me.ActualWidth / 2)
        y = (Me.ActualHeight / 2) - pt.Y

        ' Avoids dividing by zero when the pointer is level with the centre.
        If (Math.Abs(y) < 0.001) Then
            y = 0.001
            If (Math.Abs(y) < 0) Then y = -0.01
        End If

        returnValue = Math.Atan(x / y)
        ' Atan only covers -90 to 90, so points below the centre get 180 added: x=10 and y=-10
        ' give -45 + 180 = 135.
        If (y < 0) Then returnValue += Math.PI
        PointerAngle = (returnValue * 360) / 2 / Math.PI
        ' Maps 180 to 270 onto -180 to -90.
        If (PointerAngle > 180) Then PointerAngle -= 360
        Return PointerAngle

    End Function

    Public Function SnapAngleToSector(ByVal tAngle As Double) As Integer

        Dim AngleDegrees As Double
        Dim snapSector As Integer
        Dim dialAngle As Double

        AngleDegrees = 360 / NumberOfSectors
        ' Rounds to the nearest sector: 50 / 22.5 + 0.5 = 2.72 floors to 2 (45 degrees), and -50
        ' gives -1.72, which floors to -2.
        snapSector = CInt(Int((tAngle / AngleDegrees) + 0.5))
        dialAngle = (snapSector * AngleDegrees)

        ' Outside ±135 the current sector is kept, so 150 rounds to 7 (157.5 degrees) and the dial
        ' stays put.
        If dialAngle < CCWMax Or dialAngle > CWMax Then Return Sector
        Return (snapSector)

    End Function

    Public Sub SetSector(ByVal tSector As Integer)

        Dim previousSector As Integer
        Dim theta As Double
        Dim dialAngle As Double

        previousSector = Sector
        theta = 360 / NumberOfSectors
        dialAngle = tSector * theta

        ' ValueChanged and the animation only fire on a real change.
        If previousSector <> tSector Then
            Sector = tSector
            SetAngle(dialAngle)
            RaiseEvent ValueChanged(Sector)
        End If

    End Sub

    Private Sub PART_Background_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseDown

        Dim Ptr As Point

        ' Capture keeps move events arriving when the pointer leaves the knob during a drag.
        PART_Background.CaptureMouse()
        Ptr = e.GetPosition(CType(sender, IInputElement))
        Dim pointerAngle As Double = CalculatePointerInDegrees(Ptr)
        Dim newSector As Integer = SnapAngleToSector(pointerAngle)
        SetSector(newSector)
        PMouseDown = True

    End Sub

    Private Sub PART_Background_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles PART_Background.MouseMove

        Dim Ptr As Point

        ' Only drags that started with a press on the background turn the knob.
        If PMouseDown = False Then Return
        Ptr = e.GetPosition(CType(sender, IInputElement))
        Dim pointerAngle As Double = CalculatePointerInDegrees(Ptr)
        Dim newSector As Integer = SnapAngleToSector(pointerAngle)
        SetSector(newSector)

    End Sub

    Private Sub PART_Background_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PART_Background.MouseUp

        PMouseDown = False
        PART_Background.ReleaseMouseCapture()

    End Sub

    Private Sub PART_Background_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PART_Background.MouseWheel

        Dim AngleDegrees As Double

        AngleDegrees = (360 / NumberOfSectors)
        e.Handled = True

        ' Wheel-up turns one sector counter-clockwise. The step starts from the target Angle, not
        ' the displayed angle, so fast wheel turns do not lose steps.
        If e.Delta > 0 Then
            Dim newSector As Integer = SnapAngleToSector(Angle - AngleDegrees)
            SetSector(newSector)
        Else
            Dim newSector As Integer = SnapAngleToSector(Angle + AngleDegrees)
            SetSector(newSector)
        End If

    End Sub

End Class
