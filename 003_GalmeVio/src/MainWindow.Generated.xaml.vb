' Declares part of a WPF window that implements IComponentConnector, with a class-wide Rendering
' event and a loaded flag.
Imports ZennoFen

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Shared, so handlers attach to the class itself and stay referenced until removed.
    ''' </summary>
    Public Shared Event Rendering As EventHandler

    Private _contentLoaded As Boolean
End Class
