' Implements the main WPF docking window that hosts the packet view documents and routes menu
' commands to them. Save, copy and print handlers find the active document by its element name,
' PPWindow1 to PPWindow4, and map it to index 0 to 3 for ConvertPacketsToText or
' ConvertPacketsToRTF. The window registers itself in the shared MDIHost while initializing and
' clears it on unload. Tile and cascade choices are stored in SavedVariable.TileType so that a
' resize can reapply the same layout. When the MDI host unloads, it disposes the search and filter
' dialogs, resets per-window state in SavedVariable and redraws through DrawWaves.
Imports System.Windows
Imports System.Windows.Input
Imports ActiproSoftware.Windows.Controls.Docking
Imports System.Windows.Controls
Imports System.Math
Imports System.Printing


Partial Public Class MDIWPFWindow

    ''' <summary>
    ''' Publishes this window through the shared MDIHost reference during Initialized, which WPF
    ''' raises before Loaded, so the reference is set as soon as the window's content is built.
    ''' </summary>
    Private Sub MDIWPFWindow_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        MDIHost = Me
    End Sub


    Private Sub MDIWPFWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Starts the hosted documents maximized inside the standard MDI host once the window has
        ' loaded.
        standardMdiHost.AreWindowsMaximized = True
    End Sub


    ''' <summary>
    ''' Reapplies the last tile layout after a resize because tiled positions fit the old size.
    ''' TileType 0 (cascade) is left alone, 1 tiles horizontally, 2 tiles vertically, and any other
    ''' value does nothing.
    ''' </summary>
    Private Sub MDIWPFWindow_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        If (SavedVariable.TileType <> 0) Then
            If (SavedVariable.TileType = 1) Then
                dockSite.TileDocumentsHorizontally()
            ElseIf (SavedVariable.TileType = 2) Then
                dockSite.TileDocumentsVertically()
            End If
        End If
    End Sub

    Private Sub MDIWPFWindow_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        ' Clears the shared reference so that later readers of MDIHost get Nothing rather than a
        ' window that has unloaded.
        MDIHost = Nothing
    End Sub


    Private Sub standardMdiHost_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles standardMdiHost.GotFocus
    End Sub

    Private Sub standardMdiHost_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles standardMdiHost.MouseDown
        Dim int As Integer = 10
    End Sub

    Private Sub standardMdiHost_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles standardMdiHost.MouseLeftButtonDown
        Dim int As Integer = 10
        Dim x As Boolean = Me.Focusable
    End Sub

    Private Sub standardMdiHost_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles standardMdiHost.MouseMove
        Dim int As Integer = 10
        Dim x As Boolean = Me.Focusable
    End Sub

    Private Sub standardMdiHost_PrimaryWindowChanged(ByVal sender As Object, ByVal e As ActiproSoftware.Windows.Controls.Docking.DockingWindowPropertyChangedRoutedEventArgs) Handles standardMdiHost.PrimaryWindowChanged
        Dim int As Integer = 10
    End Sub

    ''' <summary>
    ''' Writes the active packet view to a plain text file the user chooses. FilterIndex is
    ''' one-based, so 2 preselects the *.txt entry. If the active element's name matches none of the
    ''' four, the file is created empty.
    ''' </summary>
    Private Sub MenuSaveAsText_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSaveAsText.Click
        ' Any error jumps to the end label, which closes the file and reports the failure.
        On Error GoTo NoSTextSave
        Dim TextSaveDialog = New System.Windows.Forms.SaveFileDialog()
        TextSaveDialog.CheckPathExists = True
        TextSaveDialog.Filter = "All Files (*.*)|*.*|Text Files (*.txt)|*.txt"
        TextSaveDialog.FilterIndex = 2
        If TextSaveDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            WaitCursor()
            Dim SaveFileString As String = TextSaveDialog.FileName
            ' File number 1 in Output mode creates or overwrites the file. The same number is
            ' closed on both the success path and the error path, because FileOpen raises an error
            ' for a number that is still open.
            FileOpen(1, SaveFileString, OpenMode.Output)
            ' Element names map to packet indices one lower. For example, saving while PPWindow3
            ' is active writes ConvertPacketsToText(2).
            If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow1" Then
                PrintLine(1, ConvertPacketsToText(0))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow2" Then
                PrintLine(1, ConvertPacketsToText(1))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow3" Then
                PrintLine(1, ConvertPacketsToText(2))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow4" Then
                PrintLine(1, ConvertPacketsToText(3))
            End If
            FileClose(1)
            NoWaitCursor()
        End If
        Exit Sub

NoSTextSave:
        FileClose(1)
        ' Restores the normal cursor even when the failure came after WaitCursor, then shows the
        ' runtime error text.
        NoWaitCursor()
        MessageBox.Show("The file could not be saved: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Follows the same flow as the text save, but uses ConvertPacketsToRTF and file number 2, with
    ''' *.rtf preselected. PrintLine writes the RTF string unchanged, followed by a line break.
    ''' </summary>
    Private Sub MenuSaveAsRTF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSaveAsRTF.Click
        On Error GoTo NoPPSave
        Dim RTFSaveDialog = New System.Windows.Forms.SaveFileDialog()
        RTFSaveDialog.CheckPathExists = True
        RTFSaveDialog.Filter = "All Files (*.*)|*.*|RTF Files (*.rtf)|*.rtf"
        RTFSaveDialog.FilterIndex = 2
        If RTFSaveDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            WaitCursor()
            Dim SaveFileString As String = RTFSaveDialog.FileName
            FileOpen(2, SaveFileString, OpenMode.Output)
            If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow1" Then
                PrintLine(2, ConvertPacketsToRTF(0))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow2" Then
                PrintLine(2, ConvertPacketsToRTF(1))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow3" Then
                PrintLine(2, ConvertPacketsToRTF(2))
            ElseIf CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow4" Then
                PrintLine(2, ConvertPacketsToRTF(3))
            End If
            FileClose(2)
            NoWaitCursor()
        End If
        Exit Sub

NoPPSave:
        FileClose(2)
        NoWaitCursor()
        MessageBox.Show("The file could not be saved: " & Err.Description)
    End Sub

    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuPrint.Click
        ' Any error while printing jumps to the end label, which reports it.
        On Error GoTo NoPPPrint
        ' PrintDialog.ShowDialog returns a nullable Boolean. Comparing it to True treats both
        ' False (cancel) and Nothing as not printing.
        If printDialog.ShowDialog = True Then
            ' Runs one full print pass per requested copy, passing the ticket's page orientation
            ' to cmdPrintForm_Click each time. For example, CopyCount 3 calls the print routine
            ' three times.
            For i As Integer = 1 To printDialog.PrintTicket.CopyCount
                Dim x As PrintTicket = printDialog.PrintTicket
                cmdPrintForm_Click(x.PageOrientation)
            Next
        End If
        Exit Sub

NoPPPrint:
        MsgBox("Error Printing")
    End Sub

    Private Sub MenuCopy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCopy.Click
        ' Returns early when no document is active, since reading Name through the casts below
        ' would throw on Nothing.
        If dockSite.ActiveWindow Is Nothing Then Return
        ' Clears the clipboard first. If no PPWindow name matches, the clipboard ends up empty
        ' rather than holding stale content.
        My.Computer.Clipboard.Clear()
        Dim PPRTFString As String
        Dim PPTextString As String

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow1" Then
            PPRTFString = ConvertPacketsToRTF(0)
            PPTextString = ConvertPacketsToText(0)
            ' Only the plain text form is placed on the clipboard here, so a paste gives
            ' unformatted packet text.
            My.Computer.Clipboard.SetText(PPTextString)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow2" Then
            PPRTFString = ConvertPacketsToRTF(1)
            PPTextString = ConvertPacketsToText(1)
            My.Computer.Clipboard.SetText(PPTextString)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow3" Then
            PPRTFString = ConvertPacketsToRTF(2)
            PPTextString = ConvertPacketsToText(2)
            My.Computer.Clipboard.SetText(PPTextString)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow4" Then
            PPRTFString = ConvertPacketsToRTF(3)
            PPTextString = ConvertPacketsToText(3)
            My.Computer.Clipboard.SetText(PPTextString)
        End If

    End Sub

    Private Sub MenuSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSearch.Click
        ' Creates a fresh SearchWindow each time and shows it modally, so this handler does not
        ' return until the dialog closes. The instance stays in Search so it can be disposed when
        ' the MDI host unloads.
        Search = New SearchWindow
        Search.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Search.ShowDialog()
    End Sub

    Private Sub MenuFilter_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuFilter.Click
        ' Creates and shows the filter dialog the same way, keeping it in Filter_Renamed so it can
        ' be disposed when the MDI host unloads.
        Filter_Renamed = New FilterWindow
        Filter_Renamed.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Filter_Renamed.ShowDialog()
    End Sub

    Private Sub MenuTileHorizontally_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuTileHorizontally.Click
        ' Records the layout choice before tiling so that SizeChanged reapplies it after each
        ' resize.
        SavedVariable.TileType = 1
        dockSite.TileDocumentsHorizontally()
    End Sub

    Private Sub MenuTileVertically_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuTileVertically.Click
        SavedVariable.TileType = 2
        dockSite.TileDocumentsVertically()
    End Sub


    Private Sub MenuCascade_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCascade.Click
        ' Setting 0 stops resizes from retiling, which keeps the cascaded positions.
        SavedVariable.TileType = 0
        dockSite.CascadeDocuments()
    End Sub

    Private Sub MenuLarger_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuLarger.Click
        If dockSite.ActiveWindow Is Nothing Then Return
        ' Scales the active document's font by 1.25 and applies the same size to every document so
        ' they stay in step. The value is held as an Integer, so it rounds: 12 becomes 15, and 13
        ' becomes 16 (16.25 rounded).
        Dim newFontSize As Integer = CType(dockSite.ActiveWindow, Control).FontSize
        newFontSize = CInt(newFontSize * 1.25)
        For Each PPWindow As DockingWindow In dockSite.Documents
            CType(PPWindow, Control).FontSize = newFontSize
        Next
    End Sub

    Private Sub MenuSmaller_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSmaller.Click
        If dockSite.ActiveWindow Is Nothing Then Return
        Dim newFontSize As Integer = CType(dockSite.ActiveWindow, Control).FontSize
        ' Dividing by 1.25 reverses the growth only approximately because of rounding: 15 becomes
        ' 12, but 16 becomes 13 (12.8 rounded). Repeated use stops at 2, since 2 / 1.25 = 1.6
        ' rounds back to 2.
        newFontSize = CInt(newFontSize / 1.25)
        For Each PPWindow As DockingWindow In dockSite.Documents
            CType(PPWindow, Control).FontSize = newFontSize
        Next
    End Sub

    ''' <summary>
    ''' Dialog references are disposed only when a dialog was ever opened, because each is created
    ''' on first use from its menu.
    ''' </summary>
    Private Sub standardMdiHost_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles standardMdiHost.Unloaded
        If Filter_Renamed Is Nothing Then
        Else
            Filter_Renamed.Dispose()
        End If
        If Search Is Nothing Then
        Else
            Search.Dispose()
        End If
        ' Resets slots 0 to 9 of the per-window arrays: each is marked hidden and its wave start
        ' and end are set to -1. The arrays therefore need at least ten entries. DrawWaves then
        ' redraws from this cleared state.
        For i As Integer = 0 To 9
            SavedVariable.PPWindowVisible(i) = False
            SavedVariable.HWaveStart(i) = -1
            SavedVariable.HWaveEnd(i) = -1
            SavedVariable.PPWindowVisible(i) = False
        Next
        DrawWaves()

    End Sub

    ''' <summary>
    ''' Picks the active document the same way as MenuCopy, but stores the string in the Rtf
    ''' clipboard format so rich text editors paste it with formatting.
    ''' </summary>
    Private Sub MenuCopyRTF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCopyRTF.Click
        My.Computer.Clipboard.Clear()
        Dim PPRTFString As String
        Dim PPTextString As String


        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow1" Then
            PPRTFString = ConvertPacketsToRTF(0)
            PPTextString = ConvertPacketsToText(0)
            ' The Rtf format is passed explicitly. Without it, SetText would store the markup as
            ' plain characters.
            My.Computer.Clipboard.SetText(PPRTFString, System.Windows.Forms.TextDataFormat.Rtf)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow2" Then
            PPRTFString = ConvertPacketsToRTF(1)
            PPTextString = ConvertPacketsToText(1)
            My.Computer.Clipboard.SetText(PPRTFString, System.Windows.Forms.TextDataFormat.Rtf)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow3" Then
            PPRTFString = ConvertPacketsToRTF(2)
            PPTextString = ConvertPacketsToText(2)
            My.Computer.Clipboard.SetText(PPRTFString, System.Windows.Forms.TextDataFormat.Rtf)
        End If

        If CType(dockSite.ActiveWindow, FrameworkElement).Name = "PPWindow4" Then
            PPRTFString = ConvertPacketsToRTF(3)
            PPTextString = ConvertPacketsToText(3)
            My.Computer.Clipboard.SetText(PPRTFString, System.Windows.Forms.TextDataFormat.Rtf)
        End If

        Return

    End Sub
End Class
