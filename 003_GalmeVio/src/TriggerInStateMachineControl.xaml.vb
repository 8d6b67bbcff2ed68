#Region "Imports"
Imports System.IO.Ports
Imports System.Management
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Timers
Imports System.Windows.Interop

Imports System.Windows
Imports System.Windows.Xps.Packaging
Imports System.Windows.Controls

Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Markup
Imports System.Xml.XPath
#End Region

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Form Controls"
#End Region

End Class
