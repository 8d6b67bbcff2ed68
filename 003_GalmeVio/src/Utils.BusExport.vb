' Exports decoded bus elements to a CSV text file and opens capture files chosen in a dialog. Both
' export routines read the same shared state: the per-bus, per-signal element lists in
' Decode.DecodeList, the bus settings in SavedVariable, and the absolute-time menu on Form1. They
' merge every in-use list into a single stream ordered by start sample and write it through file
' number 1. One export routine gets the path from a save dialog and the other takes it as an
' argument. The two open routines pass the chosen path to ReadData or ReadFile, with the wait
' cursor shown while the file loads.
Imports System.Windows.Forms

Partial Module Utils


#Region "File Save Menu Subroutines"


    ''' <summary>
    ''' Asks for a path, then writes one CSV row per decoded element of every in-use, non-zero-type
    ''' bus, in start-sample order. Nothing is written if the dialog is cancelled.
    ''' </summary>
    Public Sub SaveAsMenuRoutineBusAllText()

        ' Any runtime error, including a failed file open, closes the file and reports the file name.
        On Error GoTo err_hand
        Dim TFilename As String
        Dim BusSeen(32, 1) As Byte
        Dim ThisLine As String
        Dim WindowCaption As String = ""

        Dim Path As Integer
        Dim BusNum As Integer
        Dim SignalNum As Integer
        Dim BusAsc As Byte


        Dim SaveTextFileDialog As New SaveFileDialog
        SaveTextFileDialog.CheckPathExists = True
        SaveTextFileDialog.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        ' FilterIndex is one-based, so 2 selects the CSV entry rather than All Files.
        SaveTextFileDialog.FilterIndex = 2
        Dim Answer As DialogResult
        Answer = SaveTextFileDialog.ShowDialog()
        If Answer = Windows.Forms.DialogResult.OK Then
            BusAsc = 0
            Path = 0
            BusSeen(Path, BusAsc) = 0

            TFilename = SaveTextFileDialog.FileName
            Dim SavedCursor As System.Windows.Forms.Cursor

            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Keeps the TX and TO cursors inside 0 to ActualNumberOfSamples - 1. The upper clamp
            ' runs second, so with zero samples both cursors end at -1.
            If SavedVariable.TXCursor < 0 Then SavedVariable.TXCursor = 0
            If SavedVariable.TOCursor < 0 Then SavedVariable.TOCursor = 0
            If SavedVariable.TXCursor >= SavedVariable.ActualNumberOfSamples Then
                SavedVariable.TXCursor = SavedVariable.ActualNumberOfSamples - 1
            End If
            If SavedVariable.TOCursor >= SavedVariable.ActualNumberOfSamples Then
                SavedVariable.TOCursor = SavedVariable.ActualNumberOfSamples - 1
            End If
            ' Sets up one enumerator per bus (0 to 31) and per signal (0 and 1). Each is advanced
            ' once so that Current already holds its first element. An empty list is marked
            ' finished at once, so the merge below never reads Current on it.
            Dim DPtr(31, 1) As List(Of Element).Enumerator
            Dim BusFinished(31, 1) As Boolean
            For BusNum = 0 To 31
                BusFinished(BusNum, 0) = False
                BusFinished(BusNum, 1) = False
                DPtr(BusNum, 0) = Decode.DecodeList(BusNum, 0).GetEnumerator
                If DPtr(BusNum, 0).MoveNext = False Then
                    BusFinished(BusNum, 0) = True
                End If
                DPtr(BusNum, 1) = Decode.DecodeList(BusNum, 1).GetEnumerator
                If DPtr(BusNum, 1).MoveNext = False Then
                    BusFinished(BusNum, 1) = True
                End If
            Next

            ' File number 1 is fixed, so it must not already be open elsewhere. Output mode
            ' creates or overwrites the file. FileClose below closes number 1.
            FileOpen(1, TFilename, OpenMode.Output)


            ' The header names the four columns written for each element: time, bus name, signal
            ' name and label.
            Print(1, "Time(seconds),Bus Name,Signal Name,Data" + vbCrLf)

            Dim first As Boolean = True
            Dim TimeOffset As Integer = 0
            Dim DeltaTime As String
            Dim MinIndex As Integer
            Dim Found As Boolean
            Dim ThisBus As Integer
            Dim ThisSignal As Integer
            Dim ThisSample As Long
            Dim ThisData As String
            Dim ThisLabel As String
            ' Runs a merge over up to 64 lists. Each pass scans the current head of every
            ' unfinished list and takes the one with the smallest StartSample. The comparison is
            ' strict, so ties go to the lower bus number, and on the same bus to signal 0.
            ' Example: bus 2 signal 0 starts at 150, and bus 5 signals 0 and 1 both start at 120.
            ' Bus 2 sets the minimum to 150, bus 5 signal 0 lowers it to 120, and bus 5 signal 1
            ' (not below 120) loses, so bus 5 signal 0 is written.
            Do

                ' This is the starting minimum for the scan. A head whose StartSample is at or
                ' above 2,000,000,000 is never picked.
                MinIndex = 2000000000
                Found = False
                For BusNum = 0 To 31
                    ' Buses whose wave is not in use, or whose BusType is 0, are skipped entirely.
                    ' Their lists are never written or advanced.
                    If SavedVariable.WaveInUse(BusNum) = False Then
                        Continue For
                    End If
                    If SavedVariable.BusType(BusNum) <> 0 Then
                        If BusFinished(BusNum, 0) = False And DPtr(BusNum, 0).Current.StartSample < MinIndex Then
                            ThisBus = BusNum
                            ThisSignal = 0
                            ThisSample = DPtr(BusNum, 0).Current.StartSample
                            MinIndex = ThisSample
                            Found = True
                        End If
                        If BusFinished(BusNum, 1) = False And DPtr(BusNum, 1).Current.StartSample < MinIndex Then
                            ThisBus = BusNum
                            ThisSignal = 1
                            ThisSample = DPtr(BusNum, 1).Current.StartSample
                            MinIndex = ThisSample
                            Found = True
                        End If
                    End If
                Next
                ' The loop ends when every scanned list is finished.
                If Found = False Then
                    Exit Do
                End If
                ' In absolute mode, and always for the first row, the time column is
                ' SampleTimeValueString of the start sample. Otherwise it is "+" followed by the
                ' gap since the previous written row. Example: rows at samples 1000 then 1250 in
                ' relative mode give an absolute time, then "+" AbsoluteTimeString(250).
                If Form1.AbsoluteMenu.IsChecked = True Or first = True Then
                    Print(1, SampleTimeValueString(DPtr(ThisBus, ThisSignal).Current.StartSample) + "," + SavedVariable.WaveName(ThisBus) + "," + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "," + DPtr(ThisBus, ThisSignal).Current.Label + vbCrLf)
                    TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
                    first = False
                Else
                    Print(1, "+" + AbsoluteTimeString(DPtr(ThisBus, ThisSignal).Current.StartSample - TimeOffset) + "," + SavedVariable.WaveName(ThisBus) + "," + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "," + DPtr(ThisBus, ThisSignal).Current.Label + vbCrLf)
                    TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
                    first = False

                    ThisLine = "+ " + AbsoluteTimeString(DPtr(ThisBus, ThisSignal).Current.StartSample - TimeOffset) + "  " + SavedVariable.WaveName(ThisBus) + "  " + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "  " + DPtr(ThisBus, ThisSignal).Current.Label
                    TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
                End If


                ' Only the list just written is advanced. Once it runs out it drops out of later
                ' scans, and the next pass rescans all remaining heads.
                If DPtr(ThisBus, ThisSignal).MoveNext = False Then
                    BusFinished(ThisBus, ThisSignal) = True
                    Continue Do
                End If
            Loop
            ' Reached only after the merge ends normally. The cursor saved before the export is
            ' then restored.
            FileClose(1)

            System.Windows.Forms.Cursor.Current = SavedCursor
        End If

        Exit Sub
' Any error jumps here. The handler closes file number 1, sets the Default cursor rather than the
' saved one, and reports the path.
err_hand:
        FileClose(1)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox("Could Not Write " + TFilename)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Performs the same export as the dialog version, but writes straight to the given path with
    ''' no prompt. On error it restores the saved cursor.
    ''' </summary>
    Public Sub SaveAsMenuRoutineBusAllTextFilename(ByVal TFilename As String)

        On Error GoTo err_hand
        Dim BusSeen(32, 1) As Byte
        Dim ThisLine As String
        Dim WindowCaption As String = ""

        Dim BusNum As Integer
        Dim SignalNum As Integer
        Dim BusAsc As Byte = 0
        Dim Path As Integer

        BusAsc = 0
        Path = 0
        BusSeen(Path, BusAsc) = 0


        Dim SavedCursor As System.Windows.Forms.Cursor

        SavedCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If SavedVariable.TXCursor < 0 Then SavedVariable.TXCursor = 0
        If SavedVariable.TOCursor < 0 Then SavedVariable.TOCursor = 0
        If SavedVariable.TXCursor >= SavedVariable.ActualNumberOfSamples Then
            SavedVariable.TXCursor = SavedVariable.ActualNumberOfSamples - 1
        End If
        If SavedVariable.TOCursor >= SavedVariable.ActualNumberOfSamples Then
            SavedVariable.TOCursor = SavedVariable.ActualNumberOfSamples - 1
        End If
        Dim DPtr(31, 1) As List(Of Element).Enumerator
        Dim BusFinished(31, 1) As Boolean
        For BusNum = 0 To 31
            BusFinished(BusNum, 0) = False
            BusFinished(BusNum, 1) = False
            DPtr(BusNum, 0) = Decode.DecodeList(BusNum, 0).GetEnumerator
            If DPtr(BusNum, 0).MoveNext = False Then
                BusFinished(BusNum, 0) = True
            End If
            DPtr(BusNum, 1) = Decode.DecodeList(BusNum, 1).GetEnumerator
            If DPtr(BusNum, 1).MoveNext = False Then
                BusFinished(BusNum, 1) = True
            End If
        Next

        ' File number 1 is fixed and Output mode overwrites an existing file at this path.
        FileOpen(1, TFilename, OpenMode.Output)


        Print(1, "Time(seconds),Bus Name,Signal Name,Data" + vbCrLf)

        Dim first As Boolean = True
        Dim TimeOffset As Integer = 0
        Dim DeltaTime As String
        Dim MinIndex As Integer
        Dim Found As Boolean
        Dim ThisBus As Integer
        Dim ThisSignal As Integer
        Dim ThisSample As Long
        Dim ThisData As String
        Dim ThisLabel As String
        ' Uses the same merge as the dialog version: smallest StartSample first, with ties going
        ' to the lower bus and then to signal 0.
        Do

            MinIndex = 2000000000
            Found = False
            For BusNum = 0 To 31
                If SavedVariable.WaveInUse(BusNum) = False Then
                    Continue For
                End If
                If SavedVariable.BusType(BusNum) <> 0 Then
                    If BusFinished(BusNum, 0) = False And DPtr(BusNum, 0).Current.StartSample < MinIndex Then
                        ThisBus = BusNum
                        ThisSignal = 0
                        ThisSample = DPtr(BusNum, 0).Current.StartSample
                        MinIndex = ThisSample
                        Found = True
                    End If
                    If BusFinished(BusNum, 1) = False And DPtr(BusNum, 1).Current.StartSample < MinIndex Then
                        ThisBus = BusNum
                        ThisSignal = 1
                        ThisSample = DPtr(BusNum, 1).Current.StartSample
                        MinIndex = ThisSample
                        Found = True
                    End If
                End If
            Next
            If Found = False Then
                Exit Do
            End If
            ' The time column follows the same absolute-or-relative rule, with the first row
            ' always absolute.
            If Form1.AbsoluteMenu.IsChecked = True Or first = True Then
                Print(1, SampleTimeValueString(DPtr(ThisBus, ThisSignal).Current.StartSample) + "," + SavedVariable.WaveName(ThisBus) + "," + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "," + DPtr(ThisBus, ThisSignal).Current.Label + vbCrLf)
                TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
                first = False
            Else
                Print(1, "+" + AbsoluteTimeString(DPtr(ThisBus, ThisSignal).Current.StartSample - TimeOffset) + "," + SavedVariable.WaveName(ThisBus) + "," + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "," + DPtr(ThisBus, ThisSignal).Current.Label + vbCrLf)
                TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
                first = False

                ThisLine = "+ " + AbsoluteTimeString(DPtr(ThisBus, ThisSignal).Current.StartSample - TimeOffset) + "  " + SavedVariable.WaveName(ThisBus) + "  " + SavedVariable.BusSignalName(ThisBus, ThisSignal) + "  " + DPtr(ThisBus, ThisSignal).Current.Label
                TimeOffset = DPtr(ThisBus, ThisSignal).Current.StartSample
            End If

            ' Advancing only the written list keeps the other heads in place for the next scan.
            If DPtr(ThisBus, ThisSignal).MoveNext = False Then
                BusFinished(ThisBus, ThisSignal) = True
                Continue Do
            End If

        Loop
        FileClose(1)

        System.Windows.Forms.Cursor.Current = SavedCursor

        Exit Sub
' The handler closes file number 1, restores the cursor saved at entry, and reports the path.
err_hand:
        FileClose(1)
        System.Windows.Forms.Cursor.Current = SavedCursor
        MsgBox("Could Not Write " + TFilename)
        Exit Sub

    End Sub

#End Region

#Region "Open Menu Routines"

    ''' <summary>
    ''' Shows an open dialog that starts on the RX capture filter, then loads the chosen file
    ''' through ReadData. There is no error handler here, so errors raised while loading go to the
    ''' caller.
    ''' </summary>
    Public Sub OpenFileMenuRoutine()

        Dim WaveNum As Byte
        Dim Path As Integer
        Dim BusAsc As Byte

        'Here is a new open File Dialog
        Dim Filename As String
        Dim OpenFileDialog As New OpenFileDialog

        OpenFileDialog.CheckPathExists = True
        OpenFileDialog.Filter = "All Files (*.*)|*.*|GalmeVio RX Capture Files (*.usbeerx)|*.usbeerx|Uncompressed GalmeVio Capture Files (*.galmevio)|*.galmevio|Compressed GalmeVio Capture Files (*.usbeecomp)|*.usbeecomp"
        OpenFileDialog.FilterIndex = 2

        ' Cancelling leaves the loaded data unchanged.
        If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Filename = OpenFileDialog.FileName
            BusAsc = 0
            Path = 0
            WaveNum = 0

            Dim SaveFilename As String = Filename
            Dim Value2 As Integer = 1
            Dim Value As Byte = 1
            Dim Value3 As Integer = CInt(Form1.TriggerPositionScroll.Value)
            Dim Val4, Val3 As Integer
            Val3 = SavedVariable.KnobValue2
            Val4 = Val3

            Dim Value5 As Integer = 1

            ' The wait cursor is set just for the time ReadData takes to load the file.
            WaitCursor()
            ReadData(Filename)
            NoWaitCursor()

        End If

    End Sub

    ''' <summary>
    ''' Shows an open dialog for ULD files and loads the chosen file through ReadFile. Runtime
    ''' errors are caught and reported with the file name.
    ''' </summary>
    Public Sub OpenULDFileMenuRoutine()

        ' Errors from the dialog or from ReadFile jump to err_hand instead of reaching the caller.
        On Error GoTo err_hand

        Dim WaveNum As Byte = 0
        Dim Path As Integer = 0
        Dim BusAsc As Byte = 0
        Dim Result As Integer

        'Here is a new open File Dialog
        Dim Filename As String
        Dim OpenFileDialog As New OpenFileDialog

        OpenFileDialog.CheckPathExists = True
        OpenFileDialog.Filter = "All Files (*.*)|*.*|ULD Capture Files (*.uld)|*.uld"
        OpenFileDialog.FilterIndex = 2
        Dim Answer As System.Windows.Forms.DialogResult
        Answer = OpenFileDialog.ShowDialog()
        ' Only OK proceeds. Cancel exits without reading anything.
        If Answer = System.Windows.Forms.DialogResult.OK Then
            Dim WaveField As UInteger = 0
            Filename = OpenFileDialog.FileName
            BusAsc = 0
            Path = 0
            WaveNum = 0

            Dim SaveFilename As String = Filename
            Dim Value As Byte = 1
            Dim Value2 As Integer = 1
            Dim Value3 As Integer = CInt(Form1.TriggerPositionScroll.Value)
            Dim Val4, Val3 As Integer
            Val3 = SavedVariable.KnobValue2
            Val4 = SavedVariable.KnobValue2

            Dim Value5 As Byte = 1

            ' ReadFile, not ReadData, handles ULD files. The wait cursor is shown while it runs.
            WaitCursor()
            ReadFile(Filename)
            NoWaitCursor()

        End If
        Exit Sub

' The handler shows the chosen path in the message and returns without retrying.
err_hand:
        MsgBox("Could Not Read " + Filename)
        Exit Sub

    End Sub

#End Region

End Module
