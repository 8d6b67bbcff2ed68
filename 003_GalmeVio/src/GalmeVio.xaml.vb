Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.InteropServices
Imports CyUSB
Imports FenvaVikRXControlAssembly
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Math
Partial Public Class MainWindow
    Inherits Window

    Public JustExpanded As Boolean

    ''' <summary>
    ''' Rebuilds the async-serial view on pod signals 6 and 7. First it removes every in-use bus
    ''' type 0 waveline that shows signal 6 or 7. Then it inserts three lines: a single-signal RX
    ''' line on signal 7, a single-signal TX line on signal 6, and a bus type 4 line that decodes
    ''' both at 9600 baud, parity 0 and 8 data bits. Buses are evaluated before the screen is laid
    ''' out and drawn, so the new bus has decoded content when it is first drawn.
    ''' </summary>
    Private Sub QuickAsyncMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles QuickAsyncMenu.Click
        Dim WavelineNum As Integer
        Dim ScanNum As Integer
        ' Arranging is set before the wavelines are edited, and this handler never clears it.
        Arranging = True
        For WavelineNum = 0 To 31
            If SavedVariable.WaveInUse(WavelineNum) = True And SavedVariable.BusType(WavelineNum) = 0 And SavedVariable.WaveSignals(WavelineNum) = 6 Then
                DeleteWaveline(WavelineNum)
                ' After a deletion, the loop index is pulled back so the scan runs over the table
                ' again rather than continuing from the deleted slot.
                WavelineNum = 0
            End If
            If SavedVariable.WaveInUse(WavelineNum) = True And SavedVariable.BusType(WavelineNum) = 0 And SavedVariable.WaveSignals(WavelineNum) = 7 Then
                DeleteWaveline(WavelineNum)
                WavelineNum = 0
            End If
        Next WavelineNum
        ' InsertWaveline(-1) returns the new slot, or -1 when none is free. On -1 the handler
        ' exits before redrawing, so any lines inserted earlier stay but the screen is not
        ' rearranged.
        WavelineNum = InsertWaveline(-1)
        If WavelineNum = -1 Then Exit Sub
        SavedVariable.WaveInUse(WavelineNum) = True
        SavedVariable.BusType(WavelineNum) = 0
        SavedVariable.WaveSignals(WavelineNum) = 7
        ' Clears all 18 signal flags (0 to 17) before setting one, so the line shows exactly one
        ' channel.
        For ScanNum = 0 To 17
            SavedVariable.SignalsInWave(WavelineNum, ScanNum) = False
        Next ScanNum
        SavedVariable.SignalsInWave(WavelineNum, 7) = True
        ' SignalNameOnScreen is indexed by signal number rather than by waveline, so this renames
        ' channel 7 for every line that shows it.
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(WavelineNum)) = "RX"
        WavelineNum = InsertWaveline(-1)
        If WavelineNum = -1 Then Exit Sub
        SavedVariable.WaveInUse(WavelineNum) = True
        SavedVariable.BusType(WavelineNum) = 0
        SavedVariable.WaveSignals(WavelineNum) = 6
        For ScanNum = 0 To 17
            SavedVariable.SignalsInWave(WavelineNum, ScanNum) = False
        Next ScanNum
        SavedVariable.SignalsInWave(WavelineNum, 6) = True
        SavedVariable.SignalNameOnScreen(SavedVariable.WaveSignals(WavelineNum)) = "TX"
        WavelineNum = InsertWaveline(-1)
        If WavelineNum = -1 Then Exit Sub
        ' The bus line stores its own slot index in WaveSignals. Its name is built from the
        ' pod-side name of signal 6, and the TX/RX signal numbers match the two lines inserted
        ' above.
        SavedVariable.BusType(WavelineNum) = 4
        SavedVariable.WaveSignals(WavelineNum) = WavelineNum
        WaveNameControl(WavelineNum).Text = "Async " + SavedVariable.SignalNameOnPod(6)
        SavedVariable.WaveName(WavelineNum) = WaveNameControl(WavelineNum).Text
        SavedVariable.TxAsyncSignal(WavelineNum) = 6
        SavedVariable.RxAsyncSignal(WavelineNum) = 7
        SavedVariable.BaudRate(WavelineNum) = 9600
        SavedVariable.Parity(WavelineNum) = 0
        SavedVariable.DataBits(WavelineNum) = 8
        SavedVariable.ASCII(WavelineNum) = &H10
        ' Order matters: buses are evaluated first, then layout is computed, then waves are drawn
        ' from that layout.
        EvaluateBusses()
        ArrangeScreen()
        DrawWaves()
    End Sub

    Private Sub RegisterProMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RegisterProMenu.Click
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then
            MessageBox.Show("GalmeVio user interface design is Copyright " + CStr(Year(Today)) + ", Contoso Instruments." + ControlChars.CrLf + "FenvaVik and PacketPresenter are registered trademarks of Contoso Instruments." + ControlChars.CrLf + ControlChars.CrLf + "Key components of this hardware/software system are Patent Pending." + ControlChars.CrLf + ControlChars.CrLf + "You are licensed to use this software only on unmodified hardware provided by Contoso Instruments which is enforceable by USA and International laws. Violators will be prosecuted." + ControlChars.CrLf + ControlChars.CrLf + "www.vendor.example" + ControlChars.CrLf + "support@vendor.example" + ControlChars.CrLf + ControlChars.CrLf + "Thank you for already registering your GalmeVio Pro copy.")
        Else
            EnterLicenseKey()
        End If
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then
            SavedVariable.ProFeaturesEnabled = True
        Else
            SavedVariable.ProFeaturesEnabled = False
        End If
        Draw.ArrangeScreen()
        Draw.DrawWaves()
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so nothing in this class wires it to an event. It opens a new
    ''' modeless docking window on each call.
    ''' </summary>
    Private Sub TestButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim TestWindow As New DockingStandardMdiWindow1()
        TestWindow.Show()
    End Sub

    Private Sub UnRegisterProMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles UnRegisterProMenu.Click
        ' SaveSetting writes the literal "No Key" to the per-user VB settings store under
        ' galmevio/Startup. This replaces the stored key, so later license checks that read this
        ' setting see no valid key.
        SaveSetting("galmevio", "Startup", "LicenseKey", "No Key")
        SavedVariable.ProFeaturesEnabled = False
        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub ShowMarkerMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ShowMarkerMenu.Click
        ' Flips the menu check state, then redraws so markers are shown or hidden to match.
        If Form1.ShowMarkerMenu.IsChecked = True Then
            Form1.ShowMarkerMenu.IsChecked = False
        Else
            Form1.ShowMarkerMenu.IsChecked = True
        End If
        DrawWaves()
    End Sub

    ''' <summary>
    ''' Turns off every marker in slots 0 to 99 whose masked type is not sticky. The mask strips
    ''' other bits from MarkerDirection before the type comparison, so sticky notes survive.
    ''' Assigning 0 to MarkerOn is the same as False.
    ''' </summary>
    Private Sub DeleteMarkerMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DeleteMarkerMenu.Click
        Dim MarkerCount As Integer
        For MarkerCount = 0 To 99
            If (SavedVariable.MarkerDirection(MarkerCount) And MARKER_TYPE_MASK) <> MARKER_TYPE_STICKY Then SavedVariable.MarkerOn(MarkerCount) = 0
        Next MarkerCount
        DrawWaves()
    End Sub

    ''' <summary>
    ''' Keeps SavedVariable.ShowAnnotation and the menu check in step. ArrangeScreen runs before
    ''' DrawWaves because showing annotations changes the layout.
    ''' </summary>
    Private Sub AnnotationMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnnotationMenu.Click
        If SavedVariable.ShowAnnotation = False Then
            SavedVariable.ShowAnnotation = True
            Form1.AnnotationMenu.IsChecked = True
        Else
            SavedVariable.ShowAnnotation = False
            Form1.AnnotationMenu.IsChecked = False
        End If
        ArrangeScreen()
        DrawWaves()
    End Sub
    Private Sub AnnotationsBottomText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles AnnotationsBottomText.TextChanged
        ' Every keystroke is copied into SavedVariable, so the text travels with any capture saved
        ' from that state.
        SavedVariable.AnnotationsBottom = Form1.AnnotationsBottomText.Text
    End Sub
    Private Sub AnnotationsTopText_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnnotationsTopText.GotFocus
    End Sub

    Private Sub AnnotationsTopText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles AnnotationsTopText.TextChanged
        ' Mirrors the bottom annotation handler: the top text is stored on every change.
        SavedVariable.AnnotationsTop = Form1.AnnotationsTopText.Text
    End Sub
    Private Sub AnalogMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnalogMenu.Click
        ' A new Windows Forms settings window is created and shown modelessly on each click,
        ' replacing the reference held in AnalogSettings.
        AnalogSettings = New AnalogSettingsWindow()
        AnalogSettings.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        AnalogSettings.Show()
    End Sub

    ''' <summary>
    ''' Claims the first marker slot whose MarkerOn is False and turns it into a sticky note with
    ''' MarkerWave 100 at position 100. The loop exits on the first free slot, and StartMoving is
    ''' then handed that slot so the user can place the note.
    ''' </summary>
    Private Sub AddStickyNoteMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AddStickyNoteMenu.Click
        Dim WavelineNumber As Integer, MarkerNumber As Integer
        For MarkerNumber = 0 To 100
            If (SavedVariable.MarkerOn(MarkerNumber) = False) Then
                SavedVariable.MarkerWave(MarkerNumber) = 100
                SavedVariable.MarkerOn(MarkerNumber) = True
                SavedVariable.MarkerPosition(MarkerNumber) = 100
                SavedVariable.MarkerDirection(MarkerNumber) = MARKER_TYPE_STICKY
                SavedVariable.MarkerText(MarkerNumber) = "Click to Edit Text"
                Exit For
            End If
        Next MarkerNumber
        StartMoving(MarkerNumber)
    End Sub


    ''' <summary>
    ''' Same slot search as the sticky note handler, but the marker is a smart marker attached to
    ''' waveline 0.
    ''' </summary>
    Private Sub AddSmartMarkerMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AddSmartMarkerMenu.Click
        Dim WavelineNumber As Integer, MarkerNumber As Integer
        For MarkerNumber = 0 To 100
            If (SavedVariable.MarkerOn(MarkerNumber) = False) Then
                SavedVariable.MarkerWave(MarkerNumber) = 0
                SavedVariable.MarkerOn(MarkerNumber) = True
                SavedVariable.MarkerPosition(MarkerNumber) = 100
                SavedVariable.MarkerDirection(MarkerNumber) = MARKER_TYPE_SMART
                SavedVariable.MarkerText(MarkerNumber) = "Click to Edit Text"
                Exit For
            End If
        Next MarkerNumber
        StartMoving(MarkerNumber)
    End Sub

    ''' <summary>
    ''' Auto and Normal form an exclusive pair: each handler checks its own item, unchecks the other
    ''' and stores the choice in SavedConfig.NormalMode.
    ''' </summary>
    Private Sub AutoMode_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AutoMode.Click
        AutoMode.IsChecked = True
        NormalMode.IsChecked = False
        SavedConfig.NormalMode = False

    End Sub

    Private Sub NormalMode_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NormalMode.Click
        AutoMode.IsChecked = False
        NormalMode.IsChecked = True
        SavedConfig.NormalMode = True
    End Sub

    ''' <summary>
    ''' Handles the capture-many button in one of three ways. In demo mode it loads the bundled demo
    ''' capture behind a short progress animation. If acquisition is already running, it stops it.
    ''' Otherwise it starts repeated acquisition.
    ''' </summary>
    Public Sub Command24_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Command24.Click
        Dim TF As Integer
        Dim TL As Integer
        VelvovexMoveFocus()
        If DemoMode Then
            ClearNext = True
            Form1.Progress.Visibility = Windows.Visibility.Visible
            Form1.Progress.Value = 0

            Form1.Status.Content = "Loading Demo Configuration"
            TF = GetTickCount()
            TL = GetTickCount()
            ' Fills the progress bar over about 500 ms of tick time. For example, at 250 ms
            ' elapsed the value is 250 / 500 * 100 = 50. The 100 ms delay gives roughly five
            ' visible steps.
            While (TL - TF) < 500
                Form1.Progress.Value = (TL - TF) / 500 * 100
                TL = GetTickCount()
                DelayMS(100)
            End While
            Form1.Status.Content = "Loading Demo File"
            ' The demo capture is read from the application's startup folder. ClearNext is set
            ' both before and after the read so that the following draw starts fresh.
            ReadData(Windows.Forms.Application.StartupPath + "\RXDemo.usbeerx")
            Form1.Progress.Visibility = Windows.Visibility.Hidden
            Form1.Status.Content = "Ready"
            ClearNext = True
            DrawWaves()

            Exit Sub
        End If

        If AcqRunning = True Then
            ' Stop sequence: clear the running flag and Timer4 first, show "Stopping..." on both
            ' capture buttons, write 0 to RX register 0, and stop Timer1. The button labels are
            ' then restored.
            AcqRunning = False
            Acquire.Timer4.Enabled = False

            Form1.Command24.Content = "Stopping..."
            Form1.Command22.Content = "Stopping..."
            WriteRXReg(0, 0)
            Acquire.Timer1.Enabled = False
            ' Both branches leave CaptureRunning False.
            If Form1.NormalMode.IsChecked And CaptureRunning Then
                CaptureRunning = False

            Else
                CaptureRunning = False
            End If
            Form1.Command24.Content = "Capture Many"
            Form1.Command22.Content = "Capture Once"
            Form1.Progress.Visibility = Windows.Visibility.Visible
            Form1.Progress.Value = 0

            Form1.Status.Content = "Ready"
        Else

            ' Start sequence: reset spectrum averaging, mark the next draw to clear, relabel the
            ' button "Stop", and run Timer4 at a 10 ms interval with AcqRunning set. Acquire_Click
            ' then starts the first acquisition.
            ResetSpectrumAveraging()
            ClearNext = True
            Me.Command24.Content = "Stop"
            Acquire.Timer4.Enabled = True
            Acquire.Timer4.Interval = 10
            AcqRunning = True
            Form1.Progress.Visibility = Windows.Visibility.Visible
            Form1.Progress.Value = 0

            Acquire_Click()
            Form1.Command24.IsEnabled = True
            Form1.Command22.IsEnabled = True
        End If
    End Sub
    Private Sub OpenMenu_Click1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub


    Private Sub ImportMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImportMenu.Click
        ' LAInit(6) runs before the file routine opens the import.
        LAInit(6)
        OpenULDFileMenuRoutine()
    End Sub
    Private Sub ImportULDMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub


    Private Sub PersistMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PersistMenu.Click
        ' Toggles the menu check and SavedConfig.Persist together, then redraws.
        If PersistMenu.IsChecked Then
            PersistMenu.IsChecked = False
            SavedConfig.Persist = False
        Else
            PersistMenu.IsChecked = True
            SavedConfig.Persist = True
        End If
        DrawWaves()
    End Sub

    Private Sub AnalogGridlinesMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AnalogGridlinesMenu.Click
        ' Toggles the analog grid check state and SavedConfig.AnalogGridOn together, then redraws.
        If AnalogGridlinesMenu.IsChecked Then
            AnalogGridlinesMenu.IsChecked = False
            SavedConfig.AnalogGridOn = False
        Else
            AnalogGridlinesMenu.IsChecked = True
            SavedConfig.AnalogGridOn = True
        End If
        DrawWaves()
    End Sub
    Private Sub DigitalGridlinesMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DigitalGridlinesMenu.Click
        ' Toggles the digital grid check state and SavedConfig.DigitalGridOn together, then
        ' redraws.
        If DigitalGridlinesMenu.IsChecked Then
            DigitalGridlinesMenu.IsChecked = False
            SavedConfig.DigitalGridOn = False
        Else
            DigitalGridlinesMenu.IsChecked = True
            SavedConfig.DigitalGridOn = True
        End If
        DrawWaves()
    End Sub
    ' <summary>
    ' Saves a section of the current Samples to the requested filename.
    ' </summary>
    Private Sub SaveBetweenCursorsMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SaveBetweenCursorsMenu.Click
        ' Any runtime error from here on jumps to ExitSaveBetweenCursors. That handler closes the
        ' stream and resets the status display.
        On Error GoTo ExitSaveBetweenCursors
        Dim CreatedFileName As String
        Dim FileTest As Integer
        Dim Temp5 As Byte
        Dim TemPos As Byte
        Dim ScanNum As Byte
        Dim TemPosSave As Integer
        Dim TocCopy As Integer
        Dim SaveFileCopy As Integer, TriggerPositionCopy As Integer
        Dim EndPoint As Integer, KnobValue2Copy As Integer, DeepCopyKnobValue2 As Integer, StartPoint As Integer, BetPos As Integer, ActualNumberOfSamples As Integer
        Dim SaveHeaderOnly As Integer
        Dim BinaryFormatterVariable As BinaryFormatter
        Dim FileStreamVariable As FileStream
        Dim CompressedFileName As String
        Dim FileByteCount As Integer

        Dim SaveFileDialog1 As New Windows.Forms.SaveFileDialog

        SaveFileDialog1.CheckPathExists = True
        SaveFileDialog1.Filter = "All Files (*.*)|*.*|Uncompressed GalmeVio Capture Files (*.galmevio)|*.galmevio|Compressed GalmeVio Capture Files (*.usbeecomp)|*.usbeecomp"
        ' FilterIndex is 1-based, so 3 preselects the compressed capture type.
        SaveFileDialog1.FilterIndex = 3 'Compressed file

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Temp5 = 0
            EndPoint = 0
            ScanNum = 0
            CreatedFileName = SaveFileDialog1.FileName
            ' The chosen name is added to the recent-file list before anything is written, so it
            ' is listed even if the save later fails.
            AddRecentFileToList(CreatedFileName)
            SaveFileCopy = 1
            TemPos = 1
            TriggerPositionCopy = Form1.TriggerPositionScroll.Value
            KnobValue2Copy = SavedVariable.KnobValue2
            DeepCopyKnobValue2 = KnobValue2Copy
            SaveHeaderOnly = 1
            WaitCursor()
            Dim SaveInfoVariable As SavedVariableType
            SaveInfoVariable = New SavedVariableType
            ' The header is built from what ObjectCopy returns for SavedVariable. All edits below
            ' write to SaveInfoVariable, not to SavedVariable.
            SaveInfoVariable = ObjectCopy(SavedVariable)
            Dim DataSamples As Integer
            ' The span runs from the smaller cursor to the larger one, and StartPoint is the
            ' smaller cursor whichever of TX or TO it is.
            If (SavedVariable.TOCursor > SavedVariable.TXCursor) Then
                DataSamples = SavedVariable.TOCursor - SavedVariable.TXCursor
                StartPoint = SavedVariable.TXCursor
            Else
                DataSamples = SavedVariable.TXCursor - SavedVariable.TOCursor
                StartPoint = SavedVariable.TOCursor
            End If
            ' The sample count is rounded up to a multiple of 65536, with a minimum of 262144.
            ' Example: a span of 300000 becomes 365535, and masking the low 16 bits gives 327680
            ' (5 × 65536). A span of 70000 is raised to 262144.
            DataSamples = DataSamples + 65535 'So it rounds up...
            If DataSamples < (262144) Then DataSamples = 262144
            DataSamples = DataSamples And &HFFFF0000
            SaveInfoVariable.ActualNumberOfSamples = DataSamples
            SaveInfoVariable.NewNumberOfSamples = DataSamples
            SaveInfoVariable.NumberOfSamples = DataSamples
            ' Every time reference is shifted by StartPoint so the saved section begins at sample
            ' 0. Example: with TX = 1000 and TO = 5000, StartPoint is 1000, TXCursor becomes 0 and
            ' TOCursor becomes 4000.
            With SaveInfoVariable
                .TCenterSample = SavedVariable.TCenterSample - StartPoint
                .TriggerOffset = SavedVariable.TriggerOffset - StartPoint
                .TOCursor = SavedVariable.TOCursor - StartPoint
                .TCurrentCursor = SavedVariable.TCurrentCursor - StartPoint
                .TXCursor = SavedVariable.TXCursor - StartPoint
                .TStartingSample = SavedVariable.TStartingSample - StartPoint
            End With
            ' All 101 marker slots are shifted, whether or not they are on. Markers before the
            ' section end up with negative positions.
            For TemPosSave = 0 To 100
                With SaveInfoVariable
                    .MarkerPosition(TemPosSave) = SavedVariable.MarkerPosition(TemPosSave) - StartPoint
                End With
            Next TemPosSave
            ' For a compressed target, the header and samples first go to a temporary file in
            ' DefaultDataPath, which is then compressed into the chosen name. Any other name is
            ' written directly. InStr returns a positive position when ".usbeecomp" appears
            ' anywhere in the name.
            CompressedFileName = DefaultDataPath + "TMP021169.BIN"
            If InStr(CreatedFileName, ".usbeecomp") Then
            Else
                CompressedFileName = CreatedFileName
            End If
            Form1.Progress.Visibility = Windows.Visibility.Visible
            Form1.Status.Content = "Writing Header"
            Form1.Progress.Value = 0
            DelayMS(50)
            BinaryFormatterVariable = New BinaryFormatter
            ' FileMode.Create overwrites an existing file. The stream is closed right after the
            ' header is serialized, so that AppendBetweenSampleData can append the samples to the
            ' same file by name.
            FileStreamVariable = New FileStream(CompressedFileName, FileMode.Create, FileAccess.Write, FileShare.None)
            BinaryFormatterVariable.Serialize(FileStreamVariable, SaveInfoVariable)
            FileStreamVariable.Close()

            Form1.Progress.Value = 25
            Form1.Status.Content = "Writing Sample Data"
            DelayMS(50)

            ' Sample data starts at the smaller cursor, which is the same point used as
            ' StartPoint, and covers the rounded DataSamples count.
            If SavedVariable.TXCursor > SavedVariable.TOCursor Then
                AppendBetweenSampleData(CompressedFileName, SavedVariable.TOCursor, DataSamples, 1)
            Else
                AppendBetweenSampleData(CompressedFileName, SavedVariable.TXCursor, DataSamples, 1)
            End If
            Form1.Progress.Value = 50
            Form1.Status.Content = "Compressing File"
            DelayMS(50)

            If InStr(CreatedFileName, ".usbeecomp") Then
                CompressFile(CompressedFileName, CreatedFileName)
            End If
            Form1.Status.Content = "Ready"
            DelayMS(50)
            Form1.Progress.Visibility = Windows.Visibility.Hidden
            NoWaitCursor()
        End If
        ' Keeps a successful save from falling through into the error handler.
        Exit Sub
ExitSaveBetweenCursors:
        ' FileStreamVariable is Nothing if the failure came before the stream was opened. The
        ' handler then restores the status bar and cursor and shows the error description.
        If FileStreamVariable IsNot Nothing Then FileStreamVariable.Close()
        Form1.Status.Content = "Ready"
        Form1.Progress.Visibility = Windows.Visibility.Hidden
        NoWaitCursor()
        MsgBox("Unable to save file: " & Err.Description, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Inverse of DeleteMarkerMenu_Click: only markers in slots 0 to 99 whose masked type is sticky
    ''' are turned off.
    ''' </summary>
    Private Sub DeleteStickyNoteMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DeleteStickyNoteMenu.Click
        Dim MarkerCount As Integer
        For MarkerCount = 0 To 99
            If (SavedVariable.MarkerDirection(MarkerCount) And MARKER_TYPE_MASK) = MARKER_TYPE_STICKY Then SavedVariable.MarkerOn(MarkerCount) = 0
        Next MarkerCount
        DrawWaves()
    End Sub

    ''' <summary>
    ''' Same first-free-slot search as the other add handlers, creating a plain marker on waveline 0
    ''' at position 100.
    ''' </summary>
    Private Sub AddSampleMarker_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AddSampleMarker.Click
        Dim WavelineNumber As Integer, MarkerNumber As Integer
        For MarkerNumber = 0 To 100
            If (SavedVariable.MarkerOn(MarkerNumber) = False) Then
                SavedVariable.MarkerWave(MarkerNumber) = 0
                SavedVariable.MarkerOn(MarkerNumber) = True
                SavedVariable.MarkerPosition(MarkerNumber) = 100
                SavedVariable.MarkerDirection(MarkerNumber) = MARKER_TYPE_MARKER
                SavedVariable.MarkerText(MarkerNumber) = "Click to Edit Text"
                Exit For
            End If
        Next MarkerNumber
        StartMoving(MarkerNumber)
    End Sub
    ''' <summary>
    ''' Relative and Absolute form an exclusive pair stored in SavedConfig.TimestampsRelative, and
    ''' each handler redraws so timestamps use the new base.
    ''' </summary>
    Private Sub RelativeMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RelativeMenu.Click
        RelativeMenu.IsChecked = True
        AbsoluteMenu.IsChecked = False
        SavedConfig.TimestampsRelative = True
        DrawWaves()
    End Sub

    Private Sub AbsoluteMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AbsoluteMenu.Click
        RelativeMenu.IsChecked = False
        AbsoluteMenu.IsChecked = True
        SavedConfig.TimestampsRelative = False
        DrawWaves()
    End Sub
    Private Sub VectorsMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles VectorsMenu.Click
        ' Keeps the menu check and SavedConfig.Vectors in step, then redraws.
        If Form1.VectorsMenu.IsChecked = True Then
            Form1.VectorsMenu.IsChecked = False
            SavedConfig.Vectors = False
        Else
            Form1.VectorsMenu.IsChecked = True
            SavedConfig.Vectors = True
        End If
        DrawWaves()
    End Sub

    Private Sub WideMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles WideMenu.Click
        ' Keeps the menu check and SavedConfig.WideLines in step, then redraws.
        If WideMenu.IsChecked = True Then
            WideMenu.IsChecked = False
            SavedConfig.WideLines = False
        Else
            WideMenu.IsChecked = True
            SavedConfig.WideLines = True
        End If
        DrawWaves()
    End Sub

    Private Sub ForwardButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ForwardButton.MouseUp
        GoForwards()
    End Sub

    Private Sub BackButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles BackButton.MouseUp
        GoBackwards()
    End Sub

    ''' <summary>
    ''' Collapsing and expanding both only raise the flag. The relayout waits for the LayoutUpdated
    ''' pass, when the expander's new size is known.
    ''' </summary>
    Private Sub ProtolyzerExpander_Collapsed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProtolyzerExpander.Collapsed
        JustExpanded = True
    End Sub

    Private Sub ProtolyzerExpander_Expanded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ProtolyzerExpander.Expanded
        JustExpanded = True
    End Sub

    ''' <summary>
    ''' LayoutUpdated fires on every layout pass, so JustExpanded limits the rearrange and redraw to
    ''' one pass after each expand or collapse. Before Draw.ControlsInitialized is true the flag
    ''' stays set, so the first pass after initialization does the work.
    ''' </summary>
    Private Sub ProtolyzerExpander_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProtolyzerExpander.LayoutUpdated
        Dim Num As Integer
        If JustExpanded = False Then Exit Sub
        If Draw.ControlsInitialized = False Then Exit Sub
        ArrangeScreen()
        Num = GetTickCount()
        DrawWaves()
        JustExpanded = False
    End Sub

    Private Sub ProtolyzerExpander_TargetUpdated(ByVal sender As System.Object, ByVal e As System.Windows.Data.DataTransferEventArgs) Handles ProtolyzerExpander.TargetUpdated

    End Sub
    ''' <summary>
    ''' The slider value becomes the DAC count. Like every Protolyzer control handler here, it sets
    ''' BuzzerFrequency 1 and BuzzerDuration 10 before sending the settings with DONT_BOOTLOAD.
    ''' </summary>
    Private Sub DACSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles DACSlider.ValueChanged
        DACOut = CInt(DACSlider.Value)
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub FreqSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles FreqSlider.ValueChanged
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)

    End Sub
    ''' <summary>
    ''' Zeroes the four edge detectors and sends the settings with CLEAR instead of NO_CLEAR.
    ''' </summary>
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ClearButton.Click
        EdgeDetector1 = 0
        EdgeDetector2 = 0
        EdgeDetector3 = 0
        EdgeDetector4 = 0
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, CLEAR)

    End Sub
    ''' <summary>
    ''' Prompts for a frequency. An empty reply, which InputBox also returns on Cancel, changes
    ''' nothing. If the conversion or SetScreenFromFrequency throws, the slider is put back to the
    ''' value read before the prompt.
    ''' </summary>
    Private Sub FreqLabel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles FreqLabel.MouseDown
        Dim TempS As String
        Dim TempSingle As Single, SavedVal As Double
        SavedVal = Form1.FreqSlider.Value
        TempS = InputBox("Enter the desired Frequency in Hz")
        If (TempS <> "") Then
            Try
                SetScreenFromFrequency(CSng(TempS))
            Catch ex As Exception
                Form1.FreqSlider.Value = SavedVal
            End Try
        End If
    End Sub
    Private Sub SineRadioButton_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles SineRadioButton.Checked
        BuzzerFrequency = 1
        BuzzerDuration = 10
        ' Selects the sine shape with TriangleNotSine 0 and sends the settings.
        TriangleNotSine = 0
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)

    End Sub
    Private Sub TriangleRadioButton_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TriangleRadioButton.Checked
        ' Selects the triangle shape with TriangleNotSine 1 and sends the settings.
        TriangleNotSine = 1
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)

    End Sub
    ''' <summary>
    ''' Val does not throw on non-numeric text; it returns the leading number or 0, so text such as
    ''' "abc" asks for 0 V. The catch covers errors from DACCountsGivenVolts or from setting the
    ''' slider, and it restores the earlier slider value.
    ''' </summary>
    Private Sub DACLabel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles DACLabel.MouseDown
        Dim TempS As String
        Dim SavedVal As Double
        SavedVal = Form1.DACSlider.Value
        TempS = InputBox("Enter the desired Voltage in Volts")
        If (TempS <> "") Then
            Try
                DACOut = DACCountsGivenVolts(Val(TempS))
                Form1.DACSlider.Value = DACOut
            Catch ex As Exception
                Form1.DACSlider.Value = SavedVal
            End Try
        End If
    End Sub
    Private Sub DebugCenterImage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles DebugCenterImage.MouseDown
        ' Opens the configuration selector modally, so the main window waits until it closes.
        Dim ConfigSelectWindow As New ConfigSelect
        ConfigSelectWindow.ShowDialog()

    End Sub
    Private Sub DebugCenterImage_ImageFailed(ByVal sender As Object, ByVal e As System.Windows.ExceptionRoutedEventArgs) Handles DebugCenterImage.ImageFailed

    End Sub
    ''' <summary>
    ''' Each range button from X1 to X10M recomputes the frequency from the GUI with the new
    ''' multiplier before sending the settings.
    ''' </summary>
    Private Sub X1_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X1.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X10_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X10.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X100_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X100.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X1K_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X1K.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X10K_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X10K.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X100K_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X100K.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X1M_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X1M.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub X10M_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles X10M.Checked
        SetFreqFromGUI()
        BuzzerFrequency = 1
        BuzzerDuration = 10
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub BaudRate_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles BaudRate.MouseDown
        Dim TempS As String
        ' The typed rate is clamped to 110 to 3000000. For example, "5000000" becomes 3000000, and
        ' "50" or non-numeric text (Val gives 0) becomes 110. An empty reply keeps GlobalBaudRate,
        ' but the settings are still resent.
        TempS = InputBox("Enter the desired baud rate (110 to 3000000)." + ControlChars.CrLf + "The actual baud rate will be computed based on the internal clock source.")
        If TempS <> "" Then
            If Val(TempS) > 3000000 Then TempS = 3000000
            If Val(TempS) < 110 Then TempS = 110
            GlobalBaudRate = Val(TempS)
        End If
        SetProtolyzerData(DONT_BOOTLOAD, NO_CLEAR)
    End Sub
    Private Sub InitProtolyzer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles InitProtolyzer.Click
        ' GlobalConfiguration is set to 1 only after ProtoReconfigure(1) returns.
        ProtoReconfigure(1)
        GlobalConfiguration = 1
    End Sub
    ''' <summary>
    ''' The recent-file menu items carry the file path in their Header, which is passed late-bound
    ''' to ReadData. ClearNext is set before and after the read, and the wait cursor wraps the load.
    ''' </summary>
    Private Sub File1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles File1.Click
        WaitCursor()
        ClearNext = True
        ReadData(sender.Header)
        ClearNext = True
        DrawWaves()
        NoWaitCursor()
    End Sub
    Private Sub File2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles File2.Click
        WaitCursor()
        ClearNext = True
        ReadData(sender.Header)
        NoWaitCursor()
        ClearNext = True
        DrawWaves()
    End Sub
    Private Sub File3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles File3.Click
        WaitCursor()
        ClearNext = True
        ReadData(sender.Header)
        NoWaitCursor()
        ClearNext = True
        DrawWaves()
    End Sub
    Private Sub File4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles File4.Click
        WaitCursor()
        ClearNext = True
        ReadData(sender.Header)
        NoWaitCursor()
        ClearNext = True
        DrawWaves()
    End Sub
    ''' <summary>
    ''' Unlike File1 to File4, this handler sets ClearNext only after ReadData returns.
    ''' </summary>
    Private Sub File5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles File5.Click
        WaitCursor()
        ReadData(sender.Header)
        NoWaitCursor()
        ClearNext = True
        DrawWaves()
    End Sub
    Private Sub Label2_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Label2.MouseEnter
    End Sub
    Private Sub Label2_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Label2.MouseLeave
    End Sub
End Class
