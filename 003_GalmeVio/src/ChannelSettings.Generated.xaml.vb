Partial Public Class ChannelSettings
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Each control field is declared WithEvents, so any method with a Handles clause naming that
    ''' field is attached to its events whenever the field is assigned.
    ''' </summary>
    Friend WithEvents SDIO4DAT As System.Windows.Controls.RadioButton

    Friend WithEvents SDIOBytes As System.Windows.Controls.ComboBox

    Friend WithEvents SDIOHex As System.Windows.Controls.RadioButton

    Friend WithEvents SDIOASCII As System.Windows.Controls.RadioButton

    Friend WithEvents SDIOBinary As System.Windows.Controls.RadioButton

    Friend WithEvents CustomBus As System.Windows.Controls.TabItem

    Friend WithEvents CustomParameters As System.Windows.Controls.TextBox

    Friend WithEvents SearchBus As System.Windows.Controls.TabItem

    Friend WithEvents SearchStack As System.Windows.Controls.StackPanel

    Friend WithEvents GraphBus As System.Windows.Controls.TabItem

    Friend WithEvents GraphProtocolName As System.Windows.Controls.TextBox

    Friend WithEvents GraphFieldName As System.Windows.Controls.TextBox

    Friend WithEvents GraphHex As System.Windows.Controls.RadioButton

    ''' <summary>
    ''' Set before the XAML is loaded, so a second call to InitializeComponent returns at once
    ''' instead of running LoadComponent on this window again.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/GalmeVio;component/channelsettings.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
