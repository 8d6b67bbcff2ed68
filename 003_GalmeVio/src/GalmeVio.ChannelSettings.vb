' Partial WPF window whose constructor loads its markup-defined layout and which holds a Windows
' Forms timer that is not configured here.
Imports GalmeVio.Settings
Imports FenvaVikRXControlAssembly
Imports System.Drawing.Drawing2D
Imports System.Threading

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms

Partial Public Class ChannelSettings
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to its Tick event; the timer stays stopped until
    ''' Enabled is set or Start is called.
    ''' </summary>
    Friend WithEvents UpdateTimer As New System.Windows.Forms.Timer

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
