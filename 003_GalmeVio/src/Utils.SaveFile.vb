' Writes the program's capture settings and display state to a text file, one name/value record
' per line, then passes the same file name to AppendSampleData. SaveFile reads shared state from
' SavedVariable, SavedConfig, several module-level values and the scroll bars on Form1, so that
' state must be set up before it runs. Records go out on file number 1, which is closed before
' AppendSampleData is called. Any runtime error jumps to a handler that closes the file, shows a
' message and returns False.
Partial Module Utils
#Region "File I/O"
    ''' <summary>
    ''' Saves the current file data.
    ''' </summary>
    Public Function SaveFile(ByRef Filename As String) As Boolean

        ' j is reused as the index of every loop below, each with its own upper bound.
        Dim j As Integer
        ' ch is used only as the channel index inside the nested wave/channel loop.
        Dim ch As Integer
        ' The title is set before the error handler is installed, so it shows the new name even
        ' when the save then fails.
        Form1.Title = "GalmeVio - " + ParsePath(Filename, 0)
        ' From here on, a runtime error goes to error_h. That includes errors raised while
        ' AppendSampleData runs and not handled there.
        On Error GoTo error_h
        '   Open file for output.
        FileOpen(1, Filename, OpenMode.Output)

        ' WriteLine puts quotes around strings, separates items with commas and ends each call
        ' with a newline. The header is therefore one quoted string holding today's date in long
        ' form.
        WriteLine(1, "GalmeVio Data File  " + Format(Today, "LONG DATE"))
        ' Every later record is a quoted key followed by its value on one line. The order of these
        ' calls is the order of lines in the file, so reordering them changes the file layout.
        WriteLine(1, "SavedVariable.WaveHighlighted", SavedVariable.WaveHighlighted)
        ' The bound is inclusive, so every per-channel array needs indexes 0 through 31.
        For j = 0 To 31
            ' Write the Bus type
            WriteLine(1, "BusType" & Str(j), SavedVariable.BusType(j))
            ' Write the bus lines
            WriteLine(1, "Bus" & Str(j), SavedVariable.Bus(j))
            ' Str puts a leading space before a non-negative number. For j = 3 the keys read
            ' "BusType 3", "Bus 3", "ShowVal 3" and so on, and every indexed key in this file
            ' carries that space.
            WriteLine(1, "ShowVal" & Str(j), SavedVariable.ShowVal(j))
            WriteLine(1, "HexVal" & Str(j), SavedVariable.HexVal(j))
            WriteLine(1, "Delimiter" & Str(j), SavedVariable.Delimiter(j))
            WriteLine(1, "ShowAll" & Str(j), SavedVariable.ShowAll(j))
            WriteLine(1, "BytesPerLine" & Str(j), SavedVariable.BytesPerLine(j))
            WriteLine(1, "Channels" & Str(j), SavedVariable.Channels(j))
            ' The key here is "ClockSignal" while the array is ClockSignals.
            WriteLine(1, "ClockSignal" & Str(j), SavedVariable.ClockSignals(j))
            WriteLine(1, "UseClock" & Str(j), SavedVariable.UseClock(j))
            WriteLine(1, "ClockEdge" & Str(j), SavedVariable.ClockEdge(j))
            WriteLine(1, "SerialChannel" & Str(j), SavedVariable.SerialChannel(j))
            WriteLine(1, "AlignValue" & Str(j), SavedVariable.AlignValue(j))
            WriteLine(1, "AlignEdge" & Str(j), SavedVariable.AlignEdge(j))
            WriteLine(1, "AlignChannel" & Str(j), SavedVariable.AlignChannel(j))
            WriteLine(1, "UseAlignChannel" & Str(j), SavedVariable.UseAlignChannel(j))
            WriteLine(1, "ClockChannel" & Str(j), SavedVariable.ClockChannel(j))
            WriteLine(1, "BitsPerValue" & Str(j), SavedVariable.BitsPerValue(j))
            WriteLine(1, "msbfirst" & Str(j), SavedVariable.msbfirst(j))
            WriteLine(1, "DPlusSignal" & Str(j), SavedVariable.DPlusSignal(j))
            WriteLine(1, "DMinusSignal" & Str(j), SavedVariable.DMinusSignal(j))
            WriteLine(1, "USBSpeed" & Str(j), SavedVariable.USBSpeed(j))
            WriteLine(1, "USBAddr" & Str(j), SavedVariable.USBAddr(j))
            WriteLine(1, "USBEndpoint" & Str(j), SavedVariable.USBEndpoint(j))
            WriteLine(1, "SOF" & Str(j), SavedVariable.SOF(j))
            WriteLine(1, "SDASignal" & Str(j), SavedVariable.SDASignal(j))
            WriteLine(1, "SCLSignal" & Str(j), SavedVariable.SCLSignal(j))
            WriteLine(1, "ShowAck" & Str(j), SavedVariable.ShowAck(j))
            WriteLine(1, "SSsignal" & Str(j), SavedVariable.SSsignal(j))
            WriteLine(1, "SCKsignal" & Str(j), SavedVariable.SCKsignal(j))
            WriteLine(1, "MOSISignal" & Str(j), SavedVariable.MOSISignal(j))
            WriteLine(1, "MISOSignal" & Str(j), SavedVariable.MISOSignal(j))
            WriteLine(1, "MISOEdge" & Str(j), SavedVariable.MISOEdge(j))
            WriteLine(1, "MOSIEdge" & Str(j), SavedVariable.MOSIEdge(j))
            WriteLine(1, "SSOn" & Str(j), SavedVariable.SSOn(j))
            WriteLine(1, "CanSignal" & Str(j), SavedVariable.CanSignal(j))
            WriteLine(1, "BitRate" & Str(j), SavedVariable.BitRate(j))
            WriteLine(1, "MinID" & Str(j), SavedVariable.MinID(j))
            WriteLine(1, "MaxID" & Str(j), SavedVariable.MaxID(j))
            WriteLine(1, "OneWireSignal" & Str(j), SavedVariable.OneWireSignal(j))
            WriteLine(1, "I2SWordSelectSignal" & Str(j), SavedVariable.I2SWordSelectSignal(j))
            WriteLine(1, "I2SClkSignal" & Str(j), SavedVariable.I2SClkSignal(j))
            WriteLine(1, "I2SDataSignal" & Str(j), SavedVariable.I2SDataSignal(j))
            WriteLine(1, "ClkSignal" & Str(j), SavedVariable.ClkSignal(j))
            WriteLine(1, "DataSignal" & Str(j), SavedVariable.DataSignal(j))
            WriteLine(1, "AsyncSignal" & Str(j), SavedVariable.AsyncSignal(j))
            WriteLine(1, "BaudRate" & Str(j), SavedVariable.BaudRate(j))
            WriteLine(1, "DataBits" & Str(j), SavedVariable.DataBits(j))
            WriteLine(1, "Parity" & Str(j), SavedVariable.Parity(j))
            WriteLine(1, "ASCII" & Str(j), SavedVariable.ASCII(j))
            WriteLine(1, "PS2DataSignal" & Str(j), SavedVariable.PS2DataSignal(j))
            ' The key drops the trailing s of PS2ClockSignals. Each channel writes all 52 records
            ' whatever its BusType, giving 1664 records for the 32 channels.
            WriteLine(1, "PS2ClockSignal" & Str(j), SavedVariable.PS2ClockSignals(j))
        Next j

        ' Scalar state follows, mixing SavedVariable members with module-level values. Each is
        ' written under the key given as the first argument.
        WriteLine(1, "SavedVariable.TCenterSample", SavedVariable.TCenterSample)
        WriteLine(1, "Infinite", Infinite)
        WriteLine(1, "SavedVariable.TimelineMode", SavedVariable.TimelineMode)
        WriteLine(1, "OffsetValue", OffsetValue)
        WriteLine(1, "OffsetValue", OffsetValue)
        WriteLine(1, "SavedVariable.TimePerDiv", SavedVariable.TimePerDiv)
        WriteLine(1, "MaxNumberOfSamples", MaxNumberOfSamples)
        WriteLine(1, "SavedVariable.ActualSavedVariable.NumberOfSamples", SavedVariable.ActualNumberOfSamples)
        WriteLine(1, "TimeFlag", TimeFlag)
        ' The key is "Rate" although the value comes from Rate_Renamed.
        WriteLine(1, "Rate", SavedVariable.Rate_Renamed)
        WriteLine(1, "MaxRate", MaxRate)
        WriteLine(1, "SavedVariable.Captured", SavedVariable.Captured)
        WriteLine(1, "TRIGValidSetting", TRIGValidSetting)
        WriteLine(1, "CLKEdgeSetting", CLKEdgeSetting)
        WriteLine(1, "SavedVariable.TriggerOffset", SavedVariable.TriggerOffset)
        WriteLine(1, "SavedVariable.KnobValue2", SavedVariable.KnobValue2)
        WriteLine(1, "NumberOfSections", NumberOfSections)
        WriteLine(1, "SavedVariable.ScopeVoltsPerDiv", SavedVariable.ScopeVoltsPerDiv)
        WriteLine(1, "SavedVariable.TCenterSample", SavedVariable.TCenterSample)
        WriteLine(1, "ScreenMax", ScreenMax)
        WriteLine(1, "ScreenMin", ScreenMin)
        WriteLine(1, "Initialized", SavedVariable.Initialized)
        WriteLine(1, "SavedVariable.NumberOfSamples", SavedVariable.NumberOfSamples)
        ' Writes 256 buffer entries, keyed from "SavedVariable.TBuffer 0" to
        ' "SavedVariable.TBuffer 255".
        For j = 0 To 255
            WriteLine(1, "SavedVariable.TBuffer" & Str(j), SavedVariable.TBuffer(j))
        Next j
        ' Writes one trigger setting per channel index, 0 through 31.
        For j = 0 To 31
            WriteLine(1, "SavedVariable.TriggerSetting" & Str(j), SavedVariable.TriggerSetting(j))
        Next j
        WriteLine(1, "SavedVariable.TriggerStates", SavedVariable.TriggerStates)
        WriteLine(1, "ScaleP", ScaleP)
        WriteLine(1, "SavedVariable.TOCursor", SavedVariable.TOCursor)
        WriteLine(1, "SavedVariable.TCurrentCursor", SavedVariable.TCurrentCursor)
        WriteLine(1, "SavedVariable.TXCursor", SavedVariable.TXCursor)
        WriteLine(1, "SavedVariable.TY1Cursor", SavedVariable.TY1Cursor)
        WriteLine(1, "SavedVariable.TY2Cursor", SavedVariable.TY2Cursor)
        WriteLine(1, "SavedVariable.TScale", SavedVariable.TScale)
        ' TSubScale is always written as the literal 0, not read from any variable.
        WriteLine(1, "TSubScale", 0)
        WriteLine(1, "SavedVariable.TStartingSample", SavedVariable.TStartingSample)
        WriteLine(1, "SavedVariable.TCenterSample", SavedVariable.TCenterSample)
        WriteLine(1, "CalibrationSlope", CalibrationSlope)
        WriteLine(1, "Scope1GroundCalibrationLevel", Scope1GroundCalibrationLevel)
        WriteLine(1, "Scope1DisplayCenterVolts", Scope1DisplayCenterVolts)
        WriteLine(1, "Scope1TriggerLevel", Scope1TriggerLevel)
        WriteLine(1, "Scope1TriggerSlope", Scope1TriggerSlope)
        WriteLine(1, "SavedVariable.VoltsPerPixel", SavedVariable.VoltsPerPixel)
        WriteLine(1, "SavedVariable.NumberOfDiv", SavedVariable.NumberOfDiv)
        WriteLine(1, "AnalogWaveIndex", AnalogWaveIndex)
        WriteLine(1, "SavedVariable.DigitalHighOn", SavedVariable.DigitalHighOn)
        WriteLine(1, "SavedVariable.DigitalLowOn", SavedVariable.DigitalLowOn)
        WriteLine(1, "SavedVariable.AnalogHighOn", SavedVariable.AnalogHighOn)
        WriteLine(1, "SavedVariable.AnalogLowOn", SavedVariable.AnalogLowOn)
        ' There are 18 signal colours, 0 through 17. Each is split into its alpha, red, green and
        ' blue bytes as four records, making 72 in all.
        For j = 0 To 17
            WriteLine(1, "SigColorA" & Str(j), SavedVariable.SigColor(j).A)
            WriteLine(1, "SigColorR" & Str(j), SavedVariable.SigColor(j).R)
            WriteLine(1, "SigColorG" & Str(j), SavedVariable.SigColor(j).G)
            WriteLine(1, "SigColorB" & Str(j), SavedVariable.SigColor(j).B)

        Next j
        ' The SavedConfig colours use the same four-component split, with unindexed keys.
        WriteLine(1, "SavedConfig.AnalogColorA", SavedConfig.AnalogColor.A)
        WriteLine(1, "SavedConfig.AnalogColorR", SavedConfig.AnalogColor.R)
        WriteLine(1, "SavedConfig.AnalogColorG", SavedConfig.AnalogColor.G)
        WriteLine(1, "SavedConfig.AnalogColorB", SavedConfig.AnalogColor.B)
        WriteLine(1, "SavedConfig.XCursorColorA", SavedConfig.XCursorColor.A)
        WriteLine(1, "SavedConfig.XCursorColorR", SavedConfig.XCursorColor.R)
        WriteLine(1, "SavedConfig.XCursorColorG", SavedConfig.XCursorColor.G)
        WriteLine(1, "SavedConfig.XCursorColorB", SavedConfig.XCursorColor.B)
        WriteLine(1, "SavedConfig.OCursorColorA", SavedConfig.OCursorColor.A)
        WriteLine(1, "SavedConfig.OCursorColorR", SavedConfig.OCursorColor.R)
        WriteLine(1, "SavedConfig.OCursorColorG", SavedConfig.OCursorColor.G)
        WriteLine(1, "SavedConfig.OCursorColorB", SavedConfig.OCursorColor.B)
        WriteLine(1, "SavedConfig.TriggerColorA", SavedConfig.TriggerColor.A)
        WriteLine(1, "SavedConfig.TriggerColorR", SavedConfig.TriggerColor.R)
        WriteLine(1, "SavedConfig.TriggerColorG", SavedConfig.TriggerColor.G)
        WriteLine(1, "SavedConfig.TriggerColorB", SavedConfig.TriggerColor.B)
        WriteLine(1, "SavedVariable.XCursorsOn", SavedVariable.XCursorsOn)
        WriteLine(1, "SavedVariable.YCursorsOn", SavedVariable.YCursorsOn)
        ' The outer loop runs over 18 waves and the inner one over 32 channels, giving 576
        ' records. The array is indexed (ch, j), but the key puts the wave first: j = 2, ch = 5
        ' gives "SignalsInWave 2- 5".
        For j = 0 To 17
            For ch = 0 To 31
                WriteLine(1, "SignalsInWave" & Str(j) & "-" & Str(ch), SavedVariable.SignalsInWave(ch, j))
            Next
        Next
        WriteLine(1, "GlobalCalValue", GlobalCalValue)
        For j = 0 To 31
            ' The key is SignalLabel, but the value comes from WaveName, one per channel.
            WriteLine(1, "SignalLabel" & Str(j), SavedVariable.WaveName(j))
        Next
        ' These are the live Value properties of Form1's scroll bars, so the form's controls must
        ' exist when saving.
        WriteLine(1, "HScroll1", Form1.HScroll1.Value)
        WriteLine(1, "TriggerPositionScroll", Form1.TriggerPositionScroll.Value)
        WriteLine(1, "SavedVariable.CH1ScaleSlope", SavedVariable.CH1ScaleSlope)
        WriteLine(1, "SavedVariable.CH1ScaleOffset", SavedVariable.CH1ScaleOffset)
        WriteLine(1, "SavedVariable.CH2ScaleSlope", SavedVariable.CH2ScaleSlope)
        WriteLine(1, "SavedVariable.CH2ScaleOffset", SavedVariable.CH2ScaleOffset)
        ' Markers 0 through 100 give 101 markers. Each writes five records, making 505 in all.
        For j = 0 To 100
            WriteLine(1, "SavedVariable.MarkerWave" & Str(j), SavedVariable.MarkerWave(j))
            WriteLine(1, "SavedVariable.MarkerPosition" & Str(j), SavedVariable.MarkerPosition(j))
            WriteLine(1, "SavedVariable.MarkerText" & Str(j), SavedVariable.MarkerText(j))
            WriteLine(1, "SavedVariable.MarkerDirection" & Str(j), SavedVariable.MarkerDirection(j))
            WriteLine(1, "SavedVariable.MarkerOn" & Str(j), SavedVariable.MarkerOn(j))
        Next
        ' Writes each channel's protocol flag and protocol file name as a pair.
        For j = 0 To 31
            WriteLine(1, "SavedVariable.ProtocolOn" & Str(j), SavedVariable.ProtocolOn(j))
            WriteLine(1, "SavedVariable.ProtocolFile" & Str(j), SavedVariable.ProtocolFile(j))
        Next
        ' Closing here flushes the records and frees file number 1 before AppendSampleData is
        ' called with the same file name and the number 1.
        FileClose(1)

        Call AppendSampleData(Filename, 1)

        ' True is returned only when every write and the AppendSampleData call finished without
        ' raising an error.
        Return True
' Control reaches this label only through the On Error jump.
error_h:
        ' Closing file number 1 here keeps a failed save from leaving it open for the next use of
        ' that number.
        FileClose(1)

        ' The message names the path that failed. The False return lets the caller tell a failed
        ' save from a successful one.
        MsgBox("Could Not Create " + Filename)
        Return False
    End Function
#End Region
End Module
