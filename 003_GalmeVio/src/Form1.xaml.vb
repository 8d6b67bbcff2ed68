' Declares the main window's WPF controls as Friend WithEvents fields of a partial Window class,
' so any part of that class can handle their events with Handles clauses.
Imports System.Drawing.Bitmap
Imports System
Imports System.Windows
Imports System.Windows.Ink

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves its Handles-clause
    ''' handlers from the old control to the new one.
    ''' </summary>
    Friend WithEvents MenuTileHorizontally As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCascade As System.Windows.Controls.MenuItem
    Friend WithEvents PPHScroll As System.Windows.Controls.Primitives.ScrollBar
    Friend WithEvents PPScroll As System.Windows.Controls.Primitives.ScrollBar
    Friend WithEvents PPScrollViewer As System.Windows.Controls.ScrollViewer
    Friend WithEvents PPWindow As System.Windows.Controls.WrapPanel
    Friend WithEvents GraphingRow As System.Windows.Controls.Grid
    Friend WithEvents GridSplitter1 As System.Windows.Controls.GridSplitter
    Friend WithEvents NavigateButtons As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' Each navigation button is a Label paired with a Border rather than a Button, so handlers use
    ''' mouse events on these elements, since Label has no Click event.
    ''' </summary>
    Friend WithEvents BackButtonBack As System.Windows.Controls.Border
    Friend WithEvents BackButton As System.Windows.Controls.Label
    Friend WithEvents ForeButtonBack As System.Windows.Controls.Border
    Friend WithEvents ForwardButton As System.Windows.Controls.Label
    Friend WithEvents WaveGridScrollViewer As System.Windows.Controls.ScrollViewer
    Friend WithEvents WaveGrid As System.Windows.Controls.Canvas
    Friend WithEvents TimelineCanvas As System.Windows.Controls.Canvas
    Friend WithEvents Timestamp As System.Windows.Controls.Canvas
    Friend WithEvents PaintGridScrollViewer As System.Windows.Controls.ScrollViewer
    Friend WithEvents PaintGrid As System.Windows.Controls.Canvas
    Friend WithEvents BackgroundLayer As System.Windows.Controls.Grid
    Friend WithEvents XWindow As System.Windows.Controls.Canvas
    Friend WithEvents YWindowBorder As System.Windows.Controls.Border
    Friend WithEvents YWindow As System.Windows.Controls.Canvas
    Friend WithEvents DecodeListBox As System.Windows.Controls.StackPanel

End Class
