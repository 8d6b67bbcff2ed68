' Stand-in for the outside WinForms shapes library that 003 (GalmeVio) uses in FilterWindow and
' SearchWindow, which can't be had here. It holds only what their designer files use: a container
' control that draws its shapes, and line shapes.
''' <summary>A shape that a ShapeContainer draws.</summary>
Public MustInherit Class Shape
    Public Property Name As String

    Friend MustOverride Sub Draw(g As Graphics)
End Class

''' <summary>A straight line from (X1, Y1) to (X2, Y2) in its container's coordinates.</summary>
Public Class LineShape
    Inherits Shape

    Public Property BorderColor As Color = SystemColors.WindowText
    Public Property X1 As Integer
    Public Property Y1 As Integer
    Public Property X2 As Integer
    Public Property Y2 As Integer

    Friend Overrides Sub Draw(g As Graphics)
        Using pen As New Pen(BorderColor)
            g.DrawLine(pen, X1, Y1, X2, Y2)
        End Using
    End Sub
End Class

''' <summary>A control that draws the shapes it holds.</summary>
Public Class ShapeContainer
    Inherits Control

    Private ReadOnly mShapes As New List(Of Shape)

    Public ReadOnly Property Shapes As List(Of Shape)
        Get
            Return mShapes
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        For Each item As Shape In mShapes
            item.Draw(e.Graphics)
        Next
    End Sub
End Class
