' Event handlers for the main window's tool controls and menus, each writing settings into
' SavedVariable (and some window fields) and then calling a shared routine such as
' SetupSigGenDigital, ArrangeScreen or DrawAllPackets to apply them. The digital signal generator
' controls copy their values into SavedVariable first, so SetupSigGenDigital must run after that
' write. Packet presenter navigation shares HighlightedPacket and PPScroll: wheel and search
' handlers clamp HighlightedPacket to the scrollbar range and assign it to PPScroll.Value, and
' PPScroll_ValueChanged then redraws the packets. Other handlers export packets to files or the
' clipboard, print, open search and filter dialogs, keep two scroll viewers in step and set
' tiling, font size, HF reject and gate options.
Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub _Fast_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles _Fast.MouseDown

        'zoom to fit
        SavedVariable.SizeScrollValue = CInt(Form1.SizeScroll.Minimum)
        ' Both scroll values are stored before ArrangeScreen so the new layout uses them.
        SavedVariable.SpeedScrollValue = 9
        ArrangeScreen()
        ' The centre is half the total sample count. CLng rounds half to even, so 1001 samples
        ' gives 500.5, which becomes 500.
        Dim CenterSample As Long = CLng(SavedVariable.ActualNumberOfSamples / 2)
        ' Runs after ArrangeScreen so centring uses the rearranged screen.
        CenterScreenAroundSample(CenterSample)

    End Sub

    Private Sub SigGenFileBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SigGenFileBrowseButton.Click

        Dim File As System.Windows.Forms.OpenFileDialog
        Dim FileName As String

        File = New System.Windows.Forms.OpenFileDialog
        ' The dialog result is not checked. A cancelled dialog leaves FileName empty, and the next
        ' line returns on that.
        File.ShowDialog()
        FileName = File.FileName
        If FileName = "" Then Exit Sub

        'parse file
        SavedVariable.DGenCustomLength = ParseDigitalSignalGenerator(FileName, SavedVariable.DGenCustomData)
        If SavedVariable.DGenCustomLength < 0 Then
            MsgBox("Error Parsing File")
        Else
            ' The flag is cleared before SetupSigGenDigital so that call sees it as False for the
            ' newly parsed file.
            DidWeAlreadyLoadThisPattern = False
            ' The generator frequency is taken from the first element of the parsed data, not from
            ' the frequency text box.
            SavedVariable.DDGenFrequency = SavedVariable.DGenCustomData(0)
            SavedVariable.DGenFilename = FileName
            Call SetupSigGenDigital()
        End If

    End Sub

    ''' <summary>
    ''' Each PWM button copies the GUI fields into the globals before setup, because
    ''' SetupSigGenDigital works from the saved values rather than the controls.
    ''' </summary>
    Private Sub PWM1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM1.Click
        CopyDigitalSigGenGUIToGlobals()
        Call SetupSigGenDigital()
    End Sub

    Private Sub PWM2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM2.Click
        CopyDigitalSigGenGUIToGlobals()
        Call SetupSigGenDigital()
    End Sub

    Private Sub PWM3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM3.Click
        CopyDigitalSigGenGUIToGlobals()
        Call SetupSigGenDigital()
    End Sub

    Private Sub PWM4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM4.Click
        CopyDigitalSigGenGUIToGlobals()
        Call SetupSigGenDigital()
    End Sub

    Private Sub PWM5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PWM5.Click
        CopyDigitalSigGenGUIToGlobals()
        Call SetupSigGenDigital()
    End Sub

    Private Sub GenerateDigitalOnButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles GenerateDigitalOnButton.Click

        ' Skips clicks raised before the controls finish initialising, so start-up cannot toggle
        ' the generator.
        If ControlsInitialized = False Then Exit Sub
        ' The button is a toggle: each click flips the on state, and setup then applies it.
        SavedVariable.DigitalGeneratorOn = Not SavedVariable.DigitalGeneratorOn
        Call SetupSigGenDigital()

    End Sub

    Private Sub DSigGenSampleFrequency_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles DSigGenSampleFrequency.TextChanged

        ' Runs on every keystroke. Val reads only the leading number, so "12k" gives 12, and empty
        ' or non-numeric text gives 0, which is stored and applied at once.
        SavedVariable.DDGenFrequency = CSng(Val(DSigGenSampleFrequency.Text))
        Call SetupSigGenDigital()

    End Sub

    Private Sub LoopCheckbox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LoopCheckbox.Click

        ' GetValueOrDefault turns an indeterminate (Nothing) check state into False.
        If LoopCheckbox.IsChecked.GetValueOrDefault = True Then SavedVariable.DGenLoop = True Else SavedVariable.DGenLoop = False
        Call SetupSigGenDigital()

    End Sub

    Private Sub WaitTCheckbox_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles WaitTCheckbox.Checked

    End Sub

    Private Sub WaitTCheckbox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles WaitTCheckbox.Click

        ' As with the loop box, an indeterminate state counts as unchecked.
        If WaitTCheckbox.IsChecked.GetValueOrDefault = True Then SavedVariable.DGenWaitT = True Else SavedVariable.DGenWaitT = False
        Call SetupSigGenDigital()

    End Sub

    Private Sub TRiseCheckbox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TRiseCheckbox.Click

        If TRiseCheckbox.IsChecked.GetValueOrDefault = True Then SavedVariable.DGenTRise = True Else SavedVariable.DGenTRise = False
        Call SetupSigGenDigital()

    End Sub

    ''' <summary>
    ''' The internal and external clock handlers write opposite values to the same flag, so the last
    ''' one clicked wins.
    ''' </summary>
    Private Sub DSigGenInternalSampleClock_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DSigGenInternalSampleClock.Click

        SavedVariable.DGenExtClock = False
        Call SetupSigGenDigital()

    End Sub

    Private Sub DSigGenExternalClock_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DSigGenExternalClock.Click

        SavedVariable.DGenExtClock = True
        Call SetupSigGenDigital()

    End Sub

    Private Sub CountOn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CountOn.Click
        ' In demo mode the pulse counter handlers return before touching hardware.
        If DemoMode = True Then Exit Sub
        ProcessPulseCountButtons()
    End Sub

    Private Sub CountClear_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CountClear.Click
        If DemoMode = True Then Exit Sub
        ' The register write comes before ProcessPulseCountButtons, so the button state is applied
        ' after the count is cleared.
        WriteRXReg(98, 2)    'Clear
        ProcessPulseCountButtons()
    End Sub

    Private Sub LogButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LogButton.Click

        ' Logging acts as a toggle. On the enable path it becomes True after GetLogFilename
        ' returns, whatever that call did.
        If Logging = True Then
            Logging = False
        Else

            Call GetLogFilename()
            Logging = True

        End If

    End Sub
    Private Sub CreateSpectrum_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CreateSpectrum.Click

        ' The relative name resolves against the current working directory. OpenMode.Output
        ' replaces any existing file, and only the header row is written.
        FileOpen(1, "Spectrum.csv", OpenMode.Output)
        Print(1, "Frequency Center, Amplitude(mv)" & vbCrLf)
        FileClose(1)

    End Sub

    Private Sub Spectrum_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs)

    End Sub

    Private Sub TestMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TestMenu.Click


        ' Packets are loaded first so the redraw has data. It starts with packet 0 highlighted.
        LoadAllPackets()
        DrawAllPackets(0)

    End Sub


    Private Sub MenuSaveAsText_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSaveAsText.Click

        ' Any error jumps to L0, which closes the file and reports the failure.
        On Error GoTo L0
        Dim myDialog As System.Windows.Forms.SaveFileDialog
        Dim strMsg As String
        Dim i As Integer
        Dim Filename As String
        Dim s As String


        myDialog = New System.Windows.Forms.SaveFileDialog
        myDialog.CheckPathExists = True
        myDialog.Filter = "All Files (*.*)|*.*|Text Files (*.txt)|*.txt"
        myDialog.FilterIndex = 2
        ' A cancelled dialog returns before WaitCursor, so the cursor never needs restoring on
        ' that path.
        If myDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        'Wait cursor....
        WaitCursor()

        Filename = myDialog.FileName

        'Convert packets to text
        Dim PresenterIndex As Byte = 0
        ' The text is built before the file is opened, so a conversion failure reaches L0 with no
        ' file open.
        s = ConvertPacketsToText(PresenterIndex)


        'create file
        FileOpen(1, Filename, OpenMode.Output)

        'write text to file
        Print(1, s)

        'close file
        FileClose(1)

        'No Wait cursor....
        NoWaitCursor()

        Exit Sub
' The handler closes the file and restores the cursor, so a failure after WaitCursor does not
' leave the wait cursor showing.
L0:
        FileClose(1)
        NoWaitCursor()
        MsgBox("Error Saving File")
    End Sub


    ''' <summary>
    ''' Same flow as the text export, but it uses file number 2 and opens the file before
    ''' conversion. PrintLine also adds a trailing line break, which Print in the text export does
    ''' not.
    ''' </summary>
    Private Sub MenuSaveAsRTF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSaveAsRTF.Click

        ' Any error jumps to L0, which closes the file and reports the failure.
        On Error GoTo L0
        Dim myDialog As System.Windows.Forms.SaveFileDialog
        Dim strMsg As String
        Dim i As Integer
        Dim Filename As String
        Dim s As String


        myDialog = New System.Windows.Forms.SaveFileDialog
        myDialog.CheckPathExists = True
        myDialog.Filter = "All Files (*.*)|*.*|RTF Files (*.rtf)|*.rtf"
        myDialog.FilterIndex = 2
        If myDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        'Wait cursor....
        WaitCursor()

        Filename = myDialog.FileName

        'create file
        FileOpen(2, Filename, OpenMode.Output)

        'Convert packets to RTF
        Dim PresenterIndex As Byte = 0
        ' A conversion error here jumps to L0 while file 2 is open, and L0 closes it.
        s = ConvertPacketsToRTF(PresenterIndex)
        'write RTF to file
        PrintLine(2, s)

        'close file
        FileClose(2)

        'No Wait cursor....
        NoWaitCursor()

        Exit Sub
L0:
        FileClose(2)
        NoWaitCursor()
        MsgBox("Error Saving File")
    End Sub

    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuPrint.Click

        Dim i As Object
        Dim k As Object

        'show print dialog
        On Error GoTo L0
        ' The WPF dialog returns a nullable Boolean, so only an explicit OK counts. Cancel or
        ' Nothing skips printing.
        If printDialog.ShowDialog() = True Then
            ' The form is printed once per requested copy. A CopyCount of 3 makes three calls with
            ' the chosen page orientation.
            For i = 1 To printDialog.PrintTicket.CopyCount
                cmdPrintForm_Click(printDialog.PrintTicket.PageOrientation)
            Next
        End If

        Exit Sub

L0:
        MsgBox("Error Printing")

    End Sub

    Private Sub MenuSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSearch.Click

        ' A new search window is created on each click. ShowDialog is modal and blocks this
        ' handler until the window closes.
        Search = New SearchWindow
        Search.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Search.ShowDialog()

    End Sub


    Private Sub MenuTileVertically_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuTileVertically.Click

        ' TileType codes as used here: 0 cascade, 1 horizontal, 2 vertical. These handlers only
        ' store the value and trigger no redraw.
        SavedVariable.TileType = 2

    End Sub

    Private Sub MenuTileHorizontally_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuTileHorizontally.Click

        SavedVariable.TileType = 1

    End Sub


    Private Sub MenuFilter_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuFilter.Click

        ' Like search, a fresh modal filter window is created on each click.
        Filter_Renamed = New FilterWindow
        Filter_Renamed.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Filter_Renamed.ShowDialog()

    End Sub


    Private Sub MenuCascade_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCascade.Click

        SavedVariable.TileType = 0

    End Sub

    Private Sub MenuLarger_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuLarger.Click

        ' The font grows by 10% and redraws around the current highlight. Larger then Smaller
        ' returns to about the same size, for example 10 to 11 and back to 10.
        PPFontSize *= 1.1
        DrawAllPackets(HighlightedPacket)

    End Sub

    Private Sub MenuSmaller_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuSmaller.Click

        PPFontSize /= 1.1
        DrawAllPackets(HighlightedPacket)

    End Sub

    Private Sub MenuCopy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCopy.Click

        Dim s As String
        Dim rtf As String
        Dim PresenterIndex As Byte = 0

        ' The clipboard is cleared first, so only the format set below remains on it. This handler
        ' places plain text; the RTF handler places RTF.
        My.Computer.Clipboard.Clear()

        'Convert packets to RTF and to text
        rtf = ConvertPacketsToRTF(PresenterIndex)
        PresenterIndex = 0
        s = ConvertPacketsToText(PresenterIndex)

        My.Computer.Clipboard.SetText(s)

    End Sub
    Private Sub MenuCopyRTF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCopyRTF.Click

        Dim s As String
        Dim rtf As String
        Dim PresenterIndex As Byte = 0

        My.Computer.Clipboard.Clear()

        'Convert packets to RTF and to text
        rtf = ConvertPacketsToRTF(PresenterIndex)
        PresenterIndex = 0
        s = ConvertPacketsToText(PresenterIndex)

        ' TextDataFormat.Rtf lets paste targets that accept rich text receive the formatted
        ' version.
        My.Computer.Clipboard.SetText(rtf, System.Windows.Forms.TextDataFormat.Rtf)

    End Sub

    Private Sub WaveGridScrollViewer_ScrollChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs) Handles WaveGridScrollViewer.ScrollChanged

        ' The inequality check stops the loop. Scrolling one viewer fires the other viewer's
        ' ScrollChanged, which then finds equal offsets and does nothing.
        If Form1.PaintGridScrollViewer.VerticalOffset <> Form1.WaveGridScrollViewer.VerticalOffset Then
            Form1.PaintGridScrollViewer.ScrollToVerticalOffset(Form1.WaveGridScrollViewer.VerticalOffset)
        End If

    End Sub

    Private Sub PaintGridScrollViewer_ScrollChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs) Handles PaintGridScrollViewer.ScrollChanged

        ' Mirror of the handler above, so either viewer can drive the vertical position.
        If Form1.PaintGridScrollViewer.VerticalOffset <> Form1.WaveGridScrollViewer.VerticalOffset Then
            Form1.WaveGridScrollViewer.ScrollToVerticalOffset(Form1.PaintGridScrollViewer.VerticalOffset)
        End If

    End Sub


    Private Sub PacketPresenterMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PacketPresenterMenu.Click

        ' Only a height of 0 is acted on. Any other height is left as is, so the menu never
        ' resizes a presenter that is already showing.
        If SavedConfig.PPHeight = 0 Then
            SavedConfig.PPHeight = 300
            ArrangeScreen()
            DrawWaves()
        End If

    End Sub


    Private Sub PPWindow_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PPWindow.MouseWheel

        Dim NextPacket As Integer
        Dim MyFilter As Integer

        'search up or down, depending on scroll direction
        If e.Delta < 0 Then ' wheel was moved down

            MyFilter = 0

            'search for match
            If SavedVariable.FilterOn(MyFilter) = True Then
                NextPacket = NextMatch(MyFilter, HighlightedPacket, SavedVariable.FilterLabel1(MyFilter), SavedVariable.FilterValue1(MyFilter), SavedVariable.FilterOp1(MyFilter), SavedVariable.FilterLabel2(MyFilter), SavedVariable.FilterValue2(MyFilter), SavedVariable.FilterOp2(MyFilter), SavedVariable.FilterLabel3(MyFilter), SavedVariable.FilterValue3(MyFilter), SavedVariable.FilterOp3(MyFilter), SavedVariable.FilterLabel4(MyFilter), SavedVariable.FilterValue4(MyFilter), SavedVariable.FilterOp4(MyFilter), SavedVariable.FilterOperator(MyFilter))
            Else
                ' With the filter off, empty labels and zero operators are passed, so NextMatch
                ' decides what counts as a match with no criteria.
                NextPacket = NextMatch(MyFilter, HighlightedPacket, "", "", 0, "", "", 0, "", "", 0, "", "", 0, 0)
            End If

        Else
            MyFilter = 0

            'search for match
            If SavedVariable.FilterOn(MyFilter) = True Then
                NextPacket = PreviousMatch(MyFilter, HighlightedPacket, SavedVariable.FilterLabel1(MyFilter), SavedVariable.FilterValue1(MyFilter), SavedVariable.FilterOp1(MyFilter), SavedVariable.FilterLabel2(MyFilter), SavedVariable.FilterValue2(MyFilter), SavedVariable.FilterOp2(MyFilter), SavedVariable.FilterLabel3(MyFilter), SavedVariable.FilterValue3(MyFilter), SavedVariable.FilterOp3(MyFilter), SavedVariable.FilterLabel4(MyFilter), SavedVariable.FilterValue4(MyFilter), SavedVariable.FilterOp4(MyFilter), SavedVariable.FilterOperator(MyFilter))

            Else
                NextPacket = PreviousMatch(MyFilter, HighlightedPacket, "", "", 0, "", "", 0, "", "", 0, "", "", 0, 0)
            End If

        End If

        'if match not found then exit
        If NextPacket < 0 Then
            Exit Sub
        End If


        'change to the match
        HighlightedPacket = NextPacket

        'maybe our scroll bar will be at the max of min... check..
        If HighlightedPacket > PPScroll.Maximum Then HighlightedPacket = CInt(PPScroll.Maximum)
        If HighlightedPacket < PPScroll.Minimum Then HighlightedPacket = CInt(PPScroll.Minimum)

        'scroll through all packets, updating their backcolor and select the highlighted one
        PPScroll.Value = HighlightedPacket


    End Sub

    Private Sub PPScroll_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles PPScroll.ValueChanged

        'set highlighted packet and re-draw all windows
        HighlightedPacket = CInt(PPScroll.Value)
        DrawAllPackets(HighlightedPacket)

    End Sub

    Private Sub PPScrollViewer_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PPScrollViewer.MouseWheel

        ' One standard wheel notch is 120, so one notch up (+120) moves back one packet and two
        ' notches down (-240) move forward two. A Delta of 60 from packet 5 gives 4.5, which CInt
        ' rounds to 4.
        HighlightedPacket = CInt(HighlightedPacket - e.Delta / 120)

        'maybe our scroll bar will be at the max of min... check..
        If HighlightedPacket > PPScroll.Maximum Then HighlightedPacket = CInt(PPScroll.Maximum)
        If HighlightedPacket < PPScroll.Minimum Then HighlightedPacket = CInt(PPScroll.Minimum)

        'scroll through all packets, updating their backcolor and select the highlighted one
        PPScroll.Value = HighlightedPacket

    End Sub

    Private Sub PPBorder_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles PPBorder.MouseWheel

        ' Same stepping and clamping as the scroll viewer handler, so the wheel also works over
        ' the border.
        HighlightedPacket = CInt(HighlightedPacket - e.Delta / 120)

        'maybe our scroll bar will be at the max of min... check..
        If HighlightedPacket > PPScroll.Maximum Then HighlightedPacket = CInt(PPScroll.Maximum)
        If HighlightedPacket < PPScroll.Minimum Then HighlightedPacket = CInt(PPScroll.Minimum)

        'scroll through all packets, updating their backcolor and select the highlighted one
        PPScroll.Value = HighlightedPacket

    End Sub

    Private Sub PPHScroll_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles PPHScroll.ValueChanged

        ' The sync is one way only: the horizontal scrollbar sets the viewer's offset, but nothing
        ' here updates the bar from the viewer.
        Form1.PPScrollViewer.ScrollToHorizontalOffset(PPHScroll.Value)

    End Sub

    Private Sub HFRejectMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HFRejectMenu.Click

        SavedVariable.HFReject = True
        ' The flag is saved before ArrangeScreen so the rearranged screen reflects it.
        ArrangeScreen()

    End Sub


    Private Sub HFRejectDisabledMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HFRejectDisabledMenu.Click

        SavedVariable.HFReject = False
        ArrangeScreen()

    End Sub


    Private Sub GateOffMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles GateOffMenu.Click

        ' The gate has three states. Off clears both flags, so GateHigh is never left True while
        ' the gate is off.
        SavedVariable.GateOn = False
        SavedVariable.GateHigh = False
        ArrangeScreen()

    End Sub

    Private Sub GateOnHighMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles GateOnHighMenu.Click

        SavedVariable.GateOn = True
        SavedVariable.GateHigh = True
        ArrangeScreen()

    End Sub

    Private Sub GateOnLowMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles GateOnLowMenu.Click

        SavedVariable.GateOn = True
        SavedVariable.GateHigh = False
        ArrangeScreen()

    End Sub

End Class
