' Each click on one of the 32 From and To digit controls cycles its shown value through X, 1 and
' 0, with no other state kept.
Option Strict Off
Imports System.Windows.Controls
Partial Public Class SearchControl
    Inherits UserControl

    Public Sub New()
        InitializeComponent()

    End Sub
    Private Sub DigLabel_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles From15.MouseUp, From14.MouseUp, From13.MouseUp, From12.MouseUp, From11.MouseUp, From10.MouseUp, From09.MouseUp, From08.MouseUp, From07.MouseUp, From06.MouseUp, From05.MouseUp, From04.MouseUp, From03.MouseUp, From02.MouseUp, From01.MouseUp, From00.MouseUp, To15.MouseUp, To14.MouseUp, To13.MouseUp, To12.MouseUp, To11.MouseUp, To10.MouseUp, To09.MouseUp, To08.MouseUp, To07.MouseUp, To06.MouseUp, To05.MouseUp, To04.MouseUp, To03.MouseUp, To02.MouseUp, To01.MouseUp, To00.MouseUp
        ' Content is read late-bound from an Object sender, which Option Strict Off permits; any
        ' content other than X or 1, such as empty, becomes X.
        If sender.Content = "X" Then
            sender.Content = "1"
        ElseIf sender.Content = "1" Then
            sender.Content = "0"
        Else
            sender.Content = "X"
        End If
    End Sub
End Class
