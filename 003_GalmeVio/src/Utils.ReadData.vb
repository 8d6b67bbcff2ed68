Imports System.IO
Imports System.IO.Ports
Imports System.EventArgs
Imports System.Drawing.Color
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports FenvaVikXXXX_DLLNET

Partial Module Utils

	Public Sub ReadData(ByVal Filename As String)


		' Returns with nothing changed when the file is missing. No message is shown, and the
		' title, recent-file list and settings stay as they were.
		If IO.File.Exists(Filename) = False Then Exit Sub
		' InStr finds this extension anywhere in the name, not only at its end. A matching file is
		' handed entirely to NewReadData, so none of the steps below (recent list, title, progress
		' bar, settings copy) run for it in this method.
		If InStr(Filename, ".usbeerx") <> 0 Then
			NewReadData(Filename)
			Exit Sub
		End If

		AddRecentFileToList(Filename)

		' SaveFilename must be set before SetTitle, which adds it to the window title whenever it
		' is non-empty.
		SaveFilename = Filename

		SetTitle()


		Dim SaveSA, i As Integer
		Dim Samples As Integer

		Dim tmpfilename As String
		' Across the stages the bar shows 25, 25, 50, 75 and 100, each with a status text and a 50
		' ms DelayMS. It is hidden again only after the sample data has been read.
		Form1.Progress.Visibility = Visibility.Visible
		Form1.Progress.Value = 25
		Form1.Status.Content = "Decompressing File"
		DelayMS(50)
		' A compressed file is unpacked into this fixed file in DefaultDataPath, which is
		' overwritten on every such load. Any other file is read in place, with tmpfilename just
		' set to the source name. Both the header and the samples are read from tmpfilename.
		tmpfilename = DefaultDataPath & "TMP021169.BIN"


		If InStr(Filename, ".usbeecomp") <> 0 Then

			DecompressFile(Filename, tmpfilename)

		Else

			tmpfilename = Filename
		End If
		Form1.Progress.Value = 25
		Form1.Status.Content = "Loading Header"
		DelayMS(50)
		Dim formatter As New BinaryFormatter
		' FileShare.None stops any other open of the file while the header is read. The stream is
		' closed in the Finally block even when deserialization throws.
		Dim stream As New FileStream(tmpfilename, FileMode.Open, FileAccess.Read, FileShare.None)

		' The session's sample count and size-scroll value are kept before the file's settings are
		' applied. NumberOfSamples is put back after the copy, and SizeScrollValue only when the
		' buffer is not resized, so the file's own values for these do not last.
		Samples = SavedVariable.NumberOfSamples
		SaveSA = SavedVariable.SizeScrollValue

		' The binder is consulted for each type name in the stream before an object is created, so
		' the stored types are resolved through SavedVariableBinder.
		formatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Full
		formatter.Binder = New SavedVariableBinder

		Try
			' DirectCast throws if the root object is not a SavedVariableType. Any exception here
			' ends ReadData after the stream is closed, with none of the settings below copied.
			OldSavedVariable = DirectCast(formatter.Deserialize(stream), SavedVariableType)
		Finally
			stream.Close()
		End Try


		' A file saved without one of these arrays has Nothing in its place. The array is then
		' created and filled with defaults: Invert and the left positions get 0, volts per
		' division 1, and custom parameters an empty string.
		If OldSavedVariable.Invert Is Nothing Then
			ReDim OldSavedVariable.Invert(32)
			For i = 0 To 31
				OldSavedVariable.Invert(i) = 0
			Next i
		End If

		If OldSavedVariable.ScopeVoltsPerDiv1Array Is Nothing Then
			ReDim OldSavedVariable.ScopeVoltsPerDiv1Array(32)
			For i = 0 To 31
				OldSavedVariable.ScopeVoltsPerDiv1Array(i) = 1
			Next i
		End If

		If OldSavedVariable.ScopeVoltsPerDiv2Array Is Nothing Then
			ReDim OldSavedVariable.ScopeVoltsPerDiv2Array(32)
			For i = 0 To 31
				OldSavedVariable.ScopeVoltsPerDiv2Array(i) = 1
			Next i
		End If
		If OldSavedVariable.CH1LeftPositionArray Is Nothing Then
			ReDim OldSavedVariable.CH1LeftPositionArray(32)
			For i = 0 To 31
				OldSavedVariable.CH1LeftPositionArray(i) = 0
			Next i
		End If

		If OldSavedVariable.CH2LeftPositionArray Is Nothing Then
			ReDim OldSavedVariable.CH2LeftPositionArray(32)
			For i = 0 To 31
				OldSavedVariable.CH2LeftPositionArray(i) = 0
			Next i
		End If

		If OldSavedVariable.CustomParameters Is Nothing Then
			ReDim OldSavedVariable.CustomParameters(32)
			For i = 0 To 31
				OldSavedVariable.CustomParameters(i) = ""
			Next i
		End If


		' A zero in any of the 32 ASCII entries is replaced with 16, so a channel saved with 0
		' loads as 16.
		For i = 0 To 31
			If OldSavedVariable.ASCII(i) = 0 Then OldSavedVariable.ASCII(i) = 16
		Next

		' Init_Search runs only when the session's own Search_AnalogCompare is Nothing. The
		' Search_ fields below are then taken from the file.
		If SavedVariable.Search_AnalogCompare Is Nothing Then Call Init_Search()

		' Each setting is copied field by field from the loaded object. Array fields are assigned
		' by reference, so afterwards SavedVariable and OldSavedVariable share those arrays, and a
		' change through one shows through the other.
		SavedVariable.ActualNumberOfSamples = OldSavedVariable.ActualNumberOfSamples
		SavedVariable.AlignChannel = OldSavedVariable.AlignChannel
		SavedVariable.AlignEdge = OldSavedVariable.AlignEdge
		SavedVariable.AlignValue = OldSavedVariable.AlignValue
		SavedVariable.AnalogHighOn = OldSavedVariable.AnalogHighOn
		SavedVariable.AnalogLowOn = OldSavedVariable.AnalogLowOn
		SavedVariable.AnnotationsBottom = OldSavedVariable.AnnotationsBottom
		SavedVariable.AnnotationsTop = OldSavedVariable.AnnotationsTop
		SavedVariable.ASCII = OldSavedVariable.ASCII
		SavedVariable.AsyncSignal = OldSavedVariable.AsyncSignal
		SavedVariable.BaudRate = OldSavedVariable.BaudRate
		SavedVariable.BetweenMargin = OldSavedVariable.BetweenMargin
		SavedVariable.BitRate = OldSavedVariable.BitRate
		SavedVariable.BitsPerValue = OldSavedVariable.BitsPerValue
		SavedVariable.BottomMargin = OldSavedVariable.BottomMargin
		SavedVariable.Bus = OldSavedVariable.Bus
		SavedVariable.BusSignalName = OldSavedVariable.BusSignalName
		SavedVariable.BusType = OldSavedVariable.BusType
		SavedVariable.BytesPerLine = OldSavedVariable.BytesPerLine
		SavedVariable.CanSignal = OldSavedVariable.CanSignal
		SavedVariable.Captured = OldSavedVariable.Captured
		SavedVariable.CH1LeftPosition = OldSavedVariable.CH1LeftPosition
		SavedVariable.CH1LeftPositionArray = OldSavedVariable.CH1LeftPositionArray
		SavedVariable.CH1ScaleOffset = OldSavedVariable.CH1ScaleOffset
		SavedVariable.CH1ScaleSlope = OldSavedVariable.CH1ScaleSlope
		SavedVariable.CH1Units = OldSavedVariable.CH1Units
		SavedVariable.CH2LeftPosition = OldSavedVariable.CH2LeftPosition
		SavedVariable.CH2LeftPositionArray = OldSavedVariable.CH2LeftPositionArray
		SavedVariable.CH2ScaleOffset = OldSavedVariable.CH2ScaleOffset
		SavedVariable.CH2ScaleSlope = OldSavedVariable.CH2ScaleSlope
		SavedVariable.CH2Units = OldSavedVariable.CH2Units
		SavedVariable.Channels = OldSavedVariable.Channels
		SavedVariable.ClkSignal = OldSavedVariable.ClkSignal
		SavedVariable.ClockChannel = OldSavedVariable.ClockChannel
		SavedVariable.ClockEdge = OldSavedVariable.ClockEdge
		SavedVariable.ClockSignals = OldSavedVariable.ClockSignals
		SavedVariable.CustomParameters = OldSavedVariable.CustomParameters
		SavedVariable.DataBits = OldSavedVariable.DataBits
		SavedVariable.DataSignal = OldSavedVariable.DataSignal
		SavedVariable.DecodeWindowVisible = OldSavedVariable.DecodeWindowVisible
		SavedVariable.Delimiter = OldSavedVariable.Delimiter
		SavedVariable.DigitalHighOn = OldSavedVariable.DigitalHighOn
		SavedVariable.DigitalLowOn = OldSavedVariable.DigitalLowOn
		SavedVariable.DMinusSignal = OldSavedVariable.DMinusSignal
		SavedVariable.DPlusSignal = OldSavedVariable.DPlusSignal
		SavedVariable.EndMargin = OldSavedVariable.EndMargin
		SavedVariable.FilterLabel1 = OldSavedVariable.FilterLabel1
		SavedVariable.FilterLabel2 = OldSavedVariable.FilterLabel2
		SavedVariable.FilterLabel3 = OldSavedVariable.FilterLabel3
		SavedVariable.FilterLabel4 = OldSavedVariable.FilterLabel4
		SavedVariable.FilterOn = OldSavedVariable.FilterOn
		SavedVariable.FilterOp1 = OldSavedVariable.FilterOp1
		SavedVariable.FilterOp2 = OldSavedVariable.FilterOp2
		SavedVariable.FilterOp3 = OldSavedVariable.FilterOp3
		SavedVariable.FilterOp4 = OldSavedVariable.FilterOp4
		SavedVariable.FilterOperator = OldSavedVariable.FilterOperator
		SavedVariable.FilterValue1 = OldSavedVariable.FilterValue1
		SavedVariable.FilterValue2 = OldSavedVariable.FilterValue2
		SavedVariable.FilterValue3 = OldSavedVariable.FilterValue3
		SavedVariable.FilterValue4 = OldSavedVariable.FilterValue4
		SavedVariable.GridOn = OldSavedVariable.GridOn
		SavedVariable.HexVal = OldSavedVariable.HexVal
		' HWaveEnd and HWaveStart are copied element by element into SavedVariable's existing
		' arrays, so only entries 0 to 9 take the file's values.
		For i = 0 To 9
			SavedVariable.HWaveEnd(i) = OldSavedVariable.HWaveEnd(i)
			SavedVariable.HWaveIndex = OldSavedVariable.HWaveIndex
			SavedVariable.HWaveStart(i) = OldSavedVariable.HWaveStart(i)
		Next i
		SavedVariable.I2SClkSignal = OldSavedVariable.I2SClkSignal
		SavedVariable.I2SDataSignal = OldSavedVariable.I2SDataSignal
		SavedVariable.I2SWordSelectSignal = OldSavedVariable.I2SWordSelectSignal
		SavedVariable.IEnabled = OldSavedVariable.IEnabled
		SavedVariable.IndicatorColor = OldSavedVariable.IndicatorColor
		SavedVariable.IndicatorColor2 = OldSavedVariable.IndicatorColor2
		SavedVariable.Initialized = OldSavedVariable.Initialized
		SavedVariable.InKnob = OldSavedVariable.InKnob
		SavedVariable.InKnob2 = OldSavedVariable.InKnob2
		SavedVariable.Invert = OldSavedVariable.Invert
		SavedVariable.KnobValue = OldSavedVariable.KnobValue
		SavedVariable.KnobValue2 = OldSavedVariable.KnobValue2
		SavedVariable.MarkerDirection = OldSavedVariable.MarkerDirection
		SavedVariable.MarkerOn = OldSavedVariable.MarkerOn
		' MarkerPosition is copied into the existing array rather than replaced, so only entries 0
		' to 99 change.
		For i = 0 To 99
			SavedVariable.MarkerPosition(i) = OldSavedVariable.MarkerPosition(i)
		Next i
		SavedVariable.MarkerText = OldSavedVariable.MarkerText
		SavedVariable.MarkerWave = OldSavedVariable.MarkerWave
		SavedVariable.MaxID = OldSavedVariable.MaxID
		SavedVariable.MinID = OldSavedVariable.MinID
		SavedVariable.MISOEdge = OldSavedVariable.MISOEdge
		SavedVariable.MISOSignal = OldSavedVariable.MISOSignal
		SavedVariable.MOSIEdge = OldSavedVariable.MOSIEdge
		SavedVariable.MOSISignal = OldSavedVariable.MOSISignal
		SavedVariable.msbfirst = OldSavedVariable.msbfirst
		SavedVariable.NewNumberOfSamples = OldSavedVariable.NewNumberOfSamples
		SavedVariable.NumberOfDiv = OldSavedVariable.NumberOfDiv
		SavedVariable.NumberOfPackets = OldSavedVariable.NumberOfPackets
		SavedVariable.NumberOfSamples = OldSavedVariable.NumberOfSamples
		SavedVariable.OneWireSignal = OldSavedVariable.OneWireSignal
		SavedVariable.OverviewButton = OldSavedVariable.OverviewButton
		SavedVariable.PacketNumber = OldSavedVariable.PacketNumber
		SavedVariable.PacketSample = OldSavedVariable.PacketSample
		SavedVariable.PacketX1 = OldSavedVariable.PacketX1
		SavedVariable.PacketX2 = OldSavedVariable.PacketX2
		SavedVariable.PacketY = OldSavedVariable.PacketY
		SavedVariable.Parity = OldSavedVariable.Parity
		SavedVariable.PPScale = OldSavedVariable.PPScale
		SavedVariable.PPWindowVisible = OldSavedVariable.PPWindowVisible
		SavedVariable.ProFeaturesEnabled = OldSavedVariable.ProFeaturesEnabled
		SavedVariable.ProtocolFile = OldSavedVariable.ProtocolFile
		SavedVariable.ProtocolOn = OldSavedVariable.ProtocolOn
		SavedVariable.PS2ClockSignals = OldSavedVariable.PS2ClockSignals
		SavedVariable.PS2DataSignal = OldSavedVariable.PS2DataSignal
		SavedVariable.Rate_Renamed = OldSavedVariable.Rate_Renamed
		SavedVariable.RxAsyncSignal = OldSavedVariable.RxAsyncSignal
		SavedVariable.SamplesPerDiv = OldSavedVariable.SamplesPerDiv
		SavedVariable.SCKsignal = OldSavedVariable.SCKsignal
		SavedVariable.SCLSignal = OldSavedVariable.SCLSignal
		SavedVariable.ScopeVoltsPerDiv = OldSavedVariable.ScopeVoltsPerDiv
		SavedVariable.ScopeVoltsPerDiv1 = OldSavedVariable.ScopeVoltsPerDiv1
		SavedVariable.ScopeVoltsPerDiv1Array = OldSavedVariable.ScopeVoltsPerDiv1Array
		SavedVariable.ScopeVoltsPerDiv2 = OldSavedVariable.ScopeVoltsPerDiv2
		SavedVariable.ScopeVoltsPerDiv2Array = OldSavedVariable.ScopeVoltsPerDiv2Array
		SavedVariable.SDASignal = OldSavedVariable.SDASignal
		SavedVariable.Search_AnalogCompare = OldSavedVariable.Search_AnalogCompare
		SavedVariable.Search_AnalogEdge = OldSavedVariable.Search_AnalogEdge
		SavedVariable.Search_AnalogEdgeHappens = OldSavedVariable.Search_AnalogEdgeHappens
		SavedVariable.Search_AnalogSignalNameEdge = OldSavedVariable.Search_AnalogSignalNameEdge
		SavedVariable.Search_AnalogSignalNameRange = OldSavedVariable.Search_AnalogSignalNameRange
		SavedVariable.Search_BetweenOrigin = OldSavedVariable.Search_BetweenOrigin
		SavedVariable.Search_BusCompare = OldSavedVariable.Search_BusCompare
		SavedVariable.Search_BusName = OldSavedVariable.Search_BusName
		SavedVariable.Search_Data1 = OldSavedVariable.Search_Data1
		SavedVariable.Search_Data2 = OldSavedVariable.Search_Data2
		SavedVariable.Search_Data3 = OldSavedVariable.Search_Data3
		SavedVariable.Search_Data4 = OldSavedVariable.Search_Data4
		SavedVariable.Search_DigitalEdge = OldSavedVariable.Search_DigitalEdge
		SavedVariable.Search_DigitalEdgeHappens = OldSavedVariable.Search_DigitalEdgeHappens
		SavedVariable.Search_DigitalSignalName = OldSavedVariable.Search_DigitalSignalName
		SavedVariable.Search_DigitalStateCompare = OldSavedVariable.Search_DigitalStateCompare
		SavedVariable.Search_DigitalStatesFrom = OldSavedVariable.Search_DigitalStatesFrom
		SavedVariable.Search_DigitalStatesFromMask = OldSavedVariable.Search_DigitalStatesFromMask
		SavedVariable.Search_DigitalStatesTo = OldSavedVariable.Search_DigitalStatesTo
		SavedVariable.Search_DigitalStatesToMask = OldSavedVariable.Search_DigitalStatesToMask
		SavedVariable.Search_EnabledAnalogEdge = OldSavedVariable.Search_EnabledAnalogEdge
		SavedVariable.Search_EnabledAnalogRange = OldSavedVariable.Search_EnabledAnalogRange
		SavedVariable.Search_EnabledBus = OldSavedVariable.Search_EnabledBus
		SavedVariable.Search_EnabledDigitalEdge = OldSavedVariable.Search_EnabledDigitalEdge
		SavedVariable.Search_EnabledDigitalRange = OldSavedVariable.Search_EnabledDigitalRange
		SavedVariable.Search_EnabledTimeRnage = OldSavedVariable.Search_EnabledTimeRnage
		SavedVariable.Search_NotData1 = OldSavedVariable.Search_NotData1
		SavedVariable.Search_NotData2 = OldSavedVariable.Search_NotData2
		SavedVariable.Search_NotData3 = OldSavedVariable.Search_NotData3
		SavedVariable.Search_NotData4 = OldSavedVariable.Search_NotData4
		SavedVariable.Search_RelativeTo = OldSavedVariable.Search_RelativeTo
		SavedVariable.Search_String = OldSavedVariable.Search_String
		SavedVariable.Search_TimeFrom = OldSavedVariable.Search_TimeFrom
		SavedVariable.Search_TimeFromUnits = OldSavedVariable.Search_TimeFromUnits
		SavedVariable.Search_TimeTo = OldSavedVariable.Search_TimeTo
		SavedVariable.Search_TimeToUnits = OldSavedVariable.Search_TimeToUnits
		SavedVariable.Search_VoltageFrom = OldSavedVariable.Search_VoltageFrom
		SavedVariable.Search_VoltageThreshold = OldSavedVariable.Search_VoltageThreshold
		SavedVariable.Search_VoltageTo = OldSavedVariable.Search_VoltageTo
		SavedVariable.SearchLabel1 = OldSavedVariable.SearchLabel1
		SavedVariable.SearchLabel2 = OldSavedVariable.SearchLabel2
		SavedVariable.SearchLabel3 = OldSavedVariable.SearchLabel3
		SavedVariable.SearchLabel4 = OldSavedVariable.SearchLabel4
		SavedVariable.SearchOp1 = OldSavedVariable.SearchOp1
		SavedVariable.SearchOp2 = OldSavedVariable.SearchOp2
		SavedVariable.SearchOp3 = OldSavedVariable.SearchOp3
		SavedVariable.SearchOp4 = OldSavedVariable.SearchOp4
		SavedVariable.SearchOperator = OldSavedVariable.SearchOperator
		SavedVariable.SearchValue1 = OldSavedVariable.SearchValue1
		SavedVariable.SearchValue2 = OldSavedVariable.SearchValue2
		SavedVariable.SearchValue3 = OldSavedVariable.SearchValue3
		SavedVariable.SearchValue4 = OldSavedVariable.SearchValue4
		SavedVariable.SerialBitOffset = OldSavedVariable.SerialBitOffset
		SavedVariable.SerialChannel = OldSavedVariable.SerialChannel
		SavedVariable.ShowAck = OldSavedVariable.ShowAck
		SavedVariable.ShowAll = OldSavedVariable.ShowAll
		SavedVariable.ShowAnnotation = OldSavedVariable.ShowAnnotation
		SavedVariable.ShowVal = OldSavedVariable.ShowVal
		SavedVariable.SigColor = OldSavedVariable.SigColor
		SavedVariable.SignalNameAnalogOnPod = OldSavedVariable.SignalNameAnalogOnPod
		SavedVariable.SignalNameOnPod = OldSavedVariable.SignalNameOnPod
		SavedVariable.SignalNameOnScreen = OldSavedVariable.SignalNameOnScreen
		SavedVariable.SignalsInWave = OldSavedVariable.SignalsInWave
		SavedVariable.SingleOnly = OldSavedVariable.SingleOnly
		SavedVariable.SizeScrollValue = OldSavedVariable.SizeScrollValue
		SavedVariable.SOF = OldSavedVariable.SOF
		SavedVariable.SpeedScrollValue = OldSavedVariable.SpeedScrollValue
		SavedVariable.SPIBitsPerByte = OldSavedVariable.SPIBitsPerByte
		SavedVariable.SSLevel = OldSavedVariable.SSLevel
		SavedVariable.SSOn = OldSavedVariable.SSOn
		SavedVariable.SSsignal = OldSavedVariable.SSsignal
		' These three tables are copied entry by entry over their first index 0 to 3 and second
		' index 0 to 99, leaving SavedVariable's own arrays in place.
		For j As Integer = 0 To 99
			For k As Integer = 0 To 3
				SavedVariable.StartIndex(k, j) = OldSavedVariable.StartIndex(k, j)
				SavedVariable.PacketStartSample(k, j) = OldSavedVariable.PacketStartSample(k, j)
				SavedVariable.EndIndex(k, j) = OldSavedVariable.EndIndex(k, j)
			Next
		Next
		SavedVariable.StartPacket = OldSavedVariable.StartPacket
		SavedVariable.TBuffer = OldSavedVariable.TBuffer
		SavedVariable.TCenterSample = OldSavedVariable.TCenterSample
		SavedVariable.TCurrentCursor = OldSavedVariable.TCurrentCursor
		SavedVariable.TileType = OldSavedVariable.TileType
		SavedVariable.TimelineMode = OldSavedVariable.TimelineMode
		SavedVariable.TimePerDiv = OldSavedVariable.TimePerDiv
		SavedVariable.TOCursor = OldSavedVariable.TOCursor
		SavedVariable.TotalPacketNumber = OldSavedVariable.TotalPacketNumber
		SavedVariable.TriggerOffset = OldSavedVariable.TriggerOffset
		SavedVariable.TriggerPositionSetting = OldSavedVariable.TriggerPositionSetting
		SavedVariable.TriggerSetting = OldSavedVariable.TriggerSetting
		SavedVariable.TriggerStates = OldSavedVariable.TriggerStates
		SavedVariable.TriggerUsed = OldSavedVariable.TriggerUsed
		SavedVariable.TScale = OldSavedVariable.TScale
		SavedVariable.TStartingSample = OldSavedVariable.TStartingSample
		SavedVariable.TTrigger = OldSavedVariable.TTrigger
		SavedVariable.TxAsyncSignal = OldSavedVariable.TxAsyncSignal
		SavedVariable.TXCursor = OldSavedVariable.TXCursor
		SavedVariable.TY1Cursor = OldSavedVariable.TY1Cursor
		SavedVariable.TY2Cursor = OldSavedVariable.TY2Cursor
		SavedVariable.USBAddr = OldSavedVariable.USBAddr
		SavedVariable.FenvaVikType = OldSavedVariable.FenvaVikType
		SavedVariable.USBEndpoint = OldSavedVariable.USBEndpoint
		SavedVariable.USBSpeed = OldSavedVariable.USBSpeed
		SavedVariable.UseAlignChannel = OldSavedVariable.UseAlignChannel
		SavedVariable.UseClock = OldSavedVariable.UseClock
		SavedVariable.VoltsPerPixel = OldSavedVariable.VoltsPerPixel
		SavedVariable.WaveHighlighted = OldSavedVariable.WaveHighlighted
		SavedVariable.WaveInUse = OldSavedVariable.WaveInUse
		SavedVariable.WaveName = OldSavedVariable.WaveName
		SavedVariable.WaveOrder = OldSavedVariable.WaveOrder
		SavedVariable.WaveSignals = OldSavedVariable.WaveSignals
		SavedVariable.WaveType = OldSavedVariable.WaveType
		' Both cursor sets are always switched on after a load, whatever the file held.
		SavedVariable.XCursorsOn = True
		SavedVariable.YCursorsOn = True

		' The captured voltage range and offset are not taken from the file; both channels are set
		' to a range of 20 and an offset of 0.
		SavedVariable.VoltageCapturedRange_CH1 = 20
		SavedVariable.VoltageCapturedRange_CH2 = 20
		SavedVariable.VoltageCapturedOffset_CH1 = 0
		SavedVariable.VoltageCapturedOffset_CH2 = 0


		' For each wave in use whose BusType is 100, that wave's stored positions and volts per
		' division become the current channel values. When several waves match, later ones
		' overwrite earlier ones, so the highest index wins. When none match, the values copied
		' from the file above remain.
		For i = 0 To 31
			If SavedVariable.WaveInUse(i) = True And SavedVariable.BusType(i) = 100 Then
				SavedVariable.CH1LeftPosition = SavedVariable.CH1LeftPositionArray(i)
				SavedVariable.CH2LeftPosition = SavedVariable.CH2LeftPositionArray(i)
				SavedVariable.ScopeVoltsPerDiv1 = SavedVariable.ScopeVoltsPerDiv1Array(i)
				SavedVariable.ScopeVoltsPerDiv2 = SavedVariable.ScopeVoltsPerDiv2Array(i)
			End If

		Next


		' Restores the sample count kept before the copy, replacing the file's NumberOfSamples.
		' The sample data below is read with this count.
		SavedVariable.NumberOfSamples = Samples

		Form1.Progress.Value = 50
		Form1.Status.Content = "Allocating Buffer"
		DelayMS(50)

		' UpdateBuffer is called only when the file asks for fewer than 200,000,000 samples. A
		' larger request, such as 250,000,000, is dropped: NewNumberOfSamples is set to the
		' current count, and the saved size-scroll value is restored.
		If SavedVariable.NewNumberOfSamples < 200000000 Then

			Call UpdateBuffer()

		Else

			SavedVariable.NewNumberOfSamples = SavedVariable.NumberOfSamples
			SavedVariable.SizeScrollValue = SaveSA

		End If

		Form1.Progress.Value = 75
		Form1.Status.Content = "Reading Sample Data"
		DelayMS(50)

		' Reads the samples from tmpfilename, which is the unpacked file or the original, using
		' the session's NumberOfSamples rather than the count stored in the file.
		Call ExtracTBufferFromFile(tmpfilename, SavedVariable.NumberOfSamples)

		Form1.Progress.Value = 100
		Form1.Status.Content = "Ready"

		DelayMS(50)
		Form1.Progress.Visibility = Visibility.Hidden


		' The ProFeaturesEnabled value copied from the file is replaced here by this call's
		' result, so the stored flag does not last past the load.
		SavedVariable.ProFeaturesEnabled = ThouShaltNotStealOrAreDamnedToHellSweetDreams()

		' The trigger position scroll is set only after all settings are copied, so it shows the
		' loaded TriggerPositionSetting.
		Form1.TriggerPositionScroll.Value = SavedVariable.TriggerPositionSetting

		Dim Res As Integer

		Res = GetSampleRate(SavedVariable.Rate_Renamed)
		' ActualNumberOfSamples, copied from the file earlier, is replaced by InitCompression's
		' result for NumberOfSamplesToCapture.
		SavedVariable.ActualNumberOfSamples = InitCompression(0, SavedVariable.NumberOfSamplesToCapture)

		' Bus evaluation, screen layout, wave drawing and the control-panel refresh come last,
		' after the settings, buffer and sample data are all in place, so each of them works from
		' the loaded state.
		EvaluateBusses()

		ArrangeScreen()

		DrawWaves()
		InitRXControlPanelFromGlobals()


	End Sub

End Module
