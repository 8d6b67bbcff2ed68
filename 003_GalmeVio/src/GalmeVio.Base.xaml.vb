Imports System.Windows
Imports System.Windows.Shapes
Imports Microsoft.Win32


Partial Public Class MainWindow
    Inherits System.Windows.Window

End Class
