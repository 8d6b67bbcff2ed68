' Both handlers stop UpdateTimer and close the window; Button1 saves the channel settings first,
' while Button2 skips saving and calls Draw.ArrangeScreen instead.
Imports System.Windows.Threading
Partial Public Class ChannelSettings
    Inherits System.Windows.Window

#Region "Finish"
    
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        ' The timer is stopped before Close so it does not keep ticking for a window that is gone.
        UpdateTimer.Stop()
        SaveChannelSettings()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        UpdateTimer.Stop()
        Draw.ArrangeScreen()
        Me.Close()
    End Sub

#End Region

End Class
