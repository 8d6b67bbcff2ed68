' Exports captured sample data and decoded bus elements to CSV files, and appends live readings to
' a log file. The sample exports choose a range of sample indexes: the visible screen, the whole
' capture, or the span between the two cursors. They hand that range to OutputSampleData, together
' with channel counts looked up from SavedVariable.FenvaVikType. The bus exports merge the per-bus
' decode lists into one CSV in time order, written through file number 1. GetLogFilename picks the
' log file, and LogDataText appends a row on each call while Logging is on and a name is set.
Imports ActiproSoftware.Windows.Controls.Docking
Imports ActiproSoftware.Windows.Controls.Docking.Serialization
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports ActiproSoftware.Windows.Themes
Imports System.Linq
Imports System.Collections.Generic
Imports System.IO.Ports
Imports System.Windows

Partial Module Utils

    Private Const SND_NOSTOP As Integer = &H10
    Private Const SND_VALID As Integer = &H1F


#Region "Menu"
    Public Sub SaveBetweenMenuRoutine()

    End Sub
    ''' <summary>
    ''' Maps SavedVariable.FenvaVikType to a digital channel count: types 1, 2, 3, 4, 5 and 7 give
    ''' 8, and types 6 and 9 give 16. Any other value returns 0 because Result keeps its Integer
    ''' default. Each test compares against a different constant, so at most one assignment runs. A
    ''' new type value needs an entry here and in GetNumberOfAnalogChannels, since both counts go to
    ''' OutputSampleData together.
    ''' </summary>
    Public Function GetNumberOfDigitalChannels() As Integer
        Dim Result As Integer
        If (SavedVariable.FenvaVikType = 7) Then
            Result = 8
        End If

        If (SavedVariable.FenvaVikType = 1) Then
            Result = 8
        End If


        If (SavedVariable.FenvaVikType = 9) Then
            Result = 16
        End If

        If (SavedVariable.FenvaVikType = 6) Then
            Result = 16
        End If

        If (SavedVariable.FenvaVikType = 3) Then
            Result = 8
        End If

        If (SavedVariable.FenvaVikType = 4) Then
            Result = 8
        End If

        If (SavedVariable.FenvaVikType = 5) Then
            Result = 8
        End If

        If (SavedVariable.FenvaVikType = 2) Then
            Result = 8
        End If

        Return Result
    End Function
    ''' <summary>
    ''' Types 6 and 9 give 2 analog channels, types 3, 4 and 5 give 1, and types 1, 2, 7 and every
    ''' unlisted value give 0. For example, type 6 exports 16 digital and 2 analog channels.
    ''' </summary>
    Public Function GetNumberOfAnalogChannels() As Integer
        Dim Result As Integer
        If (SavedVariable.FenvaVikType = 7) Then
            Result = 0
        End If

        If (SavedVariable.FenvaVikType = 1) Then
            Result = 0
        End If


        If (SavedVariable.FenvaVikType = 9) Then
            Result = 2
        End If

        If (SavedVariable.FenvaVikType = 6) Then
            Result = 2
        End If

        If (SavedVariable.FenvaVikType = 3) Then
            Result = 1
        End If

        If (SavedVariable.FenvaVikType = 4) Then
            Result = 1
        End If

        If (SavedVariable.FenvaVikType = 5) Then
            Result = 1
        End If

        If (SavedVariable.FenvaVikType = 2) Then
            Result = 0
        End If

        Return Result
    End Function
#End Region

    ''' <summary>
    ''' Exports the samples now visible in PaintGrid. The samples under the left and right edge
    ''' pixels bound the range; both are clamped into 0..ActualNumberOfSamples-1 and passed to
    ''' OutputSampleData with the lower value first.
    ''' </summary>
    Public Sub SaveAsMenuRoutineScreenText()

        ' Any runtime error jumps to err, which restores the cursor and shows a message.
        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim fileName As String
        Dim ReturnValue As DialogResult

        Dim filerrcd As Byte
        Dim eofcd As Integer
        Dim counter As Byte

        Dim SavedCursor As System.Windows.Forms.Cursor

        dlg.CheckPathExists = True
        ' FilterIndex is one-based, so 2 preselects the CSV entry rather than All Files.
        dlg.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()
        If (ReturnValue = Windows.Forms.DialogResult.OK) Then

            filerrcd = 0
            eofcd = 0
            counter = 0
            fileName = dlg.FileName
            ' The cursor is saved before the wait cursor is shown. The err handler tests it for
            ' Nothing because an error raised before this point leaves it unset.
            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim i As Integer = 0
            ' Pixel 0 is the left edge of the plot area.
            Dim TempStart As Long = SampleGivenPixel(i)
            ' ActualWidth is a Double; assigning it to the Integer i rounds it to a whole pixel at
            ' the right edge.
            i = Form1.PaintGrid.ActualWidth
            Dim TempEnd As Long = SampleGivenPixel(i)

            ' Clamping example: with 1000 samples, if the left edge maps to -50 and the right edge
            ' to 1200, samples 0 through 999 are exported.
            If (TempStart < 0) Then TempStart = 0
            If (TempEnd < 0) Then TempEnd = 0
            If (TempStart > SavedVariable.ActualNumberOfSamples - 1) Then TempStart = SavedVariable.ActualNumberOfSamples - 1
            If (TempEnd > SavedVariable.ActualNumberOfSamples - 1) Then TempEnd = SavedVariable.ActualNumberOfSamples - 1



            Dim Numsamp2 As Long = Math.Abs(TempStart - TempEnd) + 1
            ' OutputSampleData receives the smaller index first. When both ends clamp to the same
            ' sample, the Else branch passes that sample as both bounds.
            If (TempStart < TempEnd) Then
                OutputSampleData(fileName, TempStart, TempEnd, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)
            Else
                OutputSampleData(fileName, TempEnd, TempStart, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)
            End If

            System.Windows.Forms.Cursor.Current = SavedCursor
        End If


        Exit Sub
err:
        If Not (SavedCursor Is Nothing) Then System.Windows.Forms.Cursor.Current = SavedCursor
        System.Windows.MessageBox.Show("The file could not be saved. " & Err.Description, "Save")
    End Sub
    ''' <summary>
    ''' Exports the whole capture, samples 0 through ActualNumberOfSamples-1, with no pixel or
    ''' cursor lookup.
    ''' </summary>
    Public Sub SaveAsMenuRoutineAllText()

        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim fileName As String
        Dim ReturnValue As DialogResult

        Dim filerrcd As Byte
        Dim eofcd As Integer
        Dim counter As Byte
        Dim SavedCursor As System.Windows.Forms.Cursor

        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()
        If (ReturnValue = Windows.Forms.DialogResult.OK) Then
            filerrcd = 0
            eofcd = 0
            counter = 0
            fileName = dlg.FileName
            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            OutputSampleData(fileName, 0, SavedVariable.ActualNumberOfSamples - 1, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)

            System.Windows.Forms.Cursor.Current = SavedCursor
        End If


        Exit Sub
err:
        If Not (SavedCursor Is Nothing) Then System.Windows.Forms.Cursor.Current = SavedCursor
        System.Windows.MessageBox.Show("The file could not be saved. " & Err.Description, "Save")
    End Sub

    ''' <summary>
    ''' Exports the samples between the X and O cursors, which may be in either order. With TXCursor
    ''' 700 and TOCursor 200, the call receives 200 and then 700. The clamping works on local
    ''' copies, so the stored cursor positions stay as they were.
    ''' </summary>
    Public Sub SaveAsMenuRoutineCursorsText()
        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim fileName As String
        Dim ReturnValue As DialogResult
        Dim filerrcd As Byte
        Dim eofcd As Integer
        Dim counter As Byte
        Dim SavedCursor As System.Windows.Forms.Cursor
        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()
        If (ReturnValue = Windows.Forms.DialogResult.OK) Then
            filerrcd = 0
            eofcd = 0
            counter = 0
            fileName = dlg.FileName
            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim TempStart As Long = SavedVariable.TXCursor
            Dim TempEnd As Long = SavedVariable.TOCursor
            If (TempStart < 0) Then TempStart = 0
            If (TempEnd < 0) Then TempEnd = 0
            If (TempStart > SavedVariable.ActualNumberOfSamples - 1) Then TempStart = SavedVariable.ActualNumberOfSamples - 1
            If (TempEnd > SavedVariable.ActualNumberOfSamples - 1) Then TempEnd = SavedVariable.ActualNumberOfSamples - 1



            Dim Numsamp2 As Long = Math.Abs(TempStart - TempEnd) + 1
            If (TempStart < TempEnd) Then
                OutputSampleData(fileName, TempStart, TempEnd, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)

            Else
                OutputSampleData(fileName, TempEnd, TempStart, SavedVariable.Rate_Renamed, GetNumberOfDigitalChannels, GetNumberOfAnalogChannels, SavedVariable.TTrigger)

            End If

            System.Windows.Forms.Cursor.Current = SavedCursor
        End If


        Exit Sub
err:
        If Not (SavedCursor Is Nothing) Then System.Windows.Forms.Cursor.Current = SavedCursor
        System.Windows.MessageBox.Show("The file could not be saved. " & Err.Description, "Save")
    End Sub

#Region "Save Bus Cursors"
    ''' <summary>
    ''' Writes the decoded bus elements whose start sample lies between the two cursors, one CSV row
    ''' each with time, bus name, signal name and label. Each bus has two lists in
    ''' Decode.DecodeList, at indexes 0 and 1. The routine merges all of them by repeatedly taking
    ''' the unfinished element with the smallest StartSample.
    ''' </summary>
    Public Sub SaveAsMenuRoutineBusCursorsText()
        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim fileName As String
        Dim ReturnValue As DialogResult

        Dim filerrcd As Byte
        Dim eofcd As Integer
        Dim counter As Byte

        Dim SavedCursor As System.Windows.Forms.Cursor

        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()
        If (ReturnValue = Windows.Forms.DialogResult.OK) Then
            filerrcd = 0
            eofcd = 0
            counter = 0
            fileName = dlg.FileName
            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' These clamps write back into SavedVariable, so the cursors stay inside the valid
            ' sample range after the export.
            If (SavedVariable.TXCursor < 0) Then SavedVariable.TXCursor = 0
            If (SavedVariable.TOCursor < 0) Then SavedVariable.TOCursor = 0
            If (SavedVariable.TXCursor >= SavedVariable.ActualNumberOfSamples) Then SavedVariable.TXCursor = SavedVariable.ActualNumberOfSamples - 1
            If (SavedVariable.TOCursor >= SavedVariable.ActualNumberOfSamples) Then SavedVariable.TOCursor = SavedVariable.ActualNumberOfSamples - 1


            ' Bounds 32 and 1 give indexes 0..32 and 0..1, and the loops use buses 0 through 31.
            ' List enumerators are structures, so each one is stored in the array and advanced
            ' through its array element; advancing a copy would leave the stored position
            ' unchanged.
            Dim ListenumDecode(32, 1) As List(Of Global.GalmeVio.Element).Enumerator
            Dim eofdecode(32, 1) As Boolean

            For a As Integer = 0 To 31
                eofdecode(a, 0) = False
                eofdecode(a, 1) = False
                'create a list enumerator for each bus
                ListenumDecode(a, 0) = Decode.DecodeList(a, 0).GetEnumerator
                ' An empty list marks its slot finished at once, so the merge never selects it.
                If ListenumDecode(a, 0).MoveNext = False Then eofdecode(a, 0) = True
                ListenumDecode(a, 1) = Decode.DecodeList(a, 1).GetEnumerator
                If ListenumDecode(a, 1).MoveNext = False Then eofdecode(a, 1) = True
            Next

            ' Output mode replaces any existing file. The err handler closes the same file number,
            ' so a failed export does not leave number 1 open for the next FileOpen(1, ...).
            FileOpen(1, fileName, OpenMode.Output)
            Print(1, "Time(seconds),Bus Name,Signal Name,Data" & vbCrLf)
            Dim firstone As Boolean = True
            Dim lasttime As Long = 0
            Dim found As Boolean
            Dim min As Long
            Dim foundbus As Integer
            Dim foundchan As Integer
            Dim tmpstring As String

            Dim tmpelement As Element
            While (True)
                ' Starting min at a very large value lets the first unfinished slot's StartSample
                ' replace it.
                min = 1000000000000000
                found = False
                ' Buses not in use and logic-type buses are skipped. The strict less-than keeps
                ' the first candidate on a tie, so for equal start samples the lower bus wins and
                ' channel 0 comes before channel 1. Rows come out in time order only as far as
                ' each list is itself ordered by StartSample.
                For c As Integer = 0 To 31
                    If (SavedVariable.WaveInUse(c) = False) Then Continue For
                    If (SavedVariable.BusType(c) = BusType_TYPES.BusTypeLogic) Then Continue For
                    tmpelement = ListenumDecode(c, 0).Current
                    If (Not eofdecode(c, 0)) And (tmpelement.StartSample < min) Then
                        foundbus = c
                        foundchan = 0
                        tmpelement = ListenumDecode(c, 0).Current
                        min = tmpelement.StartSample
                        found = True
                    End If
                    tmpelement = ListenumDecode(c, 1).Current
                    If (Not eofdecode(c, 1)) And (tmpelement.StartSample < min) Then
                        foundbus = c
                        foundchan = 1
                        tmpelement = ListenumDecode(c, 1).Current
                        min = tmpelement.StartSample
                        found = True
                    End If
                Next
                ' When no used non-logic slot has elements left, the loop ends. Otherwise, after
                ' the row decision, the chosen slot's enumerator advances, and the slot is marked
                ' finished when its list runs out.
                If (found = False) Then
                    Exit While
                Else
                    Dim SampleWithinCursorRange As Boolean
                    SampleWithinCursorRange = True
                    ' The range test includes both ends and accepts the cursors in either order.
                    ' With TXCursor 100 and TOCursor 50, start samples 50 through 100 are written.
                    ' Elements outside the range are still consumed, so the merge moves past them.
                    If (SavedVariable.TXCursor < SavedVariable.TOCursor) Then
                        If (min < SavedVariable.TXCursor) Then SampleWithinCursorRange = False
                        If (min > SavedVariable.TOCursor) Then SampleWithinCursorRange = False
                    Else
                        If (min > SavedVariable.TXCursor) Then SampleWithinCursorRange = False
                        If (min < SavedVariable.TOCursor) Then SampleWithinCursorRange = False
                    End If
                    If (SampleWithinCursorRange) Then
                        ' With AbsoluteMenu checked, every row carries the absolute time of its
                        ' start sample. Otherwise only the first written row does, and later rows
                        ' carry "+" and the time since the previous written row. For example, rows
                        ' at samples 1000 and 1500 in relative mode give the time of sample 1000,
                        ' then "+" with the time for 500 samples.
                        If (Form1.AbsoluteMenu.IsChecked = True) Or (firstone = True) Then
                            Print(1, SampleTimeValueString(ListenumDecode(foundbus, foundchan).Current.StartSample) & "," & SavedVariable.WaveName(foundbus) & "," & SavedVariable.BusSignalName(foundbus, foundchan) & "," & ListenumDecode(foundbus, foundchan).Current.Label & vbCrLf)
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                            firstone = False
                        Else
                            Print(1, "+" & AbsoluteTimeString(ListenumDecode(foundbus, foundchan).Current.StartSample - lasttime) & "," & SavedVariable.WaveName(foundbus) & "," & SavedVariable.BusSignalName(foundbus, foundchan) & "," & ListenumDecode(foundbus, foundchan).Current.Label & vbCrLf)
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                            firstone = False
                            tmpstring = "+ " & AbsoluteTimeString(ListenumDecode(foundbus, foundchan).Current.StartSample - lasttime) & "  " & SavedVariable.WaveName(foundbus) & "  " & SavedVariable.BusSignalName(foundbus, foundchan) & "  " & ListenumDecode(foundbus, foundchan).Current.Label
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                        End If

                    End If
                End If
                'do decode stuff
                If (Not ListenumDecode(foundbus, foundchan).MoveNext) Then eofdecode(foundbus, foundchan) = True
            End While
            FileClose(1)
            System.Windows.Forms.Cursor.Current = SavedCursor
        End If


        Exit Sub
err:
        FileClose(1)
        If Not (SavedCursor Is Nothing) Then System.Windows.Forms.Cursor.Current = SavedCursor
        ' Err.Description is appended so the message shows the runtime error's own text.
        System.Windows.MessageBox.Show("The file could not be saved. " & Err.Description, "Save")
    End Sub
#End Region

    ''' <summary>
    ''' Asks for the log file name. Cancel or any error clears LogFilename and sets Logging to
    ''' False, which LogDataText then shows on the log button and label. OK stores the name but does
    ''' not set Logging itself. Here index 2 preselects Text Files.
    ''' </summary>
    Public Sub GetLogFilename()
        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim ReturnValue As DialogResult
        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|Text Files (*.txt)|*.txt|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()

        If (ReturnValue = Windows.Forms.DialogResult.OK) Then
            LogFilename = dlg.FileName
        Else
            LogFilename = ""
            Logging = False
        End If
        Exit Sub

err:
        LogFilename = ""
        Logging = False
    End Sub

    ''' <summary>
    ''' Appends one CSV row per call: the current date and time from Now, the sixteen values d0 to
    ''' d15, then ch1 and ch2, in that order. The file is opened in append mode and closed again on
    ''' every call, so it is not held open between rows. Each call also updates the log button and
    ''' label to match the logging state.
    ''' </summary>
    Public Sub LogDataText(d0 As String, d1 As String, d2 As String, d3 As String, d4 As String, d5 As String, d6 As String, d7 As String, d8 As String, d9 As String, d10 As String, d11 As String, d12 As String, d13 As String, d14 As String, d15 As String, ch1 As String, ch2 As String)
        ' Static keeps the flag across calls. It is set while the error prompt is open. A modal
        ' message box keeps dispatching events, so a call that arrives meanwhile returns at once
        ' instead of reopening file 1 and prompting again.
        Static _logFileInUse As Boolean = False
        On Error GoTo err
        If (_logFileInUse) Then Exit Sub
        ' A row is written only when Logging is set and a file name exists. An empty name left by
        ' a cancelled GetLogFilename falls to the Else branch, which turns logging off.
        If (Logging = True) And (Not (LogFilename = "")) Then
            Logging = True
            Form1.LogButton.Content = "Stop"
            Form1.LogLabel.Foreground = Windows.Media.Brushes.DarkGreen
            Form1.LogLabel.Content = "Logging"
            Dim tmpstr As String

            tmpstr = LogFilename

            FileOpen(1, tmpstr, OpenMode.Append)
            Print(1, Now & "," & d0 & "," & d1 & "," & d2 & "," & d3 & "," & d4 & "," & d5 & "," & d6 & "," & d7 & "," & d8 & "," & d9 & "," & d10 & "," & d11 & "," & d12 & "," & d13 & "," & d14 & "," & d15 & "," & ch1 & "," & ch2 & vbCrLf)
            FileClose(1)

        Else
            Form1.LogButton.Content = "Start"
            Logging = False
            Form1.LogLabel.Foreground = Windows.Media.Brushes.Crimson
            Form1.LogLabel.Content = "Not Logging"

        End If
        Exit Sub
err:
        ' On an access failure the row is lost. Answering Yes leaves Logging on so the next call
        ' tries the file again; No turns logging off and resets the button and label.
        FileClose(1)
        _logFileInUse = True
        If System.Windows.MessageBox.Show("The Log File cannot be accessed. Continue logging? If you have it open in another program, close the file and press YES.  To stop logging, press NO.", "File in use", System.Windows.MessageBoxButton.YesNo) <> System.Windows.MessageBoxResult.Yes Then
            Form1.LogButton.Content = "Start"
            Logging = False
            Form1.LogLabel.Foreground = Windows.Media.Brushes.Crimson
            Form1.LogLabel.Content = "Not Logging"
        End If
        ' Cleared once the prompt closes, so later calls can write again.
        _logFileInUse = False
    End Sub



#Region "SaveBusCursorsRaw"
    ''' <summary>
    ''' Uses the same merge as the cursor bus export, but the range runs from
    ''' SavedVariable.TStartingSample to the sample under the right edge pixel of PaintGrid. The
    ''' cursor clamps at its start still write back into SavedVariable.
    ''' </summary>
    Public Sub SaveAsMenuRoutineBusScreenText()
        On Error GoTo err
        Dim dlg As New SaveFileDialog
        Dim fileName As String
        Dim ReturnValue As DialogResult

        Dim filerrcd As Byte
        Dim eofcd As Integer
        Dim counter As Byte

        Dim SavedCursor As System.Windows.Forms.Cursor

        dlg.CheckPathExists = True
        dlg.Filter = "All Files (*.*)|*.*|CSV Files (*.csv)|*.csv"
        dlg.FilterIndex = 2
        ReturnValue = dlg.ShowDialog()
        If (ReturnValue = Windows.Forms.DialogResult.OK) Then
            filerrcd = 0
            eofcd = 0
            counter = 0
            fileName = dlg.FileName
            SavedCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If (SavedVariable.TXCursor < 0) Then SavedVariable.TXCursor = 0
            If (SavedVariable.TOCursor < 0) Then SavedVariable.TOCursor = 0
            If (SavedVariable.TXCursor >= SavedVariable.ActualNumberOfSamples) Then SavedVariable.TXCursor = SavedVariable.ActualNumberOfSamples - 1
            If (SavedVariable.TOCursor >= SavedVariable.ActualNumberOfSamples) Then SavedVariable.TOCursor = SavedVariable.ActualNumberOfSamples - 1


            Dim ListenumDecode(32, 1) As List(Of Global.GalmeVio.Element).Enumerator
            Dim eofdecode(32, 1) As Boolean

            For a As Integer = 0 To 31
                eofdecode(a, 0) = False
                eofdecode(a, 1) = False
                'create a list enumerator for each bus
                ListenumDecode(a, 0) = Decode.DecodeList(a, 0).GetEnumerator
                If ListenumDecode(a, 0).MoveNext = False Then eofdecode(a, 0) = True
                ListenumDecode(a, 1) = Decode.DecodeList(a, 1).GetEnumerator
                If ListenumDecode(a, 1).MoveNext = False Then eofdecode(a, 1) = True
            Next

            FileOpen(1, fileName, OpenMode.Output)
            Print(1, "Time(seconds),Bus Name,Signal Name,Data" & vbCrLf)
            Dim firstone As Boolean = True
            ' Here lasttime and min are Integer rather than Long, and the sentinel 2000000000 fits
            ' below the Integer maximum of 2147483647.
            Dim lasttime As Integer = 0
            Dim found As Boolean
            Dim min As Integer
            Dim foundbus As Integer
            Dim foundchan As Integer
            Dim tmpstring As String

            Dim tmpelement As Element
            While (True)
                min = 2000000000
                found = False
                For c As Integer = 0 To 31
                    If (SavedVariable.WaveInUse(c) = False) Then Continue For
                    If (SavedVariable.BusType(c) = BusType_TYPES.BusTypeLogic) Then Continue For
                    tmpelement = ListenumDecode(c, 0).Current
                    If (Not eofdecode(c, 0)) And (tmpelement.StartSample < min) Then
                        foundbus = c
                        foundchan = 0
                        tmpelement = ListenumDecode(c, 0).Current
                        min = tmpelement.StartSample
                        found = True
                    End If
                    tmpelement = ListenumDecode(c, 1).Current
                    If (Not eofdecode(c, 1)) And (tmpelement.StartSample < min) Then
                        foundbus = c
                        foundchan = 1
                        tmpelement = ListenumDecode(c, 1).Current
                        min = tmpelement.StartSample
                        found = True
                    End If
                Next
                If (found = False) Then
                    Exit While
                Else
                    Dim SampleWithinCursorRange As Boolean
                    SampleWithinCursorRange = True
                    ' Both ends are included. With TStartingSample 5000 and the right edge at
                    ' sample 6000, an element starting at 4999 is skipped and one at 6000 is
                    ' written.
                    If (min < SavedVariable.TStartingSample) Then SampleWithinCursorRange = False
                    ' The right edge sample is looked up again for every merged element.
                    If (min > SampleGivenPixel(Form1.PaintGrid.ActualWidth)) Then SampleWithinCursorRange = False

                    If (SampleWithinCursorRange) Then
                        If (Form1.AbsoluteMenu.IsChecked = True) Or (firstone = True) Then
                            Print(1, SampleTimeValueString(ListenumDecode(foundbus, foundchan).Current.StartSample) & "," & SavedVariable.WaveName(foundbus) & "," & SavedVariable.BusSignalName(foundbus, foundchan) & "," & ListenumDecode(foundbus, foundchan).Current.Label & vbCrLf)
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                            firstone = False
                        Else
                            Print(1, "+" & AbsoluteTimeString(ListenumDecode(foundbus, foundchan).Current.StartSample - lasttime) & "," & SavedVariable.WaveName(foundbus) & "," & SavedVariable.BusSignalName(foundbus, foundchan) & "," & ListenumDecode(foundbus, foundchan).Current.Label & vbCrLf)
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                            firstone = False
                            tmpstring = "+ " & AbsoluteTimeString(ListenumDecode(foundbus, foundchan).Current.StartSample - lasttime) & "  " & SavedVariable.WaveName(foundbus) & "  " & SavedVariable.BusSignalName(foundbus, foundchan) & "  " & ListenumDecode(foundbus, foundchan).Current.Label
                            lasttime = ListenumDecode(foundbus, foundchan).Current.StartSample
                        End If

                    End If
                End If
                'do decode stuff
                If (Not ListenumDecode(foundbus, foundchan).MoveNext) Then eofdecode(foundbus, foundchan) = True
            End While
            FileClose(1)
            System.Windows.Forms.Cursor.Current = SavedCursor
        End If


        Exit Sub
err:
        FileClose(1)
        If Not (SavedCursor Is Nothing) Then System.Windows.Forms.Cursor.Current = SavedCursor
        System.Windows.MessageBox.Show("The file could not be saved. " & Err.Description, "Save")
    End Sub
#End Region

End Module
