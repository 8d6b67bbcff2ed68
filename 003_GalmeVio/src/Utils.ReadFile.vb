Partial Module Utils
    ''' <summary>
    ''' Loads a saved session from a text file opened as file number 1 and read with Input, which
    ''' takes one comma- or line-delimited field per call. Nearly every setting is stored as a label
    ''' field followed by its value, so each label is read into tempstr and thrown away. The reads
    ''' must stay in exactly the order the file was written, because one extra or missing read
    ''' shifts every later value. Returns False only when the open fails; otherwise it loads the
    ''' sample data, rebuilds buffers and redraws the display.
    ''' </summary>
    Public Function ReadFile(ByRef Filename As String) As Boolean
        ' The title changes before the open is tried, so it shows the new name even when the open
        ' fails and False is returned.
        Form1.Title = "GalmeVio - " + ParsePath(Filename, 0)
        ' Error1 covers only the open; once the open succeeds, the handler switches to RetErr.
        On Error GoTo Error1
        FileOpen(1, Filename, OpenMode.Input)
        ' From here on, a read error jumps to RetErr, whose Resume Next continues at the following
        ' statement. A short or malformed file therefore leaves later settings unread or partly
        ' read, and the function still returns True.
        On Error GoTo RetErr
        Dim temp As Single
        Dim tempflag As Boolean
        Dim temp2 As Integer
        Dim tempstr As String
        Dim tempstr2 As String
        Dim i, j As Integer
        Dim saveIt As Integer
        ' NumberOfSamples is overwritten from the file further down. Its current value is kept
        ' here and put back before the buffer is rebuilt, and the file's value is moved to
        ' NewNumberOfSamples.
        saveIt = SavedVariable.NumberOfSamples
        ' Two leading fields are skipped before the highlighted wave index.
        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, SavedVariable.WaveHighlighted)
        i = 0
        ' One pass per bus slot, 16 in all (0 to 15), each reading 52 label/value pairs into that
        ' slot's entry of every per-bus array.
        Do
            Input(1, tempstr)
            Input(1, SavedVariable.BusType(i))
            Input(1, tempstr)
            Input(1, SavedVariable.Bus(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ShowVal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.HexVal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.Delimiter(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ShowAll(i))
            Input(1, tempstr)
            Input(1, SavedVariable.BytesPerLine(i))
            Input(1, tempstr)
            Input(1, SavedVariable.Channels(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ClockSignals(i))
            Input(1, tempstr)
            Input(1, SavedVariable.UseClock(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ClockEdge(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SerialChannel(i))
            Input(1, tempstr)
            Input(1, SavedVariable.AlignValue(i))
            Input(1, tempstr)
            Input(1, SavedVariable.AlignEdge(i))
            Input(1, tempstr)
            Input(1, SavedVariable.UseAlignChannel(i))
            Input(1, tempstr)
            Input(1, SavedVariable.AlignChannel(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ClockChannel(i))
            Input(1, tempstr)
            Input(1, SavedVariable.BitsPerValue(i))
            Input(1, tempstr)
            Input(1, SavedVariable.msbfirst(i))
            Input(1, tempstr)
            Input(1, SavedVariable.DPlusSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.DMinusSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.USBSpeed(i))
            Input(1, tempstr)
            Input(1, SavedVariable.USBAddr(i))
            Input(1, tempstr)
            Input(1, SavedVariable.USBEndpoint(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SOF(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SDASignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SCLSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ShowAck(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SSsignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SCKsignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MOSISignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MISOSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MISOEdge(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MOSIEdge(i))
            Input(1, tempstr)
            Input(1, SavedVariable.SSOn(i))
            Input(1, tempstr)
            Input(1, SavedVariable.CanSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.BitRate(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MinID(i))
            Input(1, tempstr)
            Input(1, SavedVariable.MaxID(i))
            Input(1, tempstr)
            Input(1, SavedVariable.OneWireSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.I2SWordSelectSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.I2SClkSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.I2SDataSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ClkSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.DataSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.AsyncSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.BaudRate(i))
            Input(1, tempstr)
            Input(1, SavedVariable.DataBits(i))
            Input(1, tempstr)
            Input(1, SavedVariable.Parity(i))
            Input(1, tempstr)
            Input(1, SavedVariable.ASCII(i))
            ' The ASCII value just read is replaced by 16 on every pass, so the stored setting is
            ' discarded.
            SavedVariable.ASCII(i) = 16
            Input(1, tempstr)
            Input(1, SavedVariable.PS2DataSignal(i))
            Input(1, tempstr)
            Input(1, SavedVariable.PS2ClockSignals(i))
            i = i + 1
        Loop While i <= 15
        Input(1, tempstr)
        ' TCenterSample is read here and twice more further down; only the last read, after
        ' TStartingSample, survives.
        Input(1, SavedVariable.TCenterSample)
        Input(1, tempstr)
        ' temp2 is a throwaway here, and OffsetValue is read twice, so only the second stored
        ' value is kept.
        Input(1, Infinite)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, OffsetValue)
        Input(1, tempstr)
        Input(1, OffsetValue)
        Input(1, tempstr)
        Input(1, SavedVariable.TimePerDiv)
        Input(1, tempstr)
        Input(1, MaxNumberOfSamples)
        Input(1, tempstr)
        Input(1, SavedVariable.ActualNumberOfSamples)
        Input(1, tempstr)
        Input(1, TimeFlag)
        Input(1, tempstr)
        Input(1, SavedVariable.Rate_Renamed)

        Input(1, tempstr)
        Input(1, MaxRate)

        Input(1, tempstr)
        Input(1, SavedVariable.Captured)


        Input(1, tempstr)
        Input(1, TRIGValidSetting)

        Input(1, tempstr)
        Input(1, CLKEdgeSetting)


        Input(1, tempstr)
        Input(1, SavedVariable.TriggerOffset)

        Input(1, tempstr)
        Input(1, SavedVariable.KnobValue2)

        Input(1, tempstr)
        Input(1, NumberOfSections)

        Input(1, tempstr)
        Input(1, SavedVariable.ScopeVoltsPerDiv)

        Input(1, tempstr)
        Input(1, SavedVariable.TCenterSample)

        Input(1, tempstr)
        Input(1, ScreenMax)

        Input(1, tempstr)
        Input(1, ScreenMin)

        Input(1, tempstr)
        Input(1, SavedVariable.Initialized)

        Input(1, tempstr)
        ' The file's sample count sits in NumberOfSamples only until the swap after the file is
        ' closed.
        Input(1, SavedVariable.NumberOfSamples)
        ' 256 label/value pairs that nothing here keeps are read only to move past them.
        For i = 0 To 255
            Input(1, tempstr)
            Input(1, tempstr)
        Next
        ' Another 16 by 4 groups of four fields, 256 fields in all, are skipped the same way.
        For i = 0 To 15
            For j = 0 To 3
                Input(1, tempstr)
                Input(1, tempstr)
                Input(1, tempstr)
                Input(1, tempstr)
            Next
        Next

        ' Three fields are discarded, then ScaleP is read with no label read before it.
        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, tempstr)

        Input(1, ScaleP)
        Input(1, tempstr)
        Input(1, SavedVariable.TOCursor)
        Input(1, tempstr)
        Input(1, SavedVariable.TCurrentCursor)
        Input(1, tempstr)
        Input(1, SavedVariable.TXCursor)
        Input(1, tempstr)
        Input(1, SavedVariable.TY1Cursor)
        Input(1, tempstr)
        Input(1, SavedVariable.TY2Cursor)
        Input(1, tempstr)
        Input(1, SavedVariable.TScale)
        ' Three fields between TScale and TStartingSample are skipped.
        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, SavedVariable.TStartingSample)
        Input(1, tempstr)
        Input(1, SavedVariable.TCenterSample)
        Input(1, tempstr)
        Input(1, CalibrationSlope)
        Input(1, tempstr)
        Input(1, Scope1GroundCalibrationLevel)
        Input(1, tempstr)
        Input(1, Scope1DisplayCenterVolts)
        Input(1, tempstr)
        Input(1, Scope1TriggerLevel)
        Input(1, tempstr)
        Input(1, Scope1TriggerSlope)
        Input(1, tempstr)
        Input(1, SavedVariable.VoltsPerPixel)
        Input(1, tempstr)
        Input(1, SavedVariable.NumberOfDiv)
        Input(1, tempstr)
        Input(1, AnalogWaveIndex)

        Input(1, tempstr)
        Input(1, SavedVariable.DigitalHighOn)
        Input(1, tempstr)
        Input(1, SavedVariable.DigitalLowOn)
        Input(1, tempstr)
        Input(1, SavedVariable.AnalogHighOn)
        Input(1, tempstr)
        Input(1, SavedVariable.AnalogLowOn)

        ' 17 entries (0 to 16) of six fields each are skipped.
        For i = 0 To 16
            Input(1, tempstr)
            Input(1, tempstr)
            Input(1, tempstr)
            Input(1, tempstr)
            Input(1, tempstr)
            Input(1, tempstr)
        Next

        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, tempstr)
        Input(1, SavedVariable.XCursorsOn)
        Input(1, tempstr)
        Input(1, SavedVariable.YCursorsOn)


        ' The outer index i is the second subscript, so each run of 16 stored values fills
        ' SignalsInWave(0..15, i) for one i before moving on.
        For i = 0 To 15
            For j = 0 To 15
                Input(1, tempstr)
                Input(1, SavedVariable.SignalsInWave(j, i))
            Next
        Next

        Input(1, tempstr)
        Input(1, GlobalCalValue)

        ' Each of the 16 stored names is copied into both WaveName and SignalNameOnScreen.
        For i = 0 To 15
            Input(1, tempstr)
            Input(1, tempstr2)
            SavedVariable.WaveName(i) = tempstr2
            SavedVariable.SignalNameOnScreen(i) = tempstr2
        Next
        ' From here up to the raw character reads, 24 label/value pairs are read into scratch
        ' variables and discarded.
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, tempflag)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, temp2)
        Input(1, tempstr)
        Input(1, tempstr2)
        Input(1, tempstr)
        Input(1, tempstr2)
        On Error GoTo RetErr
        ' InputString reads raw characters instead of delimited fields: one character, then eight
        ' more that decide whether the optional section follows.
        tempstr = InputString(1, 1)
        tempstr = InputString(1, 8)
        ' If the eight characters begin with "Samples", the optional section is absent. Everything
        ' up to the file close is then skipped, leaving units, scaling, markers and protocol
        ' settings as they were. Otherwise, MaxNavigationPoints more characters are read and
        ' discarded before the delimited fields resume.
        If Not Left(tempstr, Len("Samples")) = "Samples" Then
            tempstr = InputString(1, MaxNavigationPoints)

            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempflag)
            Input(1, tempstr)
            Input(1, tempflag)
            Input(1, tempstr)
            Input(1, tempflag)
            Input(1, tempstr)
            Input(1, tempstr2)
            ' Only the two units strings and four scale values (a slope and an offset per channel)
            ' are kept from this block; the other fields are skipped.
            SavedVariable.CH1Units = tempstr2
            Input(1, tempstr)
            Input(1, tempstr2)
            SavedVariable.CH2Units = tempstr2
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, temp)
            SavedVariable.CH1ScaleSlope = temp
            Input(1, tempstr)
            Input(1, temp)
            SavedVariable.CH1ScaleOffset = temp
            Input(1, tempstr)
            Input(1, temp)
            SavedVariable.CH2ScaleSlope = temp
            Input(1, tempstr)
            Input(1, temp)
            SavedVariable.CH2ScaleOffset = temp

            ' 101 marker entries (0 to 100) follow, five label/value pairs each.
            For i = 0 To 100
                Input(1, tempstr)
                Input(1, temp2)
                SavedVariable.MarkerWave(i) = temp2
                Input(1, tempstr)
                Input(1, temp2)
                SavedVariable.MarkerPosition(i) = temp2
                Input(1, tempstr)
                ' The label is read into tempstr and then overwritten by the marker text read
                ' straight after it.
                Input(1, tempstr)
                SavedVariable.MarkerText(i) = tempstr
                Input(1, tempstr)
                Input(1, temp2)
                ' The stored direction is shifted by MARKER_TYPE_MARKER before saving, so a file
                ' value of 2 is kept as 2 + MARKER_TYPE_MARKER.
                temp2 += MARKER_TYPE_MARKER
                SavedVariable.MarkerDirection(i) = temp2
                Input(1, tempstr)
                Input(1, tempflag)
                SavedVariable.MarkerOn(i) = tempflag
            Next
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempstr2)
            Input(1, tempstr)
            Input(1, tempflag)
            On Error GoTo RetErr
            ' A second "Samples" check, using the same one-plus-eight character reads, guards the
            ' protocol block.
            tempstr = InputString(1, 1)
            tempstr = InputString(1, 8)
            If Not Left(tempstr, Len("Samples")) = "Samples" Then

                ' Six more characters are consumed, and then slot 0's flag is read with no label
                ' read before it, unlike slots 1 to 15 in the loop below.
                tempstr = InputString(1, 6)
                Input(1, tempflag)
                SavedVariable.ProtocolOn(0) = tempflag
                Input(1, tempstr)
                Input(1, tempstr2)
                SavedVariable.ProtocolFile(0) = tempstr2

                For i = 1 To 15
                    Input(1, tempstr)
                    Input(1, tempflag)
                    SavedVariable.ProtocolOn(i) = tempflag
                    Input(1, tempstr)
                    Input(1, tempstr2)
                    SavedVariable.ProtocolFile(i) = tempstr2

                Next

            End If
        End If
        ' File number 1 is released here; the sample data is read afterwards by
        ' ExtracTBufferFromFile using the file name, not this handle.
        FileClose(1)
        ' The captured voltage range and offset for both channels are reset to 20.0 and 0.0 on
        ' every load, whatever the file held.
        SavedVariable.VoltageCapturedRange_CH1 = 20.0
        SavedVariable.VoltageCapturedRange_CH2 = 20.0
        SavedVariable.VoltageCapturedOffset_CH1 = 0.0
        SavedVariable.VoltageCapturedOffset_CH2 = 0.0
        ' NewNumberOfSamples carries the loaded count while NumberOfSamples returns to its value
        ' on entry; UpdateBuffer runs after this swap.
        SavedVariable.NewNumberOfSamples = SavedVariable.NumberOfSamples
        SavedVariable.NumberOfSamples = saveIt

        ' Progress steps through 50, 75 and 100, with a 50 ms pause after each status update, and
        ' then the bar is hidden.
        Form1.Progress.Value = 50
        Form1.Status.Content = "Allocating Buffer"
        DelayMS(50)
        UpdateBuffer()

        Form1.Progress.Value = 75

        Form1.Status.Content = "Reading Sample Data"
        DelayMS(50)
        ' The sample data comes from the same file through a separate routine, with the restored
        ' NumberOfSamples as the count.
        ExtracTBufferFromFile(Filename, SavedVariable.NumberOfSamples)

        Form1.Progress.Value = 100
        Form1.Status.Content = "Ready"
        DelayMS(50)
        Form1.Progress.Visibility = System.Windows.Visibility.Hidden

        ReadFile = True
        ' After the result is set, compression is initialised over samples 0 to NumberOfSamples,
        ' buses are evaluated, and then the screen is laid out and drawn, in that order.
        ClearNext = True
        Dim SampleRate As Integer = GetSampleRate(SavedVariable.Rate_Renamed)

        InitCompression(0, SavedVariable.NumberOfSamples)
        EvaluateBusses()
        ArrangeScreen()
        DrawWaves()
        Exit Function
' Reached from any read error after the open; execution resumes at the statement after the failing
' one.
RetErr:
        Resume Next
' Reached only when FileOpen fails; the function returns False without touching the buffers or the
' display.
Error1:
        FileClose(1)
        ReadFile = False
    End Function

End Module
