Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class Knob_OffsetSpectrum
    Inherits UserControl

    Public Event ValueChanged(sector As Integer)
    Public Shared Event Rendering As EventHandler

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' We need to handle the animation manually because we are changing RotateTransform
    ''' without using animations, otherwise it would be impossible to change its value smoothly
    ''' </summary>
    ''' <remarks></remarks>
    Public Angle As Double = 0

    Public tCount As Integer
    Public AnimationOn As Boolean = True
    Public PMouseDown As Boolean = False
    Public OriginalAngle As Double = 0
    ''' <summary>
    ''' Animation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CompositionTarget_Rendering(sender As Object, e As EventArgs)
        Static curCount As Integer = 0
        ' Holds the angle currently drawn between frames. It starts at 0, matching the unrotated
        ' dial.
        Static lastangle As Double = 0

        tCount = tCount + 1

        If lastangle = Angle Then
            Exit Sub
        End If

        ' Calculates how far is the requested angle from the actual one
        Dim newangle As Double
        newangle = Angle
        newangle = FixAngle(newangle)
        Dim deltaAngle As Double


        ' Picks the shorter arc across the ±180 seam. Example: lastangle -170 and newangle 170
        ' give -((180-170)+(180-170)) = -20, not +340.
        If lastangle < 0 Then
            '-180...0
            If newangle < lastangle Then
                'All OK
                deltaAngle = newangle - lastangle
            Else
                If newangle - lastangle > 180 Then
                    'Need to go below -180:
                    deltaAngle = -((180 - newangle) + (180 + lastangle))
                Else
                    'Move in the normal way
                    deltaAngle = newangle - lastangle
                End If
            End If

        Else
            '0....180
            If newangle > lastangle Then
                'All ok
                deltaAngle = newangle - lastangle
            Else
                ' Example: lastangle 170 and newangle -170 give 180-170+(180-170) = 20, not -340.
                If lastangle - newangle > 180 Then
                    'Need to go above 180
                    deltaAngle = 180 + newangle + (180 - lastangle)
                Else
                    'Move in the normal way
                    deltaAngle = newangle - lastangle
                End If

            End If
        End If

        ' Each frame covers half the remaining distance, so 90 degrees takes about six frames.
        ' Under 2 degrees the dial snaps to Angle and the per-frame handler is removed.
        If Math.Abs(deltaAngle) < 2 Then
            ' Avoids animation never stops at the end if value is below 1
            lastangle = Angle
            StopAnimating()
            ' Stops animation
        Else
            ' Adds half of the remaining distance to the last angle to smoothen the movement
            lastangle = lastangle + deltaAngle * 0.5
        End If

        ' Be sure angle is in range, and sets the current render transform to rotate the object
        lastangle = FixAngle(lastangle)
        SetActualAngle(lastangle)
    End Sub

    ''' <summary>
    ''' Starts animation if it is not already on
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartAnimating()
        tCount = 0
        If AnimationOn = True Then
            ' Removing first keeps repeated calls from attaching the handler twice to the shared
            ' Rendering event.
            RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
            AddHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
        Else
            SetActualAngle(Angle)
        End If
    End Sub

    ''' <summary>
    ''' Stops animation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StopAnimating()
        RemoveHandler CompositionTarget.Rendering, AddressOf CompositionTarget_Rendering
    End Sub

    ''' <summary>
    ''' Sets the requested angle as the desired one to reach, animating the dial to it
    ''' </summary>
    ''' <param name="tAngle"></param>
    ''' <remarks></remarks>
    Public Sub SetAngle(tAngle As Double)
        If tAngle = Angle Then
            Exit Sub 'No change
        End If
        Angle = tAngle
        If Angle > 180 Then
            Angle = Angle - 360
        End If
        StartAnimating()
    End Sub

    ''' <summary>
    ''' Sets the requested angle as the object's render transform angle
    ''' </summary>
    ''' <param name="Angle"></param>
    ''' <remarks></remarks>
    Public Sub SetActualAngle(Angle As Double)
        ' Rotation happens about the dial's centre.
        PART_Dial.RenderTransformOrigin = New Point(0.5, 0.5)
        PART_Dial.RenderTransform = New RotateTransform(Angle, 0, 0)
    End Sub

    ''' <summary>
    ''' Returns tAngle if it's between -179....180
    ''' </summary>
    ''' <param name="tAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FixAngle(tAngle As Double) As Double
        ' Mod keeps the sign of tAngle, so results above 180 and below -180 are wrapped. For
        ' example, 350 gives -10, 540 gives 180 and -350 gives 10.
        tAngle = tAngle Mod 360
        If tAngle > 180 Then
            tAngle = tAngle - 360
        ElseIf tAngle < -180 Then
            tAngle = tAngle + 360
        End If
        Return tAngle
    End Function

    ''' <summary>
    ''' Convert the mouse pointer coordinates to degrees, where: Up=0; Increasing clockwise
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculatePointerInDegrees(pt As Point) As Double
        Dim a = pt.X - ActualWidth / 2
        ' Screen Y grows downward, so b is positive above the centre.
        Dim b = ActualHeight / 2 - pt.Y

        'Avoids division by Zero
        If Math.Abs(b) < 0.001 Then
            b = 0.001
            If Math.Abs(b) < 0 Then
                b = -0.01
            End If
        End If


        Dim rad As Double = Math.Atan(a / b)

        ' Atan covers only -90..90, so pointers below the centre get half a turn added. Straight
        ' down gives 180.
        If b < 0 Then
            rad = rad + Math.PI
        End If
        Dim deg = rad * 360 / 2 / Math.PI
        'Makes the upper point 0 and 360 
        deg = FixAngle(deg)

        Return deg
    End Function

    '''''''''''''''''''''''''''''''
    ' USER INTERFACE EVENT HANDLING
    '''''''''''''''''''''''''''''''
    Private Sub PART_Background_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles PART_Background.MouseDown
        Dim deg = CalculatePointerInDegrees(e.GetPosition(sender))
        OriginalAngle = FixAngle(deg)

        PMouseDown = True
        ' Capture keeps move and up events coming after the pointer leaves the knob, so PMouseDown
        ' is cleared on release.
        PART_Background.CaptureMouse()
    End Sub


    Private Sub PART_Background_MouseMove(sender As Object, e As MouseEventArgs) Handles PART_Background.MouseMove
        If PMouseDown = False Then
            Exit Sub
        End If

        Dim deg = CalculatePointerInDegrees(e.GetPosition(sender))
        deg = FixAngle(deg)
        Dim deltaAngle As Double

        If OriginalAngle < 0 Then
            '-180...0
            If deg < OriginalAngle Then
                'All OK
                deltaAngle = deg - OriginalAngle
            Else
                If deg - OriginalAngle > 180 Then
                    'Need to go below -180:
                    deltaAngle = -((180 - deg) + (180 + OriginalAngle))
                Else
                    'Move in the normal way
                    deltaAngle = deg - OriginalAngle
                End If
            End If

        Else
            '0....180
            If deg > OriginalAngle Then
                'All ok
                deltaAngle = deg - OriginalAngle
            Else
                If OriginalAngle - deg > 180 Then
                    'Need to go above 180
                    deltaAngle = 180 + deg + (180 - OriginalAngle)
                Else
                    'Move in the normal way
                    deltaAngle = deg - OriginalAngle
                End If

            End If
        End If

        ' The drag change is added to the target Angle rather than the pointer angle, so grabbing
        ' the knob does not make it jump to the pointer.
        ' Only whole degrees are applied; the remainder stays between OriginalAngle and the pointer.
        deltaAngle = CInt(deltaAngle)
        deg = FixAngle(Angle + deltaAngle)
        ' Moves the reference forward so the next move measures only new movement.
        OriginalAngle = FixAngle(OriginalAngle + deltaAngle)

        If Not deltaAngle = 0 Then

            ' The event reports the change with its sign flipped, so clockwise turns arrive as
            ' negative. A drag step under half a degree is carried into the next move.
            RaiseEvent ValueChanged(CInt(-deltaAngle))
        End If
        SetAngle(deg)
    End Sub

    Private Sub PART_Background_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles PART_Background.MouseUp
        PMouseDown = False
        PART_Background.ReleaseMouseCapture()

    End Sub

    Private Sub PART_Background_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles PART_Background.MouseWheel
        ' Marked handled so the wheel does not also scroll a parent.
        e.Handled = True
        Dim delta As Double = e.Delta / Mouse.MouseWheelDeltaForOneLine
        ' One standard wheel notch (Delta 120) turns 45 degrees, an eighth of a turn. A Delta of
        ' 240 turns 90.
        delta = delta * (360 / 8)
        Dim NewAngle = FixAngle(Angle + delta)


        If Not delta = 0 Then

            RaiseEvent ValueChanged(CInt(-delta))
        End If
        SetAngle(NewAngle)

    End Sub

End Class
