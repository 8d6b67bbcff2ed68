Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Media
Imports GalmeVio.Globals
Imports ActiproSoftware.Windows.Controls.Docking

Module Decode

    Public Const MaxNumberOfDecodesPerWaveline As Integer = 2
    ''' <summary>
    ''' Waveline index read by every *Thread sub for its settings and by DecodeSearchThread.
    ''' ProcessBus writes it just before starting the thread, so two decodes started at the same
    ''' time would read the same value.
    ''' </summary>
    Public DecodeWave As Integer
    ''' <summary>
    ''' True only while EvaluateBusData is running its decode loops. It is cleared at the shared
    ''' exit label, so it is reset even when an error jumps out of the loops.
    ''' </summary>
    Public ProcessingBusses As Boolean
    Public DecodeList(32, 2) As List(Of Element)
    Public PPFontSize As Single = 11
    ''' <summary>
    ''' Count of lines in PPout.txt, set by LoadAllPackets and used by EvaluateBusses as the scroll
    ''' range; PacketStrings and PacketStart are indexed 0 to this value minus one.
    ''' </summary>
    Public TotalNumberOfPackets As Integer
    Public HighlightedPacket As Integer
    ''' <summary>
    ''' Parallel arrays filled by LoadAllPackets: PacketStrings holds each merged packet line and
    ''' PacketStart holds that line's second comma field as a sample number.
    ''' </summary>
    Public PacketStrings() As String
    Public PacketStart() As Long
    ''' <summary>
    ''' Running minimum, maximum and count kept by LogEventSampleAndCounts; ResetLogSampleAndCounts
    ''' must run first so that the minimum starts high enough to be lowered by the first sample.
    ''' </summary>
    Public EarliestSample As Integer
    Public LatestSample As Integer
    Public EventCount As Integer
    ''' <summary>
    ''' Current search window in sample indices. GetStartAndEndSamples sets it for each search
    ''' function, and DecodeSearch then narrows it stage by stage as edges, bus labels and ranges
    ''' are found.
    ''' </summary>
    Public SearchStartSample As Long
    Public SearchEndSample As Long
    ''' <summary>
    ''' Allowed width of a match, in samples, as computed by GetStartAndEndSamples; DecodeSearch
    ''' rejects a match whose end minus start falls outside these bounds.
    ''' </summary>
    Public SearchSampleMinWidth As Long
    Public SearchSampleMaxWidth As Long
    ''' <summary>
    ''' Sample from which the next search function's window is measured. Inside a pass it becomes
    ''' each accepted match's end; at the end of a pass DecodeSearch moves it forward so that the
    ''' next pass starts after the current hit.
    ''' </summary>
    Public SampleAtEndOfLastEvent As Long
    ''' <summary>
    ''' Result of the search stages within one pass; -1 in both means the pass has not produced a
    ''' match or has been rejected.
    ''' </summary>
    Public MatchStartSample As Long
    Public MatchEndSample As Long

    ''' <summary>
    ''' Large sentinel stored into the two Long fields below. DecodeSearch overwrites both with -1
    ''' at the start of each pass, so this starting value matters only to callers that use the edge
    ''' and range helpers outside DecodeSearch.
    ''' </summary>
    Public Const REALLY_BIG_INTEGER As Double = 200000000000
    ''' <summary>
    ''' Advance markers for DecodeSearch: the range helpers record the end of matching ranges here
    ''' and the edge helpers record edge samples in FirstFoundEdge. After a pass the smaller of
    ''' FirstFoundEdge + 1 and FirstFoundRangeEnd becomes the next start.
    ''' </summary>
    Public FirstFoundRangeEnd As Long = REALLY_BIG_INTEGER
    Public FirstFoundEdge As Long = REALLY_BIG_INTEGER


    ''' <summary>
    ''' Sample span returned by the search helpers. Each helper initialises both fields to -1, and a
    ''' StartSample below zero is how callers detect that nothing was found.
    ''' </summary>
    Public Class Range
        Public StartSample As Long
        Public EndSample As Long
    End Class


    ''' <summary>
    ''' Tells DoDigitalEdgesExist and DoAnalogEdgesExist whether an edge has already been recorded
    ''' in the current DecodeSearch pass. The first recorded edge may only raise FirstFoundEdge from
    ''' -1, and later edges may only lower it.
    ''' </summary>
    Private FoundIt As Boolean = False


    ''' <summary>
    ''' Native export that returns the 32-bit sample word at a capture index. Digital channels are
    ''' read as single bits of this word, and the analog helpers take bits 16-23 or 24-31 as an
    ''' 8-bit value, so every search helper depends on this call.
    ''' </summary>
    <DllImport("usbeerxste.dll", EntryPoint:="?LoggedData@@YGJ_J@Z", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SampleData(ByVal Index As Long) As Integer
    End Function


    ''' <summary>
    ''' Must run before AddElement or either file reader, because those calls use the lists without
    ''' creating them. Each of the 32 x MaxNumberOfDecodesPerWaveline slots receives a fresh list,
    ''' and anything stored before is discarded.
    ''' </summary>
    Sub InitDecodeLists()
        Dim Waveline As Integer
        Dim Line As Integer
        For Waveline = 0 To 31
            For Line = 0 To MaxNumberOfDecodesPerWaveline - 1
                DecodeList(Waveline, Line) = New List(Of Element)
                DecodeList(Waveline, Line).Clear()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends one labelled span to DecodeList(Waveline, DecodeLine) without sorting.
    ''' GetNextBusMatch stops at the first entry whose start is at or past its window end, so
    ''' callers must add entries in ascending start order for that search to see every entry.
    ''' </summary>
    Public Sub AddElement(ByVal Waveline As Integer, ByVal DecodeLine As Integer, ByVal StartSample As Long, ByVal EndSample As Long, ByVal Label As String, ByVal tColor As System.Drawing.Color)
        Dim NewElement As Element = Nothing

        ' Fields are assigned on a variable that starts as Nothing; this works only because
        ' Element is a value type, so the Add below stores this filled copy.
        NewElement.StartSample = StartSample
        NewElement.EndSample = EndSample
        NewElement.Label = Label
        NewElement.RGB = tColor
        DecodeList(Waveline, DecodeLine).Add(NewElement)

    End Sub

    ''' <summary>
    ''' Text variant of the result reader: each CSV row is start, end, label. Val turns a
    ''' non-numeric field into 0, every element gets the fixed colour Beige, and only
    ''' MalformedLineException is caught, so a row with fewer than three fields raises out of the
    ''' loop. It returns 0 in every case.
    ''' </summary>
    Public Function ReadDecodeFileIntoListOld(ByVal Filename As String, ByVal Waveline As Integer, ByVal Offset As Integer) As Integer

        Dim FieldsFound() As String
        Dim counter As Integer

        counter = 0

        ' Existing entries for this waveline and decode line are dropped first, so the list
        ' reflects only this file.
        DecodeList(Waveline, Offset).Clear()

        ' Open the file specified in read-only mode and read it one line at a time.
        ' Split each line into its fields and place them in an element in the DecodeList array
        ' for the given waveline and decode line.
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(Filename)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(",")

            While Not MyReader.EndOfData
                Try
                    counter = counter + 1

                    ' Once every 1000 lines do a DoEvent so we have a chance to update.
                    If counter > 1000 Then
                        ' The counter is reset after it passes 1000, so the UI gets a chance to
                        ' process messages roughly every 1001 rows.
                        DoEvent()
                        counter = 0
                    End If

                    ' Read the next line and fill our fields array with the listed fields.
                    FieldsFound = MyReader.ReadFields()

                    ' Field 0 is the start sample, field 1 the end sample and field 2 the label
                    ' text.
                    AddElement(Waveline, Offset, Val(FieldsFound(0)), Val(FieldsFound(1)), FieldsFound(2), System.Drawing.Color.Beige)

                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    ' A malformed row is reported and skipped, and reading continues with the next
                    ' row.
                    MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                End Try
            End While
        End Using

        ' The return value is constant and carries no success information.
        Return 0
    End Function

    ''' <summary>
    ''' Reads the binary records written by WriteEntry or a decoder into DecodeList(Waveline,
    ''' Offset): Int64 start, Int64 end, UInt32 byte count, then that many label bytes. The label
    ''' text also yields the element colour. Returns 1 when it finishes, and exceptions from opening
    ''' or reading reach the caller after the stream is closed.
    ''' </summary>
    Public Function ReadDecodeFileIntoList(ByVal Filename As String, ByVal Waveline As Integer, ByVal Offset As Integer) As Integer

        Dim NewColor As System.Drawing.Color
        Dim Tstream As FileStream
        Dim TotalBytes As Long
        Dim ReadBytes As Integer
        Dim breader As BinaryReader                     ' used to read the file on a per byte basis
        Dim tMemorystream As MemoryStream
        Dim NewStartSample As Long
        Dim NewEndSample As Long
        Dim newLength As UInt32
        Dim tStringBuffer() As Byte
        Dim tBufferBuffer() As Byte
        Dim tString As String

        ' FileMode.Open raises if the file does not exist; this happens before the Try block, so
        ' no stream has to be closed in that case.
        Tstream = New FileStream(Filename, FileMode.Open)
        Try

        TotalBytes = Tstream.Length

        ' At most 50,000,000 bytes are loaded; records after that point are not read.
        If Tstream.Length > 50000000 Then
            TotalBytes = CLng(50000000)
        End If

        ' ReadBytes is the loop limit, so bytes beyond the data that was read are never treated as
        ' the start of a record.
        ReadBytes = TotalBytes
        ' The upper bound is inclusive, so the buffer holds TotalBytes + 1 bytes, and the whole
        ' capped file is read into memory before parsing begins.
        ReDim tBufferBuffer(TotalBytes)

        Tstream.Read(tBufferBuffer, 0, TotalBytes)
        tMemorystream = New MemoryStream(tBufferBuffer)
        breader = New BinaryReader(tMemorystream)

        ' Clearing happens only after the file has been read, so an open failure leaves the old
        ' list in place.
        DecodeList(Waveline, Offset).Clear()

        ' Each pass consumes one complete record. A record cut short at the end of the data makes
        ' the BinaryReader raise, which leaves the Finally block to close the file.
        While (tMemorystream.Position) < ReadBytes

            ' Progress is updated only when the position is an exact multiple of 10000. With
            ' 24-byte records, for example, positions run 0, 24, 48 and so on, and they land on a
            ' multiple of 10000 only every 30000 bytes.
            If (tMemorystream.Position Mod 10000) = 0 Then
                ' Percentage of the buffer consumed; position 25,000,000 of 50,000,000 gives 50.
                Globals.Form1.Progress.Value = (tMemorystream.Position / ReadBytes) * 100
                Utils.DoEvent()
            End If

            ' Both sample positions are 64-bit, matching what WriteEntry writes.
            NewStartSample = breader.ReadInt64()
            NewEndSample = breader.ReadInt64()

            ' Byte count of the label that follows; WriteEntry includes the terminating zero byte
            ' in this count.
            newLength = breader.ReadUInt32()

            ' ReadBytes returns fewer bytes than requested only at the end of the buffer, so a
            ' short final label is accepted rather than raising.
            tStringBuffer = breader.ReadBytes(CInt(newLength))
            tString = Utils.MakeString(tStringBuffer)
            ' The colour is taken from the label before StripString, so any colour marking in the
            ' text must still be present at this point.
            NewColor = Utils.GetColorFromString(tString)

            tString = Utils.StripString(tString)
            ' A record with a zero byte count still consumes its 20 header bytes but adds no
            ' element; a record holding only the zero terminator has count 1 and is added.
            If newLength <> 0 Then
                AddElement(Waveline, Offset, NewStartSample, NewEndSample, tString, NewColor)
            End If
        End While

        Finally
            ' The file is closed whether parsing ends normally or by an exception.
            Tstream.Close()
        End Try

        ' The return value is constant; only a raised exception signals failure.
        ReadDecodeFileIntoList = 1

    End Function

    Public Sub DecodeSPIThread()

        ' The decoder writes a message into this buffer; a zero first byte means no error was
        ' reported.
        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        ' A user protocol file is used when ProtocolOn is set; otherwise a default file for this
        ' bus type is regenerated on every decode and passed in its place.
        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            ' MakeDefaultPPFile writes to the same PPdefault<n>.txt path that the next line
            ' builds, so the two must stay in step.
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' testout.txt is the packet presenter output that EvaluateBusData copies to PPout<n>.txt.
        ' The literals 1 and 8 are passed in fixed argument positions where other protocols pass
        ' per-wave settings.
        DecodeSPI(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outmosispi.txt", _
                                   DefaultDataPath & "outmisospi.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.SSsignal(DecodeWave), _
                                    SavedVariable.SCKsignal(DecodeWave), _
                                    SavedVariable.MOSISignal(DecodeWave), _
                                    SavedVariable.MISOSignal(DecodeWave), _
                                    SavedVariable.MISOEdge(DecodeWave), _
                                    SavedVariable.MOSIEdge(DecodeWave), _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    SavedVariable.SSOn(DecodeWave), _
                                    SavedVariable.SSLevel(DecodeWave), _
                                    8, _
                                    SavedVariable.SPIBitsPerByte(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        ' The message is shown from the decode thread itself, which keeps that thread alive, and
        ' so keeps ProcessBus waiting, until the box is closed.
        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If
    End Sub

    Public Sub DecodeSDIOThread()
        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The four DAT signals, the clock edge and the SDIO mode all come from this waveline's
        ' settings, and BytesPerLine is passed in the place where other decoders take a constant.
        DecodeSDIO(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outsdiocmd.txt", _
                                   DefaultDataPath & "outsdiodata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.SDIO_Clksignal(DecodeWave), _
                                    SavedVariable.SDIO_CMDsignal(DecodeWave), _
                                    SavedVariable.SDIO_DAT0signal(DecodeWave), _
                                    SavedVariable.SDIO_DAT1signal(DecodeWave), _
                                    SavedVariable.SDIO_DAT2signal(DecodeWave), _
                                    SavedVariable.SDIO_DAT3signal(DecodeWave), _
                                    SavedVariable.ClockEdge(DecodeWave), _
                                    SavedVariable.SDIO_Mode(DecodeWave), _
                                    SavedVariable.ASCII(DecodeWave), _
                                    SavedVariable.BytesPerLine(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "Pre1.txt", _
                                    DefaultDataPath & "Pre2.txt", _
                                    ErrorString)

        ' The time-ordered testout.txt is built only when the decoder reported no error; otherwise
        ' whatever testout.txt already exists is left as it is.
        If ErrorString(0) = 0 Then
            CombineAndSortPacketsPre()
        Else
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    Public Sub DecodePS2Thread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The data and clock signal indices and the bit order come from this waveline's settings.
        DecodePS2(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outps2datahost.txt", _
                                   DefaultDataPath & "outps2datadevice.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.PS2DataSignal(DecodeWave), _
                                    SavedVariable.PS2ClockSignals(DecodeWave), _
                                    SavedVariable.msbfirst(DecodeWave), _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    Public Sub DecodeUSBThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The endpoint and address settings for this waveline are passed along with the D+ and D-
        ' signal indices and the bus speed; three literal 1 values fill the remaining option
        ' positions.
        DecodeUSB(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outusbdata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.USBEndpoint(DecodeWave), _
                                    SavedVariable.USBAddr(DecodeWave), _
                                    SavedVariable.DPlusSignal(DecodeWave), _
                                    SavedVariable.DMinusSignal(DecodeWave), _
                                    SavedVariable.USBSpeed(DecodeWave), _
                                    SavedVariable.Rate_Renamed, _
                                    1, _
                                    1, _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    Public Sub DecodeCANThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The two literal 1 values occupy option positions that have no per-wave setting.
        DecodeCAN(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outcandata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.CanSignal(DecodeWave), _
                                    SavedVariable.BitRate(DecodeWave), _
                                    SavedVariable.MaxID(DecodeWave), _
                                    SavedVariable.MinID(DecodeWave), _
                                    1, _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    ''' <summary>
    ''' I2S decode into outi2sdata.txt. EvaluateSingleBus opens "outI2Sdata.txt"; the two spellings
    ''' name the same file only because Windows file names are case-insensitive.
    ''' </summary>
    Public Sub DecodeI2SThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' This call shares the AlignValue, AlignEdge, UseAlignChannel and ClockEdge settings with
        ' the serial decoder, so changing one of those settings affects both bus types.
        DecodeI2S(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outi2sdata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.I2SDataSignal(DecodeWave), _
                                    SavedVariable.SerialBitOffset(DecodeWave), _
                                    SavedVariable.AlignValue(DecodeWave), _
                                    SavedVariable.AlignEdge(DecodeWave), _
                                    SavedVariable.I2SWordSelectSignal(DecodeWave), _
                                    SavedVariable.UseAlignChannel(DecodeWave), _
                                    SavedVariable.I2SClkSignal(DecodeWave), _
                                    SavedVariable.ClockEdge(DecodeWave), _
                                    SavedVariable.BitsPerValue(DecodeWave), _
                                    SavedVariable.msbfirst(DecodeWave), _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    1, _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    Public Sub DecodeSerialThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' Data, align and clock channel numbers, bits per value and bit order all come from this
        ' waveline's settings.
        DecodeSerial(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outserialdata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.SerialChannel(DecodeWave), _
                                    SavedVariable.AlignValue(DecodeWave), _
                                    SavedVariable.AlignEdge(DecodeWave), _
                                    SavedVariable.AlignChannel(DecodeWave), _
                                    SavedVariable.UseAlignChannel(DecodeWave), _
                                    SavedVariable.ClockChannel(DecodeWave), _
                                    SavedVariable.ClockEdge(DecodeWave), _
                                    SavedVariable.BitsPerValue(DecodeWave), _
                                    SavedVariable.msbfirst(DecodeWave), _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    1, _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    ''' <summary>
    ''' Parallel decode into outparalleldata.txt (opened as outParalleldata.txt) using this
    ''' waveline's channel set and clock signal settings.
    ''' </summary>
    Public Sub DecodeParallelThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The literal 1 values sit between the signal and edge settings and after the ASCII
        ' setting.
        DecodeParallel(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outparalleldata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.Channels(DecodeWave), _
                                    SavedVariable.ClockSignals(DecodeWave), _
                                    1, _
                                    SavedVariable.ClockEdge(DecodeWave), _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    1, _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    ''' <summary>
    ''' SMBus is decoded by the same DecodeI2C routine as I2C, using DataSignal and ClkSignal
    ''' instead of SDASignal and SCLSignal. The three options that the I2C thread takes from
    ''' ShowAck, Delimiter and ShowAll are fixed at 1 here.
    ''' </summary>
    Public Sub DecodeSMThread()

        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' The result goes to outsmdata.txt, which EvaluateSingleBus opens as outSMdata.txt.
        DecodeI2C(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outsmdata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.DataSignal(DecodeWave), _
                                    SavedVariable.ClkSignal(DecodeWave), _
                                    1, _
                                    1, _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If

    End Sub

    Public Sub DecodeOneWireThread()
        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' Two literal 1 values fill the option positions between the signal index and the ASCII
        ' setting.
        Decode1Wire(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outonewiredata.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.OneWireSignal(DecodeWave), _
                                    1, _
                                    1, _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If
    End Sub

    ''' <summary>
    ''' Custom buses use a managed decoder object instead of a native decode call. It receives the
    ''' trigger and cursor positions, writes outcustomdata.txt over the whole capture, and any
    ''' exception it raises is reported in a message box instead of reaching ProcessBus. This sub
    ''' writes no testout.txt itself.
    ''' </summary>
    Public Sub DecodeCustomThread()
        Try
            ' A new decoder instance is created for each decode, so no state carries over between
            ' runs.
            Dim DecodeObject As New CustomGalmeVioDecoderRX.CustomGalmeVioDecoderRX

            DecodeObject.SetCaptureParameters(SavedVariable.TTrigger, _
                                             SavedVariable.TXCursor, _
                                             SavedVariable.TOCursor)

            ' A result file left from an earlier run is removed first, so a decode that writes
            ' nothing cannot have stale entries read back by EvaluateSingleBus.
            If File.Exists(DefaultDataPath & "outcustomdata.txt") Then
                File.Delete(DefaultDataPath & "outcustomdata.txt")
            End If

            ' The range is the whole capture, 0 to ActualNumberOfSamples - 1, rather than
            ' StartDecodeSample..EndDecodeSample, and the rate index is converted to samples per
            ' second before the call.
            DecodeObject.DecodeCustom(DefaultDataPath & "outcustomdata.txt", SavedVariable.ActualNumberOfSamples - 1, _
                                      GetSampleRate(SavedVariable.Rate_Renamed), _
                                      SavedVariable.CustomParameters(DecodeWave))
        Catch ex As Exception
            ' Creation, parameter and decode failures all end here, and the thread then finishes
            ' normally.
            System.Windows.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The file is deleted first because DecodeSearch opens it in Append mode; without the delete,
    ''' hits from the previous search would remain ahead of the new ones.
    ''' </summary>
    Public Sub DecodeSearchThread()
        If File.Exists(DefaultDataPath & "outsearchdata.txt") Then
            File.Delete(DefaultDataPath & "outsearchdata.txt")
        End If
        ' NumberOfSamples is passed as the last index (count minus one), and DecodeSearch uses it
        ' as the fallback advance position.
        DecodeSearch(DecodeWave, DefaultDataPath & "outsearchdata.txt", SavedVariable.ActualNumberOfSamples - 1, SavedVariable.Rate_Renamed, "")
    End Sub

    Public Sub DecodeI2CThread()
        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' SDA and SCL signal indices select the two channels that DecodeI2C reads.
        DecodeI2C(BigBuffer, DefaultDataPath & "out.txt", _
                                   DefaultDataPath & "outsdai2c.txt", _
                                    StartDecodeSample, _
                                    EndDecodeSample, _
                                    SavedVariable.Rate_Renamed, _
                                    SavedVariable.SDASignal(DecodeWave), _
                                    SavedVariable.SCLSignal(DecodeWave), _
                                    SavedVariable.ShowAck(DecodeWave), _
                                    SavedVariable.Delimiter(DecodeWave), _
                                    SavedVariable.ShowAll(DecodeWave), _
                                    SavedVariable.ASCII(DecodeWave), _
                                    ControlFile, _
                                    DefaultDataPath & "testout.txt", _
                                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If
    End Sub

    Public Sub DecodeASYNCThread()
        Dim ErrorString(2048) As Byte
        Dim ControlFile As String
        ControlFile = ""

        If SavedVariable.ProtocolOn(DecodeWave) = True Then
            ControlFile = SavedVariable.ProtocolFile(DecodeWave)
        Else
            MakeDefaultPPFile(DecodeWave)
            ControlFile = DefaultDataPath & "PPdefault" & DecodeWave & ".txt"
        End If

        ' Baud rate, parity, data bits, inversion, bit order and hex display all come from this
        ' waveline; the literals 1 and 8 fill fixed option positions.
        DecodeASYNC(BigBuffer, DefaultDataPath & "out.txt", _
                    DefaultDataPath & "outtxasync.txt", _
                    DefaultDataPath & "outrxasync.txt", _
                    StartDecodeSample, _
                    EndDecodeSample, _
                    SavedVariable.Rate_Renamed, _
                    SavedVariable.TxAsyncSignal(DecodeWave), _
                    SavedVariable.RxAsyncSignal(DecodeWave), _
                    SavedVariable.BaudRate(DecodeWave), _
                    SavedVariable.Parity(DecodeWave), _
                    SavedVariable.DataBits(DecodeWave), _
                    SavedVariable.Invert(DecodeWave), _
                    SavedVariable.msbfirst(DecodeWave), _
                    1, _
                    SavedVariable.HexVal(DecodeWave), _
                    SavedVariable.ASCII(DecodeWave), _
                    8, _
                    ControlFile, _
                    DefaultDataPath & "testout.txt", _
                    ErrorString)

        If ErrorString(0) <> 0 Then
            System.Windows.MessageBox.Show(Utils.MakeString(ErrorString))
        End If
    End Sub


    ''' <summary>
    ''' Blocks the caller until the decode thread ends. It polls the thread every 10 ms and updates
    ''' the progress bar in the meantime. For ordinary buses the bar just cycles from 0 to 100,
    ''' while for a search bus (type 201) it shows how far DecodeSearch has got and how many matches
    ''' it has found.
    ''' </summary>
    Public Sub ProcessBus(ByVal X As Integer, ByRef tSub As System.Threading.ThreadStart)

        Dim ProgressValue As Integer

        ' Must be set before Start, because the thread reads DecodeWave as soon as it runs.
        DecodeWave = X  ' This is used by the rxdecode code
        ' The thread runs tSub once; tSub is received ByRef but is never reassigned here.
        Dim tDecodeThread As New System.Threading.Thread(tSub)  ' Start a decode thread
        tDecodeThread.Start()

        ' The loop ends only when the thread finishes, so a decoder that never returns keeps this
        ' call waiting indefinitely.
        While tDecodeThread.IsAlive = True
            ' Counts 1, 2, ... 100 and then wraps to 0 on the next step, giving a moving bar when
            ' no real progress figure is available.
            ProgressValue = ProgressValue + 1

            If ProgressValue > 100 Then
                ProgressValue = 0
            End If
            Globals.Form1.Progress.Value = ProgressValue
            ' For search buses, the cycling value written above is replaced by real progress, and
            ' the status text shows the Matches count that DecodeSearch updates from its own
            ' thread.
            If SavedVariable.BusType(X) = 201 Then
                Globals.Form1.Status.Content = "Found " & Matches & " Matches"
                Globals.Form1.Status.Visibility = Windows.Visibility.Visible
                ' Fraction of the capture already passed by the search window; SearchStartSample
                ' 250,000 of 1,000,000 samples shows 25.
                Globals.Form1.Progress.Value = (SearchStartSample / SavedVariable.ActualNumberOfSamples) * 100
                Globals.Form1.Progress.Visibility = Windows.Visibility.Visible
            End If

            DelayMS(10)  ' update screen every 10 milliseconds
        End While
        ' Runs after the thread has ended, so the status always returns to Ready even if the
        ' decoder showed an error box.
        Globals.Form1.Progress.Visibility = Windows.Visibility.Hidden
        Globals.Form1.Status.Content = "Ready"
    End Sub

    ''' <summary>
    ''' Decodes every bus over the full capture and rebuilds the packet presenter list. The order
    ''' matters: EvaluateBusData produces PPout.txt, LoadAllPackets reads it and sets
    ''' TotalNumberOfPackets, and the scroll bar is then sized from that count.
    ''' </summary>
    Public Sub EvaluateBusses()

        ' Decode all of the busses.
        ' Note that we decode from the beginning of the first sample to the end of the last sample. This corresponds to the data displayed
        ' if all of the waves are displayed using the scroll bar shift value of 0.
        StartDecodeSample = 0
        ' Indices run from 0 to count minus one, so a capture of 1,000 samples decodes samples
        ' 0-999.
        EndDecodeSample = SavedVariable.ActualNumberOfSamples - 1
        PPOn = True

        ' Writes per-bus packet files and merges them into PPout.txt, which the next call
        ' requires.
        EvaluateBusData()

        ' Once the busses are all decoded, load all of the packets times for the packet presenter.
        LoadAllPackets()

        ' Set the packet presenter scroll to the beginning of the packet list.
        Globals.Form1.PPScroll.Minimum = 0
        ' With no packets this sets Maximum to -1, below the Minimum of 0.
        Globals.Form1.PPScroll.Maximum = TotalNumberOfPackets - 1
        Globals.Form1.PPScroll.Value = 0

        ' Draws starting at packet index 0, matching the scroll value set just above.
        DrawAllPackets(0)

    End Sub

    ''' <summary>
    ''' Dispatches on the waveline's numeric bus type: 6 SPI, 12 SDIO, 3 I2C, 11 PS2, 1 USB, 2 CAN,
    ''' 8 I2S, 9 Serial, 10 Parallel, 7 SMBus, 5 1-Wire, 200 Custom, 4 Async and 201 Search. Any
    ''' other type, including 0, only sets the name. When DecodeAndPP is False, the decoder still
    ''' runs and rewrites its files, but DecodeList is left unchanged; EvaluatePPBus uses this to
    ''' refresh testout.txt alone.
    ''' </summary>
    Public Sub EvaluateSingleBus(ByVal X As Integer, ByVal DecodeAndPP As Boolean)
        ' Format the string so that it is valid as a directory or file name.
        DecodeSetName(WaveNameControl(X).Text)

        ' If the bus is SPI, then this routine decodes the SPI data and then reads the results of SPI decode 
        ' into DecodeLists X0 and X1, which correspond to the MOSI and MISO waves.
        If SavedVariable.BusType(X) = 6 Then
            PrintStatus(Colors.Transparent, "Decoding SPI")
            ' ProcessBus returns only after the decode thread has finished, so the result files
            ' are complete before they are read below.
            ProcessBus(X, AddressOf DecodeSPIThread)
            PrintStatus(Colors.Transparent, "Drawing MOSI")
            ' The "Drawing" status is printed even when no list is loaded.
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outmosispi.txt", X, 0)
            End If
            PrintStatus(Colors.Transparent, "Drawing MISO")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outmisospi.txt", X, 1)
            End If

        ElseIf SavedVariable.BusType(X) = 12 Then ' The bus is SDIO. Commands are in result file X0 and data in X1
            PrintStatus(Colors.Transparent, "Decoding SDIO")
            ' The SDIO thread also merges its Pre files into testout.txt before returning here.
            ProcessBus(X, AddressOf DecodeSDIOThread)
            PrintStatus(Colors.Transparent, "Drawing Commands")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outsdiocmd.txt", X, 0)
            End If
            PrintStatus(Colors.Transparent, "Drawing Data")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outsdiodata.txt", X, 1)
            End If

        ElseIf SavedVariable.BusType(X) = 3 Then ' The bus is I2C. Any bytes received are in result file X0
            PrintStatus(Colors.Transparent, "Decoding I2C")
            ProcessBus(X, AddressOf DecodeI2CThread)
            PrintStatus(Colors.Transparent, "Drawing SDA")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outsdai2c.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 11 Then
            PrintStatus(Colors.Transparent, "Decoding PS2")
            ProcessBus(X, AddressOf DecodePS2Thread)
            PrintStatus(Colors.Transparent, "Drawing PS2 Host")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outps2datahost.txt", X, 0)
            End If
            PrintStatus(Colors.Transparent, "Drawing PS2 Device")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outps2datadevice.txt", X, 1)
            End If

        ElseIf SavedVariable.BusType(X) = 1 Then ' The bus is USB. Any End Points are read into result file X0
            PrintStatus(Colors.Transparent, "Decoding USB")
            ProcessBus(X, AddressOf DecodeUSBThread)
            PrintStatus(Colors.Transparent, "Drawing USB")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outusbdata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 2 Then
            PrintStatus(Colors.Transparent, "Decoding CAN")
            ProcessBus(X, AddressOf DecodeCANThread)
            PrintStatus(Colors.Transparent, "Drawing CAN")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outcandata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 8 Then ' The bus is I2S. Data is read into result file X0
            PrintStatus(Colors.Transparent, "Decoding I2S")
            ' Read back through a name that differs from the thread's output name only in letter
            ' case.
            ProcessBus(X, AddressOf DecodeI2SThread)
            PrintStatus(Colors.Transparent, "Drawing I2S")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outI2Sdata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 9 Then ' The bus is SERIAL. Data is read into result file X0
            PrintStatus(Colors.Transparent, "Decoding Serial")
            ' Read back as outSerialdata.txt, which the serial thread writes as outserialdata.txt.
            ProcessBus(X, AddressOf DecodeSerialThread)
            PrintStatus(Colors.Transparent, "Drawing Serial")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outSerialdata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 10 Then ' The bus is Parallel Bus. Data is read into X0
            PrintStatus(Colors.Transparent, "Decoding Parallel")
            ' Read back as outParalleldata.txt, which the parallel thread writes as
            ' outparalleldata.txt.
            ProcessBus(X, AddressOf DecodeParallelThread)
            PrintStatus(Colors.Transparent, "Drawing Parallel")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outParalleldata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 7 Then ' The bus is SMBus. Data is read into result file X0
            PrintStatus(Colors.Transparent, "Decoding SMBus")
            ' SMBus uses the I2C decoder with its own result file, outSMdata.txt.
            ProcessBus(X, AddressOf DecodeSMThread)
            PrintStatus(Colors.Transparent, "Drawing SMBus")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outSMdata.txt", X, 0)
            End If
        ElseIf SavedVariable.BusType(X) = 5 Then ' The bus is 1 wire. Data is read into result file X0
            PrintStatus(Colors.Transparent, "Decoding 1-Wire")
            ProcessBus(X, AddressOf DecodeOneWireThread)
            PrintStatus(Colors.Transparent, "Drawing 1-Wire")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outonewiredata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 200 Then ' The bus is a Custom protocol bus.
            PrintStatus(Colors.Transparent, "Decoding Custom Bus")
            ' If the custom decoder raises, its message is shown and the read below still runs; a
            ' missing result file then makes ReadDecodeFileIntoList raise to this caller.
            ProcessBus(X, AddressOf DecodeCustomThread)
            PrintStatus(Colors.Transparent, "Drawing Custom Bus")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outcustomdata.txt", X, 0)
            End If

        ElseIf SavedVariable.BusType(X) = 4 Then ' The bus is Async. Data is read into result files X0 and X1.
            PrintStatus(Colors.Transparent, "Decoding Async")
            ProcessBus(X, AddressOf DecodeASYNCThread)
            PrintStatus(Colors.Transparent, "Drawing Tx")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outtxasync.txt", X, 0)
            End If
            PrintStatus(Colors.Transparent, "Drawing Rx")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outrxasync.txt", X, 1)
            End If

        ElseIf SavedVariable.BusType(X) = 201 Then ' The bus is a search function.
            PrintStatus(Colors.Transparent, "Searching For Matches")
            ProcessBus(X, AddressOf DecodeSearchThread)
            PrintStatus(Colors.Transparent, "Drawing Found Items")
            If DecodeAndPP = True Then
                ReadDecodeFileIntoList(DefaultDataPath & "outsearchdata.txt", X, 0)
            End If
        End If
    End Sub


    Public Sub EvaluatePPBus(ByVal Wind As Integer, ByVal Index As Integer)

        ' Set the decode limits to be the same as the limits of each bus's associated waveform.
        StartDecodeSample = SavedVariable.HWaveStart(Wind)
        ' The window comes from the packet presenter slot's stored start and end samples, so only
        ' that part of the capture is decoded.
        EndDecodeSample = SavedVariable.HWaveEnd(Wind)
        PPOn = True
        ' False keeps DecodeList unchanged; only the decoder's files, including testout.txt, are
        ' refreshed for the packet presenter.
        EvaluateSingleBus(Index, False)
        ' Redraws because the decode has replaced the data the waves are drawn from.
        DrawWaves()
    End Sub

    ''' <summary>
    ''' Decodes every in-use waveline and leaves a merged, time-sorted PPout.txt. The order is:
    ''' delete the old per-bus packet files, decode the non-search buses, then the search buses, and
    ''' finally merge. Any error jumps to returnpoint, so ProcessingBusses is still cleared and the
    ''' merge still runs with whatever PPout files were written before the error.
    ''' </summary>
    Public Sub EvaluateBusData()


        ' Cleared at returnpoint on both the normal and the error path.
        ProcessingBusses = True  ' Set a flag that we are in the process of evaluating busses.

        ' Unstructured error handling: an error in either loop skips the rest of the decoding and
        ' goes straight to the cleanup below.
        On Error GoTo returnpoint

        ' Old PPout<n>.txt files are removed so that a bus that is no longer configured, or that
        ' produces nothing this time, does not get merged into PPout.txt.
        For X = 0 To 31
            ' Delete all old decode files for the packet presenter
            If My.Computer.FileSystem.FileExists(DefaultDataPath & "PPout" & X & ".txt") = True Then
                My.Computer.FileSystem.DeleteFile(DefaultDataPath & "PPout" & X & ".txt")
            End If
        Next


        ' Delete the combined packet presenter file PPout.txt if it exists.
        If My.Computer.FileSystem.FileExists(DefaultDataPath & "PPout.txt") = True Then
            ' The combined file is removed too; CombineAndSortPackets recreates it at the end.
            My.Computer.FileSystem.DeleteFile(DefaultDataPath & "PPout.txt")
        End If

        ' This loop does every bus defined by the user in order.
        ' Note that the loop does NOT do search functions.
        For X = 0 To 31
            ' If the waveline was not in-use or the bus is set to digital or analog
            If SavedVariable.WaveInUse(X) = False OrElse SavedVariable.BusType(X) = 201 OrElse SavedVariable.BusType(X) = 0 Then
            Else

                ' Create a unique test file for each bus
                If My.Computer.FileSystem.FileExists(DefaultDataPath & "testout.txt") = True Then
                    ' testout.txt is deleted before each bus, so a decoder that writes nothing
                    ' cannot pass the previous bus's packets on under this bus's number.
                    My.Computer.FileSystem.DeleteFile(DefaultDataPath & "testout.txt")
                End If
                ' Decodes this bus and loads its results into DecodeList.
                EvaluateSingleBus(X, True)
                ' Only buses whose decoder produced testout.txt take part in the merge, each under
                ' its own waveline number.
                If My.Computer.FileSystem.FileExists(DefaultDataPath & "testout.txt") = True Then
                    FileSystem.FileCopy(DefaultDataPath & "testout.txt", _
                                        DefaultDataPath & "PPout" & X & ".txt")
                End If
            End If
        Next

        ' Now evaluate search functions
        For X = 0 To 31
            ' Search buses run last because a search stage can match labels that the other buses
            ' have just loaded into DecodeList.
            If SavedVariable.WaveInUse(X) = True AndAlso SavedVariable.BusType(X) = 201 Then      ' If the bus is set to search
                EvaluateSingleBus(X, True)
            End If
        Next
' Shared exit for the normal path and for On Error.
returnpoint:
        ProcessingBusses = False   ' Set a flag that we are no longer in the process of evaluating busses.

        ' Merges whichever PPout<n>.txt files exist; with none, PPout.txt is created empty.
        CombineAndSortPackets()    ' Combine all of the bus data into a single packet file sorted by start times


        PrintStatus(Colors.Transparent, "")

        ' Gives the UI a chance to process pending messages once all decoding is done.
        DoEvent()
    End Sub

    ''' <summary>
    ''' Opens, or reuses, one of four packet presenter document windows, decodes the chosen bus over
    ''' the given sample window and loads its packets from testout.txt into that window. If all four
    ''' slots are visible, slot 3 is reused: its stored window and packets are overwritten, and no
    ''' new document window is created.
    ''' </summary>
    Public Sub LoadPacketPresenterWindowOld(ByVal StartSample As Integer, ByVal EndSample As Integer, ByVal Index As Integer)
        Dim NewWave As Integer
        Dim DisplayDocument1 As DocumentWindow
        Dim DisplayDocument2 As DocumentWindow
        Dim DisplayDocument3 As DocumentWindow
        Dim DisplayDocument4 As DocumentWindow
        Dim newfontsize As Integer

        ' The docking host window is created on first use and shown centred; later calls reuse it.
        If MDIHost Is Nothing Then
            MDIHost = New MDIWPFWindow()
            MDIHost.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
            MDIHost.Show()
        End If

        ' A zero panel height means the packet presenter area is hidden, so it is given 250 and
        ' the screen is relaid and redrawn.
        If SavedConfig.PPHeight = 0 Then
            SavedConfig.PPHeight = 250
            ArrangeScreen()
            DrawWaves()
        End If


        ' Search the list of Packet Presenter Windows to see if one is loaded that is not visible.
        ' Note that visibility is set when created and cleared if the windows is closed.
        If PPWindow1 Is Nothing Then
            ' A slot whose control was never created is marked not visible, so the selection below
            ' can take it.
            SavedVariable.PPWindowVisible(0) = False
        End If
        If PPWindow2 Is Nothing Then
            SavedVariable.PPWindowVisible(1) = False
        End If
        If PPWindow3 Is Nothing Then
            SavedVariable.PPWindowVisible(2) = False
        End If
        If PPWindow4 Is Nothing Then
            SavedVariable.PPWindowVisible(3) = False
        End If

        ' A new window copies the active document's font size, or 12 when there is no document
        ' yet.
        If MDIHost.dockSite.HasDocuments = True Then
            newfontsize = CInt(CType(MDIHost.dockSite.ActiveWindow, System.Windows.Controls.Control).FontSize)
        Else
            newfontsize = 12
        End If

        ' Set the window number to use for this packet presenter to the first available.
        If SavedVariable.PPWindowVisible(0) = False Then
            ' The first slot that is not visible is chosen; the chain below tests the same flags,
            ' which do not change in between, so it creates the control for this same slot.
            NewWave = 0
        ElseIf SavedVariable.PPWindowVisible(1) = False Then
            NewWave = 1
        ElseIf SavedVariable.PPWindowVisible(2) = False Then
            NewWave = 2
        ElseIf SavedVariable.PPWindowVisible(3) = False Then
            NewWave = 3
        Else    ' use window 3 if all are in-use
            ' All four slots are in use, so slot 3 is reused.
            NewWave = 3
        End If

        ' Set the label to indicate the wave associated with this packet presenter bus.
        SavedVariable.HWaveStart(NewWave) = StartSample
        ' These stored bounds are what EvaluatePPBus reads as the decode window for this slot.
        SavedVariable.HWaveEnd(NewWave) = EndSample
        SavedVariable.HWaveIndex(NewWave) = CShort(Index) ' Set the WaveIndex associated with this PacketPresenter.

        ' Each branch creates a control and docks it in a new document window with the slot's
        ' background colour.
        If SavedVariable.PPWindowVisible(0) = False Then
            PPWindow1 = New PPControl
            PPWindow1.FORMSET = 0

            DisplayDocument1 = New DocumentWindow(MDIHost.dockSite, "PPWindow1", "PacketPresenter Details", Nothing, PPWindow1)
            DisplayDocument1.Description = "PacketPresenter Document"
            DisplayDocument1.FileName = ""
            DisplayDocument1.Activate()
            ' The font size is set on the docked window after Activate.
            CType(DisplayDocument1, System.Windows.Controls.Control).FontSize = newfontsize
            PPWindow1.Background = New System.Windows.Media.SolidColorBrush(PPColor1)
            NewWave = 0
        ElseIf SavedVariable.PPWindowVisible(1) = False Then
            PPWindow2 = New PPControl
            PPWindow2.FORMSET = 1

            DisplayDocument2 = New DocumentWindow(MDIHost.dockSite, "PPWindow2", "PacketPresenter Details", Nothing, PPWindow2)
            DisplayDocument2.Description = "PacketPresenter Document"
            DisplayDocument2.FileName = ""
            DisplayDocument2.Activate()
            CType(DisplayDocument2, System.Windows.Controls.Control).FontSize = newfontsize
            PPWindow2.Background = New System.Windows.Media.SolidColorBrush(PPColor2)
            NewWave = 1
        ElseIf SavedVariable.PPWindowVisible(2) = False Then
            PPWindow3 = New PPControl
            PPWindow3.FORMSET = 2

            DisplayDocument3 = New DocumentWindow(MDIHost.dockSite, "PPWindow3", "PacketPresenter Details", Nothing, PPWindow3)
            DisplayDocument3.Description = "PacketPresenter Document"
            DisplayDocument3.FileName = ""
            DisplayDocument3.Activate()
            CType(DisplayDocument3, System.Windows.Controls.Control).FontSize = newfontsize

            NewWave = 2
            PPWindow3.Background = New System.Windows.Media.SolidColorBrush(PPColor3)
        ElseIf SavedVariable.PPWindowVisible(3) = False Then
            PPWindow4 = New PPControl
            PPWindow4.FORMSET = 3

            DisplayDocument4 = New DocumentWindow(MDIHost.dockSite, "PPWindow4", "PacketPresenter Details", Nothing, PPWindow4)
            DisplayDocument4.Description = "PacketPresenter Document"
            DisplayDocument4.FileName = ""
            DisplayDocument4.Activate()
            CType(DisplayDocument4, System.Windows.Controls.Control).FontSize = newfontsize
            PPWindow4.Background = New System.Windows.Media.SolidColorBrush(PPColor4)
            NewWave = 3
        Else    ' All four PPs are in-use. Use number 4 to display the last item
            ' The existing slot 3 window is reused, and only its data is refreshed below.
            NewWave = 3
        End If

        ' Decodes over this slot's stored window, which rewrites testout.txt.
        EvaluatePPBus(NewWave, Index)

        ' Marked visible only after the decode, so the slot is claimed for later calls once its
        ' data is present.
        SavedVariable.PPWindowVisible(NewWave) = True   ' Set this PacketPresenter's visible status to true.

        ' Once our data is loaded, call the appropriate packet presenter's packet loading and drawing functions.
        ' Load the packet start times and fields
        SavedVariable.NumberOfPackets(NewWave) = LoadPackets(NewWave, DefaultDataPath & "testout.txt")

        ' Draw the packets on our screen
        If NewWave = 0 Then
            ' Only the control of the chosen slot is redrawn.
            PPWindow1.DrawPackets()
        ElseIf NewWave = 1 Then
            PPWindow2.DrawPackets()
        ElseIf NewWave = 2 Then
            PPWindow3.DrawPackets()
        ElseIf NewWave = 3 Then
            PPWindow4.DrawPackets()
        End If

    End Sub


    ''' <summary>
    ''' Merges up to 32 per-bus files PPout0..PPout31 into PPout.txt by the numeric value of each
    ''' line's second comma field, the start sample. Each input must already be in ascending order;
    ''' the merge then repeatedly writes the smallest pending line and reads the next line from the
    ''' same file. Ties go to the lower file number because only a strictly smaller value replaces
    ''' the current minimum.
    ''' </summary>
    Public Sub CombineAndSortPackets()
        ' This routine sorts out the data from the various busses and puts them in time sequential order for the packet presenter.
        'first open originals, then original .txt file.

        Dim FsIn(32) As FileStream
        Dim FsOut As FileStream
        Dim SrIn(32) As StreamReader
        Dim SwOut As StreamWriter
        Dim FieldsFound() As String
        Dim Results(32) As String
        Dim OrigFileName As String
        Dim X As Integer
        Dim MinVal As Long
        Dim MinIndex As Integer
        Dim Y As Integer

        ' FileMode.Create truncates any existing combined file.
        FsOut = New FileStream(DefaultDataPath & "PPout.txt", FileMode.Create, FileAccess.Write)
        SwOut = New StreamWriter(FsOut)

        ' Only files that exist are opened, and each contributes its first line as its pending
        ' candidate.
        For X = 0 To 31
            OrigFileName = DefaultDataPath & "PPout" & X & ".txt"
            If System.IO.File.Exists(OrigFileName) Then
                FsIn(X) = New FileStream(OrigFileName, FileMode.Open, FileAccess.Read)
                SrIn(X) = New StreamReader(FsIn(X))
                ' An empty file yields Nothing here and is never selected.
                Results(X) = SrIn(X).ReadLine()
            End If
        Next


        Do
            ' Long.MaxValue acts as "no candidate"; if it survives the scan, every input is
            ' exhausted.
            MinVal = Long.MaxValue
            MinIndex = 0
            For Y = 0 To 31
                ' Slots without a file, and files already at end, are passed over.
                If FsIn(Y) Is Nothing Then
                ElseIf Results(Y) Is Nothing Then
                Else
                    FieldsFound = Results(Y).Split(",")
                    ' Val converts the field to a number, and text that is not numeric counts as
                    ' 0. For example, pending lines "x,100,..." from file 0 and "y,50,..." from
                    ' file 3 select file 3 first.
                    If Val(FieldsFound(1)) < MinVal Then
                        MinVal = Val(FieldsFound(1))
                        MinIndex = Y
                    End If
                End If
            Next

            ' Leaves the loop once no file has a pending line.
            If MinVal = Long.MaxValue Then
                Exit Do
            End If

            SwOut.WriteLine(Results(MinIndex))
            ' Nothing at end of file removes that input from further selection.
            Results(MinIndex) = SrIn(MinIndex).ReadLine()

        Loop

        ' Files are closed by repeating the existence test, so an input must not be deleted
        ' between opening and closing.
        For X = 0 To 31
            OrigFileName = DefaultDataPath & "PPout" & X & ".txt"
            If System.IO.File.Exists(OrigFileName) Then
                SrIn(X).Close()
                FsIn(X).Close()
            End If
        Next
        ' Closing the writer flushes the merged lines to PPout.txt.
        SwOut.Close()
        FsOut.Close()

    End Sub

    ''' <summary>
    ''' Same k-way merge as CombineAndSortPackets, but over Pre0..Pre31 into testout.txt. The SDIO
    ''' decoder writes Pre1 and Pre2, so this interleaves its two streams by start sample into the
    ''' single file the packet presenter copies.
    ''' </summary>
    Public Sub CombineAndSortPacketsPre()
        ' This routine sorts out the data from getting busses in and then sorted by time stamp so I can have the fixed values first
        'first open originals, then original .txt file.

        Dim FsIn(32) As FileStream
        Dim FsOut As FileStream
        Dim SrIn(32) As StreamReader
        Dim SwOut As StreamWriter
        Dim FieldsFound() As String
        Dim Results(32) As String
        Dim OrigFileName As String
        Dim X As Integer
        Dim MinVal As Long
        Dim MinIndex As Integer
        Dim Y As Integer

        ' The merged result overwrites testout.txt, which EvaluateBusData then copies to
        ' PPout<n>.txt.
        FsOut = New FileStream(DefaultDataPath & "testout.txt", FileMode.Create, FileAccess.Write)
        SwOut = New StreamWriter(FsOut)

        For X = 0 To 31
            ' Every Pre<n>.txt that exists joins the merge, including files not written by the
            ' current decode.
            OrigFileName = DefaultDataPath & "Pre" & X & ".txt"
            If System.IO.File.Exists(OrigFileName) Then
                FsIn(X) = New FileStream(OrigFileName, FileMode.Open, FileAccess.Read)
                SrIn(X) = New StreamReader(FsIn(X))
                Results(X) = SrIn(X).ReadLine()
            End If
        Next


        ' The loop ends when all pending lines are consumed.
        Do
            MinVal = Long.MaxValue
            MinIndex = 0
            For Y = 0 To 31
                If FsIn(Y) Is Nothing Then
                ElseIf Results(Y) Is Nothing Then
                Else
                    FieldsFound = Results(Y).Split(",")
                    If Val(FieldsFound(1)) < MinVal Then
                        MinVal = Val(FieldsFound(1))
                        MinIndex = Y
                    End If
                End If
            Next

            If MinVal = Long.MaxValue Then
                Exit Do
            End If

            SwOut.WriteLine(Results(MinIndex))
            Results(MinIndex) = SrIn(MinIndex).ReadLine()

        Loop

        For X = 0 To 31
            OrigFileName = DefaultDataPath & "Pre" & X & ".txt"
            If System.IO.File.Exists(OrigFileName) Then
                SrIn(X).Close()
                FsIn(X).Close()
            End If
        Next
        SwOut.Close()
        FsOut.Close()

    End Sub

    ''' <summary>
    ''' Writes the default protocol definition for one waveline: a [Protocol] section with the wave
    ''' name and a bitwise or bytewise mode, a [Debug] section, [Packet] start and end rules, and
    ''' [Fields] and Lookup lines chosen by bus type. FileMode.Create overwrites the file on every
    ''' call, so edits made to PPdefault&lt;n&gt;.txt are lost at the next decode.
    ''' </summary>
    Public Sub MakeDefaultPPFile(ByVal Wave As Integer)
        Dim FsOut As FileStream
        Dim SwOut As StreamWriter

        ' The path built here must match the one each *Thread sub passes to its decoder.
        FsOut = New FileStream(DefaultDataPath & "PPdefault" & Wave & ".txt", FileMode.Create, FileAccess.Write)
        SwOut = New StreamWriter(FsOut)

        ' This basic control file always starts out with the type of packet

        SwOut.WriteLine("; Default Protocol Definition File")
        SwOut.WriteLine("; This file defines the transfers to/from a custom device")
        SwOut.WriteLine("[Protocol]")
        ' Spaces in the wave name become underscores, so "Bus A" is written as "name = Bus_A".
        SwOut.WriteLine("name = " & Replace(SavedVariable.WaveName(Wave), " ", "_"))
        Select Case SavedVariable.BusType(Wave)
            ' Types 1 USB, 2 CAN, 5 1-Wire, 8 I2S and 9 Serial are marked bitwise; every other
            ' type, including 0, is marked bytewise.
            Case 1, 2, 5, 8, 9
                SwOut.WriteLine("bitwise")
            Case Else
                SwOut.WriteLine("bytewise")
        End Select

        SwOut.WriteLine("[Debug]")
        SwOut.WriteLine(";DebugOn		; Uncomment this to turn on Debug Packets")

        SwOut.WriteLine("[Packet]")
        ' Type 0 writes no packet rules; the empty branch keeps it out of the later cases.
        If SavedVariable.BusType(Wave) = 0 Then ' If this waveform is set to digital or analog, include no packet definitions.
        ElseIf SavedVariable.BusType(Wave) = 1 Then ' If USB, define bus transfers as USB packets
            ' USB packets start at decoder event 1 and end at event 6, following the meanings in
            ' the text's own comments.
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Setup/In or Out found")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 6	; ACK, NAK or Stall found or no handshake found")

        ElseIf SavedVariable.BusType(Wave) = 2 Then ' If CAN, define bus transfers as CAN packets
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Start of CAN Packet")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 2	; End of CAN packet")

        ElseIf SavedVariable.BusType(Wave) = 3 Then ' If I2C, define bus transfers as start/stop
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Start bit")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 2	; Stop Bit")

        ElseIf SavedVariable.BusType(Wave) = 4 Then ' If Async, define bus transfers as whole byte on first line followed by timeout
            ' Async packets start with the next byte on either channel and end after a quiet time.
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = next")
            SwOut.WriteLine("channelxory")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("Type = Timeout")
            ' The timeout is two 10-bit character times in microseconds. At 9600 baud: 1,000,000 /
            ' 9600 = 104.17 per bit, x 10 = 1041.7, x 2 = 2083.3; Int gives 2083, and Str adds a
            ' leading space.
            SwOut.WriteLine("timeout = " & Str(Int(1000000 / SavedVariable.BaudRate(Wave) * 10 * 2)) & " 	; Assumes a 1 byte space timeout that ends a packet")

        ElseIf SavedVariable.BusType(Wave) = 5 Then ' 1 Wire
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 2	; Presence")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Reset")

        ElseIf SavedVariable.BusType(Wave) = 6 Then ' If SPI, frame on SS when it is used, otherwise use a fixed timeout.
            ' When slave select is in use, packets are framed by its active and inactive events;
            ' otherwise a fixed timeout value of 200 is written.
            If SavedVariable.SSOn(Wave) <> 0 Then
                SwOut.WriteLine("[Start]")
                SwOut.WriteLine("type = event")
                SwOut.WriteLine("event = 1	; SS Active")
                SwOut.WriteLine("[End]")
                SwOut.WriteLine("type = event")
                SwOut.WriteLine("event = 2	; SS Inactive")
            Else
                SwOut.WriteLine("[Start]")
                SwOut.WriteLine("type = next")
                SwOut.WriteLine("[End]")
                SwOut.WriteLine("type = timeout")
                SwOut.WriteLine("timeout = 200	; End of SPI packet fixed at 100usecs")
            End If
        ElseIf SavedVariable.BusType(Wave) = 7 Then ' If SMBus, define bus transfers as start/stop
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Start bit")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 2	; Stop Bit")
        ElseIf SavedVariable.BusType(Wave) = 8 Then ' If I2S, use the word select as the start of each packet
            ' I2S packets run from one word-select event to the next, and "exclude" leaves the
            ' ending event to open the following packet.
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Word Select Active")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = event")
            SwOut.WriteLine("event = 1	; Word Select Active")
            ' Without this line the ending event would belong to the closing packet rather than
            ' start the next one.
            SwOut.WriteLine("exclude      ; Use this as the start of the next packet")

        ElseIf SavedVariable.BusType(Wave) = 9 Then ' If Serial, define bus transfers as whole input on first line followed by timeout
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = next")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = timeout")
            SwOut.WriteLine("timeout = 100	; End of Serial packet fixed at 100usecs")

        ElseIf SavedVariable.BusType(Wave) = 10 Then ' If Parallel, define bus transfers as whole input on first line
            ' Parallel packets have a fixed length of one byte, so each captured value becomes its
            ' own packet.
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = next")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = length")
            SwOut.WriteLine("bytelength = 1")

        ElseIf SavedVariable.BusType(Wave) = 11 Then ' If PS2, define bus transfers as data followed by timeout
            SwOut.WriteLine("[Start]")
            SwOut.WriteLine("type = next")
            SwOut.WriteLine("channelxory")
            SwOut.WriteLine("[End]")
            SwOut.WriteLine("type = timeout")
            SwOut.WriteLine("timeout = 5000	; End of Serial packet fixed at 5msecs")

        ElseIf SavedVariable.BusType(Wave) = 12 Then  ' If SDIO, define bus transfers as indicated.
            ' The SDIO lines are written with leading tabs, unlike the other types.
            SwOut.WriteLine("	[Start]")
            SwOut.WriteLine("		type = event")
            SwOut.WriteLine("		event = 1	; Start of Packet")
            SwOut.WriteLine("		channelxory")
            SwOut.WriteLine("	[End]")
            SwOut.WriteLine("		type = event")
            SwOut.WriteLine("		event = 2	; End of Packet")
            SwOut.WriteLine("		channelxory")
        End If

        ' [Decode] is written empty, and the [Fields] entries for the bus type follow.
        SwOut.WriteLine("[Decode]")
        SwOut.WriteLine("[Fields]")
        ' Type 0 again writes nothing, so its file ends with an empty [Fields] section.
        If SavedVariable.BusType(Wave) = 0 Then ' If this waveform is set to digital or analog, include no field definitions.
        ElseIf SavedVariable.BusType(Wave) = 1 Then ' If USB, define bus transfers as USB packets
            ' USB alternatives are written from specific ones (token with NAK, then the SETUP
            ' requests by bRequest value) to the IN and OUT transfers, and the catch-all data line
            ' comes last.
            SwOut.WriteLine("		; Any Packet - No Response")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8.L, Addr.7l.d, EP.4l.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("[4]		 					; No Handshake")

            SwOut.WriteLine("; Setup - Nakd")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("	Sync.8.i, HS.8=01011010b.L 					; Handshake")

            SwOut.WriteLine("; IN - Nakd")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10010110b.L, Addr.7L.d, EP.4L.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("	Sync.8.i, HS.8=01011010b.L 					; Handshake")

            SwOut.WriteLine("; OUT - Nakd")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10000111b.L, Addr.7L.d, EP.4L.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("	Sync.8.i, HS.8=01011010b.L 					; Handshake")

            SwOut.WriteLine("; Setup")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=1.$Clear Feature, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L					")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=0.$Get Status, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=8.$Get Configuration, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=6.$Get Descriptor, bValueL.8L.I, Type.8L.L, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=16.$Get Interface, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=5.$Set Address, Address.16L.h, bLength.16L.i, bLength.16L.i, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=9.$Set Configuration, Config.16L.h, bLength.16L.i, bLength.16L.i, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=7.$Set Descriptor, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=3.$Set Feature, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=10.$Get Interface, bValue.16L.h, bIndex.16L.H, bLength.16L.H,  CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=11.$Set Interface, AltSetting.16L.h, Interface.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10110100b.L, Addr.7l.d, EP.4l.d, CRC5.5.i, Sync.8.i, PID.8.L, Rtype.8.i, bRequest.8L=12.$Sync Frame, bValue.16L.h, bIndex.16L.H, bLength.16L.H, CRC16.16.i, Sync.8.i, HS.8.L")

            SwOut.WriteLine("; IN")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10010110b.L, Addr.7L.d, EP.4L.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("	Sync.8.i, PID.8.L, InData.NL.h, CRC16.16.i, 			; Data")
            SwOut.WriteLine("	Sync.8.i, HS.8.L						; Handshake")

            SwOut.WriteLine("; OUT")
            SwOut.WriteLine("Fields 	Sync.8.i, PID.8=10000111b.L, Addr.7L.d, EP.4L.d, CRC5.5.i,	; Token")
            SwOut.WriteLine("	Sync.8.i, PID.8.L, OutData.NL.h, CRC16.16.i, 			; Data")
            SwOut.WriteLine("	Sync.8.i, HS.8.L						; Handshake")


            SwOut.WriteLine("; Catch all")
            SwOut.WriteLine("    Fields Data.NL.h ")

            ' Lookup tables give display names for the Type, PID and HS field values used in the
            ' field lines above.
            SwOut.WriteLine("Lookup Type")
            SwOut.WriteLine("	[1]=$Device")
            SwOut.WriteLine("	[2]=$Config")
            SwOut.WriteLine("	[3]=$String")
            SwOut.WriteLine("    Lookup PID")
            SwOut.WriteLine("	[11000011b]=$DATA0")
            SwOut.WriteLine("	[11010010b]=$DATA1")
            SwOut.WriteLine("	[01001011b]=$ACK")
            SwOut.WriteLine("	[01011010b]=$NAK")
            SwOut.WriteLine("	[01111000b]=$STALL")
            SwOut.WriteLine("	[10110100b]=$SETUP")
            SwOut.WriteLine("	[10000111b]=$OUT")
            SwOut.WriteLine("	[10010110b]=$IN")
            SwOut.WriteLine("	[10100101b]=$SOF")
            SwOut.WriteLine("    Lookup HS")
            SwOut.WriteLine("	[01001011b]=$ACK")
            SwOut.WriteLine("	[01011010b]=$NAK")
            SwOut.WriteLine("	[01111000b]=$STALL")
        ElseIf SavedVariable.BusType(Wave) = 2 Then ' If CAN, define bus transfers as CAN packets
            ' Two CAN layouts are written, and the IDE bit value (1 extended, 0 base) tells them
            ' apart.
            SwOut.WriteLine("	; Extended Frame Format")
            SwOut.WriteLine("Fields SOF.1.i, IDA.11.h, SRR.1.h, IDE.1=1.h, IDB.18.h, RTR.1.h, Rsrv.2.i, Length.4.h, Data.N.h, CRC.15.h, CRCDel.1.h, ACK.1.h, ACKDel.1.h, EOF.7.h")

            SwOut.WriteLine("; Base frame format")
            SwOut.WriteLine("Fields SOF.1.i, ID.11.h, RTR.1.h, IDE.1=0.h, Rsrv.1.i, Length.4.h, Data.N.h, CRC.15.h, CRCDel.1.h, ACK.1.h, ACKDel.1.h, EOF.7.h")

        ElseIf SavedVariable.BusType(Wave) = 3 Then ' If I2C, define bus transfers as 7 bit write address followed by one or two byte subaddr
            ' I2C alternatives: an 8-bit or a 16-bit register address followed by a repeated start
            ' and data, then an address-only form. The RW lookup labels 0 as Write and 1 as Read.
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.8m.h, [1], SlaveAddress.7m.h, RW.1.L, Data.Nm.h				")
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.16m.h, [1], SlaveAddress.7m.h, RW.1.L, Data.Nm.h				")
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.Nm.h				")
            SwOut.WriteLine("Lookup RW")
            SwOut.WriteLine("[0]=$Write")
            SwOut.WriteLine("[1]=$Read")

        ElseIf SavedVariable.BusType(Wave) = 4 Then ' If Async, define bus transfers as separate sentences for TX and Rx lines
            ' Async fields split transmit and receive into two streams, marked x and y.
            SwOut.WriteLine("Fields")
            SwOut.WriteLine("TX.Nx.h, RX.Ny.h")
        ElseIf SavedVariable.BusType(Wave) = 5 Then ' 1-Wire
            SwOut.WriteLine("	; These fields are used by Maxim/Dallas Digital Thermometers")
            SwOut.WriteLine("Fields 	ROMCommand.8=F0h.$Search Rom, Data.N.h")
            SwOut.WriteLine("Fields 	ROMCommand.8=33h.$Read Rom, Family.8.h, SerialNumber.48.h, CRC.8.h")
            SwOut.WriteLine("Fields 	ROMCommand.8=55h.$Match Rom, Family.8.h, SerialNumber.48.h, CRC.8.h")
            SwOut.WriteLine("Fields 	ROMCommand.8=CCh.$Skip ROM, Function.8=44h.$ConvertTemp")
            SwOut.WriteLine("Fields 	ROMCommand.8=CCh.$Skip ROM, Function.8=BEh.$Read Scratchpad, Temp.16.d, TH.8.h, TL.8l.h, Rsvd.16.i, Remain.8.h, CpC.8.h, CRC.8.h")

            SwOut.WriteLine("; These fields are used by Dallas Serial Number iButtons")
            SwOut.WriteLine("Fields 	ROMCommand.8=33h.$Read Rom, Family.8.h, SerialNumber.48.h, CRC.8.h")
            SwOut.WriteLine("Fields 	ROMCommand.8=0Fh.$Read Rom, Family.8.h, SerialNumber.48.h, CRC.8.h")

            SwOut.WriteLine("; These packets are used by 1-Wire EEPROMS")
            SwOut.WriteLine("Fields 	ROMCommand.8=33h.$Read Rom, Family.8.h, SerialNumber.48.h, CRC.8.h")
            SwOut.WriteLine("Fields 	ROMCommand.8.h,	MemoryCommand.8=0Fh.$Write Scratchpad,	Address.16.h, Data.N.h")
            SwOut.WriteLine("Fields 	ROMCommand.8.h,	MemoryCommand.8=AAh.$Read Scratchpad,	Address.16.h, ES.8.h, Data.N.h")
            SwOut.WriteLine("Fields 	ROMCommand.8.h,	MemoryCommand.8=55h.$Copy Scratchpad,	AuthCode.24.h")
            SwOut.WriteLine("Fields 	ROMCommand.8.h,	MemoryCommand.8=F0h.$Read Memory,	Address.16.h, Data.N.h")

            SwOut.WriteLine("; Catch All")
            SwOut.WriteLine("Fields 	ROMCommand.8.h,	Data.N.h")

        ElseIf SavedVariable.BusType(Wave) = 6 Then ' If SPI, define bus transfers as MOSI and MISO data streams
            ' SPI has a single field line that carries MOSI and MISO as the x and y streams.
            SwOut.WriteLine("Fields MOSIData.Nx.h, MISOData.Ny.h")

        ElseIf SavedVariable.BusType(Wave) = 7 Then ' If SM, define bus transfers as 7 bit write address followed by one or two byte subaddr
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.8m.h, [1], SlaveAddress.7m.h, RW.1.L, Data.Nm.h				")
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.16m.h, [1], SlaveAddress.7m.h, RW.1.L, Data.Nm.h				")
            SwOut.WriteLine("Fields SlaveAddress.7m.h, RW.1.L, Address.Nm.h				")
            SwOut.WriteLine("Lookup RW")
            SwOut.WriteLine("[0]=$Write")
            SwOut.WriteLine("[1]=$Read")

        ElseIf SavedVariable.BusType(Wave) = 8 Then ' If I2S, define bus transfers as two byte streams, 1 per channel.
            SwOut.WriteLine("Fields")
            ' I2S splits its two channels into the x and y streams.
            SwOut.WriteLine("CH1.Nx.h, CH2.Ny.h")

        ElseIf SavedVariable.BusType(Wave) = 9 Then ' If Serial, define bus transfers as whole input in Data.N.h
            SwOut.WriteLine("Fields Data.N.h")
        ElseIf SavedVariable.BusType(Wave) = 10 Then ' If Parallel, define bus transfers as whole input on first line
            SwOut.WriteLine("Fields Data.N.h")
        ElseIf SavedVariable.BusType(Wave) = 11 Then ' If PS2, define bus transfers as packets. 
            ' PS2 alternatives include a key press followed by the host setting LEDs, a key
            ' release, any other scancode and plain host commands.
            SwOut.WriteLine("; Setting LEDs after command")
            SwOut.WriteLine("Fields [1], $Device To Host, $Key Down, Scancode.8x.h, [2], $Host To Device, HostCommand.8y=EDh.$Set LEDs, Ack.8x.i, , Parameter.5y.i, Caps.1y.tf, Num.1y.tf, Scroll.1y.tf, Ack.8x.i")
            SwOut.WriteLine("Fields [1], $Device To Host, $Key Down, Scancode.8x.h, [2], $Host To Device, HostCommand.8y.h, Ack.8x.i, , Parameter.8y.h, Ack.8x.i")
            SwOut.WriteLine("; Device to Host")
            SwOut.WriteLine("Fields [1], $Device To Host, $Key Up, Release.8x=F0h.h, Scancode.Nx.h")
            SwOut.WriteLine("; All other scancodes")
            SwOut.WriteLine("Fields [1], $Device To Host, $Key Down, Scancode.Nx.H")
            SwOut.WriteLine("; Host to Device")
            SwOut.WriteLine("Fields [2], $Host To Device, Command.Ny.h")

        ElseIf SavedVariable.BusType(Wave) = 12 Then ' If SDIO
            ' SDIO field lines are tagged with bracketed numbers that tell data, command,
            ' app-command and response packets apart.
            SwOut.WriteLine("		; Data Packets")
            SwOut.WriteLine("		Fields [8], Data.Ny.h")
            SwOut.WriteLine("")
            SwOut.WriteLine("		; Do all of the Command Packets")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=4.L, DSR.16x.h")

            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=5.L, STUFF.8x.i, IOOCR.24x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=7.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=9.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=10.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=13.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=15.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=16.L, BLOCK_LEN.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=17.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=18.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=24.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=25.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=28.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=29.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=30.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=32.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=33.L, Address.32x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=55.L, RCA.16x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=56.L, nua.31x.i, RD/WR#.1x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=52.L, RW.1x.h, FUNC_NUM.3x.h, RAW.1x.h, STUFF.1x.i, REG_ADDR.17x.h, STUFF.1x.i, DATA.8x.h")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x=53.L, RW.1x.h, FUNC_NUM.3x.h, BLOCK_MODE.1x.h, OP.1x.i, REG_ADDR.17x.h, COUNT.9x.h")

            SwOut.WriteLine("		; All of the App Command packets")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x=6.L, nua.30x.i, BUS_WIDTH.2.h")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x=13.L")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x=23.L, nua.9x.i, BLOCKS.23.h")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x=41.L, OCR.32.h")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x=42.L, nua.30x.i, SET_CD.1.h")
            SwOut.WriteLine("		Fields 	[3], Start.1x.h, HOST.1x=1.h, ACMD.6x.L, PARAMS.32x.h         ; Catchall ACMD no parameters")
            SwOut.WriteLine("		Fields 	[!3], Start.1x.h, HOST.1x=1.h, CMD.6x.L, PARAMS.32x.h		; Catchall for no parameters")
            SwOut.WriteLine("		; The R6 response packet")
            SwOut.WriteLine("		Fields 	[7], $R6, Start.1x.h, DEVICE.1x=0.h, CMD.6x.L, RCA.16x.h, STATUS.16x.h")
            SwOut.WriteLine("		; The R3 response packet")
            SwOut.WriteLine("		Fields 	[6], $R3, Start.1x.h, DEVICE.1x=0.h, CMD.6x.L, OCR.32x.h")
            SwOut.WriteLine("		; The R4 response packet")
            SwOut.WriteLine("		Fields 	[9], $R4, Start.1x.h, DEVICE.1x=0.h, RSV.6x.i, C_RDY.1x.h, NUMIO.3x.h, MEM.1.h, STUFF.3.i, IOOCR.24x.h")
            SwOut.WriteLine("		; The R5 response packet")
            SwOut.WriteLine("		Fields 	[0], $R5, Start.1x.h, DEVICE.1x=0.h,  CMD.6x.L,")
            SwOut.WriteLine("			COM_CRC_ERROR.1x.tft,")
            SwOut.WriteLine("			ILLEGAL_COMMAND.1x.tft,")
            SwOut.WriteLine("			IO_CURRENT_STATE.2x.h,")
            SwOut.WriteLine("			ERROR.1x.tft,")
            SwOut.WriteLine("			RFU.1x.i,")
            SwOut.WriteLine("			INV_FUN_NUM.1x.tft,")
            SwOut.WriteLine("			OUT_OF_RANGE.1x.tft,")
            SwOut.WriteLine("			DATA.8x.h")


            SwOut.WriteLine("		; The R2 response packet")
            SwOut.WriteLine("		Fields 	[5], $R2, Start.1x.h, DEVICE.1x=0.h, CMD.6x.L, DATA.128x.h ")
            SwOut.WriteLine("		; The R1 response packet")
            SwOut.WriteLine("		Fields 	[4], $R1, Start.1x.h, DEVICE.1x=0.h, CMD.6x.L, ")
            SwOut.WriteLine("			OUT_OF_RANGE.1x.tft,")
            SwOut.WriteLine("			ADDRESS_ERROR.1x.tft,")
            SwOut.WriteLine("			BLOCK_LEN_ERROR.1x.tft,")
            SwOut.WriteLine("			ERASE_SEQ_ERROR.1x.tft,")
            SwOut.WriteLine("			ERASE_PARAM.1x.tft,")
            SwOut.WriteLine("			WP_VIOLATION.1x.tft,")
            SwOut.WriteLine("			CARD_IS_LOCKED.1x.tft,")
            SwOut.WriteLine("			LOCK_UNLOCK_FAILED.1x.tft,")
            SwOut.WriteLine("			COM_CRC_ERROR.1x.tft,")
            SwOut.WriteLine("			ILLEGAL_COMMAND.1x.tft,")
            SwOut.WriteLine("			CARD_ECC_FAILED.1x.tft,")
            SwOut.WriteLine("			CC_ERROR.1x.tft,")
            SwOut.WriteLine("			ERROR.1x.tft,")
            SwOut.WriteLine("			UNDERRUN.1x.tft,")
            SwOut.WriteLine("			OVERRUN.1x.tft,")
            SwOut.WriteLine("			CID/CSD_OVERWRITE.1x.tft,")
            SwOut.WriteLine("			WP_ERASE_SKIP.1x.tft,")
            SwOut.WriteLine("			CARD_ECC_DISABLE.1x.tft,")
            SwOut.WriteLine("			ERASE_REST.1x.tft,")
            SwOut.WriteLine("			CURRENT_STATE.4x.L,")
            SwOut.WriteLine("			READY_FOR_DATA.1x.tff,")
            SwOut.WriteLine("			nu1.2x.i,")
            SwOut.WriteLine("			APP_CMD.1x.tft,")
            SwOut.WriteLine("			nu4.1x.i,")
            SwOut.WriteLine("			AKE_SEQ_ERROR.1x.tft,")
            SwOut.WriteLine("			RSV_2.1x.i,")
            SwOut.WriteLine("			RSV_TEST_MODE.2x.i")

            ' Display names for the 4-bit CURRENT_STATE field of the R1 response; values 9-15 are
            ' all labelled reserved.
            SwOut.WriteLine("Lookup CURRENT_STATE")
            SwOut.WriteLine("	[0]=$Idle")
            SwOut.WriteLine("	[1]=$Ready")
            SwOut.WriteLine("	[2]=$Ident")
            SwOut.WriteLine("	[3]=$Stby")
            SwOut.WriteLine("	[4]=$Tran")
            SwOut.WriteLine("	[5]=$Data")
            SwOut.WriteLine("	[6]=$Rcv")
            SwOut.WriteLine("	[7]=$Prg")
            SwOut.WriteLine("	[8]=$Dis")
            SwOut.WriteLine("	[9]=$reserved")
            SwOut.WriteLine("	[10]=$reserved")
            SwOut.WriteLine("	[11]=$reserved")
            SwOut.WriteLine("	[12]=$reserved")
            SwOut.WriteLine("	[13]=$reserved")
            SwOut.WriteLine("	[14]=$reserved")
            SwOut.WriteLine("	[15]=$reserved")

            ' Display names for all 64 values of the 6-bit CMD field, one line per value.
            SwOut.WriteLine("Lookup CMD")
            SwOut.WriteLine("	[0]=$GO_IDLE_STATE")
            SwOut.WriteLine("	[1]=$SEND_OP_COND		")
            SwOut.WriteLine("	[2]=$ALL_SEND_CID	")
            SwOut.WriteLine("	[3]=$SEND_RELATIVE_ADDR	")
            SwOut.WriteLine("	[4]=$SET_DSR		")
            SwOut.WriteLine("	[5]=$IO_SEND_OP_COND		")
            SwOut.WriteLine("	[6]=$SWITCH_FUNC	")
            SwOut.WriteLine("	[7]=$SEL/DESEL_CARD	")
            SwOut.WriteLine("	[8]=$SEND_IF_COND	")
            SwOut.WriteLine("	[9]=$SEND_CSD		")
            SwOut.WriteLine("	[10]=$SEND_CID		")
            SwOut.WriteLine("	[11]=$VOLTAGE_SWITCH	")
            SwOut.WriteLine("	[12]=$STOP_TRANSMISSION	")
            SwOut.WriteLine("	[13]=$SEND_STATUS		")
            SwOut.WriteLine("	[14]=$CMD14		")
            SwOut.WriteLine("	[15]=$GO_INACTIVE_STATE	")
            SwOut.WriteLine("	[16]=$SET_BLOCKLEN		")
            SwOut.WriteLine("	[17]=$READ_SINGLE_BLOCK	")
            SwOut.WriteLine("	[18]=$READ_MULTIPLE_BLOCK	")
            SwOut.WriteLine("	[19]=$SEND_TUNING_BLOCK	")
            SwOut.WriteLine("	[20]=$SPEED_CLASS_CONTROL				; cmd 20")
            SwOut.WriteLine("	[21]=$CMD21				; cmd 21")
            SwOut.WriteLine("	[22]=$CMD22				; cmd 22")
            SwOut.WriteLine("	[23]=$SET_BLOCK_COUNT				; cmd 23")
            SwOut.WriteLine("	[24]=$WRITE_BLOCK				; cmd 24")
            SwOut.WriteLine("	[25]=$WRITE_MULTIPLE_BLOCK				; cmd 25")
            SwOut.WriteLine("	[26]=$CMD26				; cmd 26")
            SwOut.WriteLine("	[27]=$PROGRAM_CSD				; cmd 27")
            SwOut.WriteLine("	[28]=$SET_WRITE_PROT				; cmd 28")
            SwOut.WriteLine("	[29]=$CLR_WRITE_PROT				; cmd 29")
            SwOut.WriteLine("	[30]=$SEND_WRITE_PROT				; cmd 30")
            SwOut.WriteLine("	[31]=$CMD31				; cmd 31")
            SwOut.WriteLine("	[32]=$ERASE_WR_BLK_START				; cmd 32")
            SwOut.WriteLine("	[33]=$ERASE_WR_BLK_END				; cmd 33")
            SwOut.WriteLine("	[34]=$CMD34				; cmd 34")
            SwOut.WriteLine("	[35]=$CMD35				; cmd 35")
            SwOut.WriteLine("	[36]=$CMD36				; cmd 36 ")
            SwOut.WriteLine("	[37]=$CMD37				; cmd 37")
            SwOut.WriteLine("	[38]=$ERASE				; cmd 38")
            SwOut.WriteLine("	[39]=$CMD39				; cmd 39")
            SwOut.WriteLine("	[40]=$CMD40				; cmd 40")
            SwOut.WriteLine("	[41]=$CMD41				; cmd 41")
            SwOut.WriteLine("	[42]=$LOCK_UNLOCK				; cmd 42")
            SwOut.WriteLine("	[43]=$CMD43				; cmd 43")
            SwOut.WriteLine("	[44]=$CMD44				; cmd 44")
            SwOut.WriteLine("	[45]=$CMD45				; cmd 45")
            SwOut.WriteLine("	[46]=$CMD46				; cmd 46")
            SwOut.WriteLine("	[47]=$CMD47				; cmd 47")
            SwOut.WriteLine("	[48]=$CMD48				; cmd 48")
            SwOut.WriteLine("	[49]=$CMD49				; cmd 49")
            SwOut.WriteLine("	[50]=$CMD50				; cmd 50")
            SwOut.WriteLine("	[51]=$CMD51				; cmd 51")
            SwOut.WriteLine("	[52]=$IO_RX_DIRECT				; cmd 52")
            SwOut.WriteLine("	[53]=$IO_RW_EXTENDED				; cmd 53")
            SwOut.WriteLine("	[54]=$CMD54				; cmd 54")
            SwOut.WriteLine("	[55]=$APP_CMD				; cmd 55")
            SwOut.WriteLine("	[56]=$GEN_CMD				; cmd 56")
            SwOut.WriteLine("	[57]=$CMD57				; cmd 57")
            SwOut.WriteLine("	[58]=$CMD58				; cmd 58")
            SwOut.WriteLine("	[59]=$CMD59				; cmd 59")
            SwOut.WriteLine("	[60]=$CMD60				; cmd 60")
            SwOut.WriteLine("	[61]=$CMD61				; cmd 61")
            SwOut.WriteLine("	[62]=$CMD62				; cmd 62")
            SwOut.WriteLine("	[63]=$CMD63				; cmd 63")

            ' Display names for the application command numbers that have one; other ACMD values
            ' are left without a name.
            SwOut.WriteLine("Lookup ACMD")
            SwOut.WriteLine("	[6]=$SET_BUS_WIDTH")
            SwOut.WriteLine("	[13]=$SD_STATUS")
            SwOut.WriteLine("	[22]=$SEND_NUM_WR_BLOCKS")
            SwOut.WriteLine("	[23]=$SET_WR_BLK_ERASE_COUNT")
            SwOut.WriteLine("	[41]=$SD_APP_OP_COND")
            SwOut.WriteLine("	[42]=$SET_CLR_CARD_DETECT")
            SwOut.WriteLine("	[51]=$SEND_SCR")

        End If

        ' Closing the writer flushes the definition before a decoder opens the file.
        SwOut.Close()
        FsOut.Close()

    End Sub
    ''' <summary>
    ''' Loads PPout.txt into PacketStrings and PacketStart in two passes: it counts the lines, sizes
    ''' the arrays, rewinds and reads each line again. PPout.txt must exist; EvaluateBusData ensures
    ''' this through CombineAndSortPackets.
    ''' </summary>
    Public Sub LoadAllPackets()
        Dim FieldsFound() As String
        Dim FsIn As FileStream
        Dim SrIn As StreamReader
        Dim ReadString As String
        Dim X As Integer

        ' FileMode.Open raises if PPout.txt is missing.
        FsIn = New FileStream(DefaultDataPath & "PPout.txt", FileMode.Open, FileAccess.Read)
        SrIn = New StreamReader(FsIn)

        ' The first pass only counts lines, and the text read is discarded.
        TotalNumberOfPackets = 0
        Do While SrIn.EndOfStream = False
            ReadString = SrIn.ReadLine()
            TotalNumberOfPackets = TotalNumberOfPackets + 1
        Loop
        ' The upper bound is the count itself, so each array has one more slot than there are
        ' packets; an empty file gives arrays of one element and a count of 0.
        ReDim PacketStrings(0 To TotalNumberOfPackets)
        ReDim PacketStart(0 To TotalNumberOfPackets)

        ' Rewinding the base stream works here because the reader has used up its buffer at end of
        ' stream; rewinding partway through the file would also need the reader's buffered data
        ' discarded.
        FsIn.Seek(0, SeekOrigin.Begin)

        For X = 0 To TotalNumberOfPackets - 1
            PacketStrings(X) = SrIn.ReadLine()
            FieldsFound = PacketStrings(X).Split(",")
            ' Field 1 is the start sample that CombineAndSortPackets sorted on; a line without a
            ' comma makes this index raise.
            PacketStart(X) = Val(FieldsFound(1))
        Next

        SrIn.Close()
        FsIn.Close()
    End Sub


    ''' <summary>
    ''' Makes the packet presenter area visible if it is hidden and re-evaluates every bus through
    ''' EvaluateBusses.
    ''' </summary>
    Public Sub LoadPacketPresenterWindow(ByVal StartSample As Integer, ByVal EndSample As Integer, ByVal Index As Integer)

        If SavedConfig.PPHeight = 0 Then
            SavedConfig.PPHeight = 250
            ArrangeScreen()
            DrawWaves()
        End If

        ' Redecodes all buses over the full capture, reloads the packets and draws from packet 0.
        EvaluateBusses()

        ' TotalNumberOfPackets is zero when this returns, although EvaluateBusses had set it and
        ' sized the scroll bar from it.
        TotalNumberOfPackets = 0

    End Sub

    ''' <summary>
    ''' Keeps the running earliest and latest sample and the event count; each call counts one
    ''' event, even if its sample is already inside the range.
    ''' </summary>
    Public Sub LogEventSampleAndCounts(ByVal tSample As Integer)
        ' The first sample after a reset is below 999999999 and becomes the earliest.
        If tSample < EarliestSample Then
            EarliestSample = tSample
        End If

        If tSample > LatestSample Then
            LatestSample = tSample
        End If
        EventCount = EventCount + 1

    End Sub

    ''' <summary>
    ''' The high starting value for EarliestSample lets the first logged sample replace it;
    ''' LatestSample starts at 0 so any non-negative sample raises it.
    ''' </summary>
    Public Sub ResetLogSampleAndCounts()
        EarliestSample = 999999999
        LatestSample = 0
        EventCount = 0
    End Sub

    ''' <summary>
    ''' Converts the time-range settings of one search function into a sample window and a width
    ''' limit, all measured from tLastEventEnd. Each time unit scales by 1000 from nanoseconds: unit
    ''' 0 gives 1e-9 s, 1 gives 1e-6 s, 2 gives 1e-3 s and 3 gives 1 s.
    ''' </summary>
    Public Sub GetStartAndEndSamples(ByVal tSampleRate As Single, ByVal tType As Boolean, ByVal tStart As Single, ByVal tStartUnits As Integer, ByVal tEnd As Single, ByVal tEndUnits As Integer, ByVal tOrigin As Integer, ByVal tLastEventEnd As Long, ByVal tNumberOfSamples As Long)

        ' For example, tStart 10 with unit 1 is 10 x 1e-6 = 1e-5 s, and at 100,000,000 samples per
        ' second that is 1000 samples.
        Dim tFromSamples As Double = tStart * (0.000000001 * (1000 ^ tStartUnits))
        Dim StartSamples As Double = tFromSamples * tSampleRate

        Dim tToSamples As Double = tEnd * (0.000000001 * (1000 ^ tEndUnits))
        Dim EndSamples As Double = tToSamples * tSampleRate

        ' DecodeSearch passes the negation of the enabled flag, so True here means no time range:
        ' the window runs from the last event to the end of the capture and any width up to that
        ' span is accepted.
        If tType = True Then
            SearchStartSample = tLastEventEnd
            SearchEndSample = tNumberOfSamples - 1
            SearchSampleMinWidth = 0
            SearchSampleMaxWidth = SearchEndSample - SearchStartSample
        ElseIf tOrigin = 1 Then
            ' Origin 1 keeps the open window but limits match width: From and To become the
            ' minimum and maximum widths in samples.
            SearchStartSample = tLastEventEnd     ' Set the next start time to be at the end of last event
            SearchEndSample = tNumberOfSamples - 1  ' End sample to search is the end of acquisition
            SearchSampleMinWidth = StartSamples
            SearchSampleMaxWidth = EndSamples
        Else
            ' Otherwise the window is offset from the last event. With the last event at 5000,
            ' From at 1000 and To at 3000 samples, the window is 6000..8000 and the maximum width
            ' is 2000.
            SearchStartSample = StartSamples + tLastEventEnd                         ' The offset - plus last event.
            SearchEndSample = EndSamples + tLastEventEnd
            SearchSampleMinWidth = 0
            SearchSampleMaxWidth = EndSamples - StartSamples
        End If

    End Sub

    ''' <summary>
    ''' Scans bit tSignal of each sample from StartSample to EndSample for edges of type tType: 2
    ''' any change, 1 high to low, 0 low to high. With tNumber 0 it returns at the first edge,
    ''' giving the span from StartSample to that edge; otherwise it returns from the first to the
    ''' tNumber-th edge. If the count is not reached, both fields are -1. It also updates
    ''' FirstFoundEdge for DecodeSearch's advance.
    ''' </summary>
    Public Function DoDigitalEdgesExist(ByVal StartSample As Long, ByVal EndSample As Long, ByVal tSignal As Integer, ByVal tNumber As Integer, ByVal tType As Integer) As Range
        Dim Mask As Integer
        Dim lastsample As Integer
        Dim thisvalue As Integer
        Dim thissample As Long
        Dim Counter As Integer
        Dim tRange As Range

        ' Both fields start at -1, which every caller reads as no match.
        tRange = New Range()
        Counter = 0
        tRange.StartSample = -1
        tRange.EndSample = -1

        ' Selects one channel; signal 3 gives mask 8.
        Mask = 1 << tSignal
        ' Seeded from StartSample itself, so the first iteration compares the sample with itself
        ' and no edge can be reported at StartSample.
        lastsample = (SampleData(StartSample) And Mask)
        For thissample = StartSample To EndSample
            thisvalue = (SampleData(thissample) And Mask)
            ' VB evaluates And before Or, so this is three separate conditions, one per edge type.
            ' For example, a previous value of 8, a current value of 0 and tType 1 is a falling
            ' edge.
            If (thisvalue <> lastsample) And (tType = 2) Or ((lastsample <> 0) And (thisvalue = 0) And (tType = 1)) Or ((lastsample = 0) And (thisvalue <> 0) And (tType = 0)) Then

                ' tNumber 0 returns at the first edge; FirstFoundEdge is only raised here, never
                ' lowered.
                If tNumber = 0 Then ' This is the first firstrange(0) - store and return the sample
                    tRange.StartSample = StartSample
                    tRange.EndSample = thissample
                    ' Keeps FirstFoundEdge at or beyond this edge, so DecodeSearch will not
                    ' advance to a point before it.
                    If FirstFoundEdge < thissample Then
                        FirstFoundEdge = thissample
                    End If
                    Return tRange
                End If

                ' The first counted edge opens the span and each later edge moves its end.
                If tRange.StartSample < 0 Then ' We found an edge
                    tRange.StartSample = thissample
                Else
                    tRange.EndSample = thissample
                End If
                ' The first edge of a DecodeSearch pass raises FirstFoundEdge from its -1 reset
                ' value; later edges in the same pass, including those found for other search
                ' functions, can only lower it.
                If FoundIt = False Then
                    If FirstFoundEdge < thissample Then
                        FirstFoundEdge = thissample
                    End If
                    FoundIt = True
                Else
                    If thissample < FirstFoundEdge Then
                        FirstFoundEdge = thissample
                    End If
                End If
                ' With tNumber 3 and edges at 100, 150 and 220, the span grows to 100..150 and is
                ' returned as 100..220 at the third edge.
                Counter = Counter + 1
                If Counter >= tNumber Then
                    If tRange.EndSample < 0 Then
                        ' With tNumber 1 the end was never set, so the span collapses to the
                        ' single edge sample.
                        tRange.EndSample = tRange.StartSample
                    End If
                    Return tRange
                End If
            End If
            lastsample = thisvalue
        Next

        ' With no edge recorded in this pass, the end of the window becomes the advance point.
        If FirstFoundEdge < 0 Then
            FirstFoundEdge = EndSample
        End If

        ' Every path after the loop returns -1 in both fields: the counts can be equal here only
        ' when tNumber is 0 and no edge was seen, in which case the start is still -1.
        If Counter = tNumber Then
            If tRange.EndSample < 0 Then
                tRange.EndSample = tRange.StartSample
            End If
            Return tRange
        Else
            tRange.StartSample = -1
            tRange.EndSample = -1
            Return tRange
        End If

    End Function

    ''' <summary>
    ''' Analog counterpart of DoDigitalEdgesExist. It reads the 8-bit value of analog channel
    ''' tSignal, ignores values below 4, and turns the rest into a high or low state around a
    ''' threshold with a band of one count on each side. Note that tType 0 here means high to low
    ''' and 1 means low to high, the reverse of the digital helper; 2 is any change. The span,
    ''' tNumber and FirstFoundEdge rules match DoDigitalEdgesExist.
    ''' </summary>
    Public Function DoAnalogEdgesExist(ByVal StartSample As Long, ByVal EndSample As Long, ByVal tSignal As Integer, ByVal tNumber As Integer, ByVal tType As Integer, ByVal tThresh As Single) As Range

        Dim lastsample As Integer
        Dim thissample As Long
        Dim FilteredVal As Integer
        Dim Counter As Integer
        Dim HeldLastSample As Integer
        Dim LastFilteredVal As Integer
        Dim ByteMask As Integer
        Dim ThreshVal As Integer
        Dim Index As Long
        Dim tRange As Range

        tRange = New Range()
        Counter = 0
        tRange.StartSample = -1
        tRange.EndSample = -1

        ' Channel 0 is held in bits 16-23 of the sample word; any other channel number selects
        ' bits 24-31.
        If tSignal = 0 Then
            ByteMask = 16
        Else
            ByteMask = 24
        End If

        ' Find the last sample value and save it in lastsample.
        ' If the filtered value is valid (>=4) Then use it as lastsample.
        ' Otherwise keep going until a valid filtered last value is found.
        lastsample = ((SampleData(StartSample) >> ByteMask) And 255)
        ' If the value at StartSample is below 4, the loop walks back towards sample 0 through
        ' FilteredSample until it finds a value of at least 4. FilteredSample keeps its state
        ' between calls, so earlier scans can affect the value found here.
        For Index = StartSample To 0 Step -1
            If lastsample >= 4 Then
                Exit For
            End If
            lastsample = FilteredSample(((SampleData(Index) >> ByteMask) And 255))
        Next


        ' The threshold voltage converted to a sample count for this channel; CountGivenVolts
        ' takes a 1-based channel number.
        ThreshVal = CInt(CountGivenVolts(tThresh, tSignal + 1))
        ' The starting state is set without the hysteresis band, by a plain comparison with the
        ' threshold.
        If lastsample < ThreshVal Then
            LastFilteredVal = 0
            HeldLastSample = 0
        Else
            LastFilteredVal = 1
            HeldLastSample = 1
        End If

        For thissample = StartSample To EndSample
            FilteredVal = (SampleData(thissample) >> ByteMask) And 255
            ' Values below 4 are skipped entirely, so they neither change the state nor count as
            ' an edge.
            If FilteredVal >= 4 Then

                ' Hysteresis: with a threshold count of 128, values of 126 or less read as low,
                ' 130 or more as high, and 127-129 keep the previous state.
                If FilteredVal < CountGivenVolts(tThresh, tSignal + 1) - 1 Then
                    HeldLastSample = 0
                ElseIf FilteredVal > CountGivenVolts(tThresh, tSignal + 1) + 1 Then
                    HeldLastSample = 1
                End If

                ' Same three-way test as the digital helper, with the rising and falling codes
                ' swapped.
                If ((HeldLastSample <> LastFilteredVal) And (tType = 2)) Or ((LastFilteredVal <> 0) And (HeldLastSample = 0) And (tType = 0)) Or ((LastFilteredVal = 0) And (HeldLastSample <> 0) And (tType = 1)) Then

                    If tNumber = 0 Then ' This is the first firstrange(0) - store and return the sample
                        tRange.StartSample = StartSample
                        tRange.EndSample = thissample
                        If FirstFoundEdge < thissample Then
                            FirstFoundEdge = thissample
                        End If
                        Return tRange
                    End If

                    If tRange.StartSample < 0 Then ' We found an edge
                        tRange.StartSample = thissample
                    Else
                        tRange.EndSample = thissample
                    End If
                    If FoundIt = False Then
                        If FirstFoundEdge < thissample Then
                            FirstFoundEdge = thissample
                        End If
                        FoundIt = True
                    Else
                        If thissample < FirstFoundEdge Then
                            FirstFoundEdge = thissample
                        End If
                    End If

                    Counter = Counter + 1
                    If Counter >= tNumber Then
                        If tRange.EndSample < 0 Then
                            tRange.EndSample = tRange.StartSample
                        End If

                        Return tRange
                    End If
                End If
                ' The previous state advances only on valid samples, so a run of skipped values
                ' does not break edge detection.
                LastFilteredVal = HeldLastSample
            End If
        Next

        ' As in the digital helper, the end of the window is used when no edge was recorded in
        ' this pass.
        If FirstFoundEdge < 0 Then
            FirstFoundEdge = EndSample
        End If

        ' After the loop, every path returns -1 in both fields, for the same reason as in the
        ' digital helper.
        If Counter = tNumber Then
            If tRange.EndSample < 0 Then
                tRange.EndSample = tRange.StartSample
            End If

            Return tRange
        Else
            tRange.StartSample = -1
            tRange.EndSample = -1
            Return tRange
        End If

    End Function

    ''' <summary>
    ''' Reports whether the sample at tSample, masked to the channels in tMask, equals one of the
    ''' values from tStatesFrom to tStatesTo that use only masked bits. For example, mask 12, a
    ''' range 0..15 and a sample of 6 give a masked value of 4; 4 lies inside the mask, so the
    ''' result is True.
    ''' </summary>
    Public Function DoDigitalStatesMatch(ByVal tSample As Long, ByVal tStatesFrom As Integer, ByVal tStatesTo As Integer, ByVal tMask As Integer, ByVal tType As Integer) As Boolean
        Dim thissample As Integer
        Dim Counter As Integer
        Dim Match As Boolean

        ' An empty mask selects no channels, so nothing can match.
        If tMask = 0 Then
            Return False
        End If

        ' Bits outside the mask are cleared before comparing.
        thissample = SampleData(tSample) And tMask
        Match = False

        ' Every integer in the range is tried, so the cost grows with the width of the range, not
        ' with the number of channels.
        For Counter = tStatesFrom To tStatesTo
            ' If this state has bits not in the channel mask, skip it.
            If (Counter And Not tMask) <> 0 Then
                Continue For
            End If

            If Counter = thissample Then  ' If we find a match
                Match = True
                Exit For
            End If

        Next

        Return Match
    End Function

    ''' <summary>
    ''' Finds the first run of samples in tStartSample..tEndSample + 1 whose bits under tMaskFrom
    ''' match the state rule. For tType 0, the masked value must equal one of the candidate states;
    ''' for tType 1, it must differ from at least one of them. The run ends at the sample before the
    ''' first one that fails, and extends one sample back when the sample before the window also
    ''' matches.
    ''' </summary>
    Public Function GetNextDigitalStatesMatch(ByVal tStartSample As Long, ByVal tEndSample As Long, ByVal tStatesFrom As Integer, ByVal tStatesTo As Integer, ByVal tMaskFrom As Integer, ByVal tMaskTo As Integer, ByVal tType As Integer) As Range
        Dim thissample As Long
        Dim lastsample As Integer
        Dim Mask As Integer
        Dim Counter As Integer
        Dim FoundNewState As Boolean
        Dim FoundFirst As Boolean
        Dim Range As Range

        Range = New Range()

        Range.StartSample = -1
        Range.EndSample = -1

        ' With no channel mask, -1/-1 is returned at once.
        If tMaskFrom = 0 Then
            Return Range
        End If

        ' Find the lowest bit in the mask.
        Mask = 1
        ' Finds the lowest set bit among bits 0-15 and uses it as the step between candidate
        ' states; a mask of 12 gives a step of 4, so the candidates 4, 8 and 12 all lie within the
        ' mask.
        For Counter = 0 To 15
            If (tMaskFrom And (1 << Counter)) <> 0 Then
                Mask = 1 << Counter
                Exit For
            End If
        Next

        ' Search through the range from start to end to find the next match.
        FoundFirst = False
        ' The scan runs one sample past tEndSample, so a run can reach tEndSample + 1.
        For thissample = tStartSample To tEndSample + 1
            lastsample = SampleData(thissample) And tMaskFrom
            ' The candidate range is reset for each sample; with tMaskTo 0 only tStatesFrom is
            ' tested.
            Dim tStateFrom As Integer = tStatesFrom
            Dim tStateTo As Integer = tStatesTo

            If tMaskTo = 0 Then
                tStateTo = tStateFrom
            End If

            FoundNewState = False
            Dim tState As Integer
            ' Stepping by the lowest mask bit skips values that differ only in bits below the
            ' mask; the check inside skips values with bits outside it.
            For tState = tStateFrom To tStateTo Step Mask
                ' If this state has bits not in the channel mask, skip it.
                If (tState And Not tMaskFrom) <> 0 Then
                    Continue For
                End If

                ' tType 0 asks for equality with a candidate and tType 1 for inequality with at
                ' least one candidate; any other tType never matches.
                If tType = 0 Then
                    If tState = lastsample Then  ' If we find a match
                        FoundNewState = True
                    End If
                ElseIf tType = 1 Then
                    If tState <> lastsample Then  ' If we find a match
                        FoundNewState = True
                    End If
                End If
            Next

            ' If the channels match their respective states...
            If FoundNewState = True Then
                ' The first matching sample opens the range, and later matches only extend it.
                If Range.StartSample < 0 Then
                    Range.StartSample = thissample
                End If
                ' Raises FirstFoundRangeEnd to the latest matching sample, so DecodeSearch's
                ' advance does not fall inside this range.
                If FirstFoundRangeEnd < thissample Then
                    FirstFoundRangeEnd = thissample
                End If
                FoundFirst = True
            Else
                If Range.StartSample >= 0 Then  ' End of range!
                    ' The end is the last sample that matched.
                    Range.EndSample = thissample - 1

                    Exit For

                End If
            End If
        Next

        ' Either set the start sample or find the last state we're searching for
        If Range.StartSample < 0 Then
            Return Range
        End If
        ' The back-extension can only take effect when the run begins at tStartSample: if it began
        ' later, the sample before it was scanned and failed the same test.
        Dim LastMatchStart As Long = Range.StartSample - 1
        lastsample = SampleData(LastMatchStart) And tMaskFrom
        Dim lastState As Integer
        Dim nextState As Integer = tStatesFrom
        Dim lastStateTo As Integer = tStatesTo

        If tMaskTo = 0 Then
            lastStateTo = nextState
        End If

        FoundNewState = False

        ' Same candidate test as in the scan, applied to the single sample before the run.
        For lastState = nextState To lastStateTo Step Mask
            ' If this state has bits not in the channel mask, skip it.
            If (lastState And Not tMaskFrom) <> 0 Then
                Continue For
            End If

            If tType = 0 Then
                If lastState = lastsample Then  ' If we find a match
                    FoundNewState = True
                End If
            ElseIf tType = 1 Then
                If lastState <> lastsample Then  ' If we find a match
                    FoundNewState = True
                End If
            End If
        Next

        ' If the channels match their respective states...
        If FoundNewState = True Then
            ' The start moves back one sample, to before the window.
            Range.StartSample = LastMatchStart
        End If
        ' A run still open at the end of the scan is closed at tEndSample + 1.
        If Range.StartSample >= 0 And Range.EndSample < 0 Then
            Range.EndSample = tEndSample + 1
        End If

        Return Range
    End Function

    ''' <summary>
    ''' Compares a decoded label (ttA1) with search text. Both are upper-cased and trimmed, and the
    ''' label is cut to the length of tD1, so this is a prefix test. tD1Type 0 always matches; 1
    ''' matches equal text, or the range tD1..tD2 when tD2 is given; 2 is the negation of 1. Any
    ''' other type matches.
    ''' </summary>
    Public Function DoBusStatesMatch(ByVal ttA1 As String, ByVal ttD1 As String, ByVal tD1Type As Integer, ByVal ttD2 As String) As Boolean
        Dim tA1 As String
        Dim tD1 As String
        Dim tD2 As String

        ' Upper-casing makes the comparison case-insensitive: label "0x3f ack" against "0X3F" is
        ' compared as "0X3F" = "0X3F".
        tD1 = Trim(ttD1.ToUpper())
        tD2 = Trim(ttD2.ToUpper())
        tA1 = Trim(ttA1.ToUpper())

        ' Trim the incoming wave name to the shorter of the items to compare
        If tD1.Length < tA1.Length Then
            ' An empty tD1 cuts the label to "", so type 1 with no tD2 then matches every label.
            tA1 = Left(tA1, tD1.Length)
        End If

        ' Case 0 - equal (no compare)
        If tD1Type = 0 Then
            ' Type 0 accepts any label.
            Return True
        End If

        ' Case 1 - Begins With
        If tD1Type = 1 Then
            If tD2 = "" Then ' No high limit - just a match, not a range
                If tD1 = tA1 Then
                    Return True
                Else
                    Return False
                End If
            Else ' Range Compare
                ' A range compares text, not numbers, using VB string ordering under the project's
                ' Option Compare setting. Label "9" against range "10".."20": "10" <= "9" holds
                ' but "20" >= "9" does not, so there is no match.
                If (tD1 <= tA1) And (tD2 >= tA1) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If

        ' Case 2 - Does not match
        If tD1Type = 2 Then
            ' Type 2 returns the opposite result to type 1 for both the single-value and range
            ' forms.
            If tD2 = "" Then ' No high limit - just a match, not a range
                If Trim(tD1) <> Trim(tA1) Then
                    Return True
                Else
                    Return False
                End If
            Else ' Range Compare
                If (Trim(tD1) <= Trim(tA1)) And (Trim(tD2) >= Trim(tA1)) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If

        ' Any unrecognised tD1Type is treated as a match.
        Return True

    End Function

    ''' <summary>
    ''' Searches DecodeList(tWave, tOffset) for a label that overlaps tStartSample..tEndSample,
    ''' starting from a remembered cursor. With tFindFirst True the cursor is reset to 0, entries
    ''' are tested until one matches, and its index is saved. With tFindFirst False only the first
    ''' overlapping entry is tested, and a mismatch returns -1/-1. The early stop assumes the list
    ''' is in ascending start order.
    ''' </summary>
    Public Function GetNextBusMatch(ByVal tFindFirst As Boolean, ByVal tWave As Integer, ByVal tOffset As Integer, ByVal tStartSample As Long, ByVal tEndSample As Long, ByVal tD1 As String, ByVal tD1Type As Integer, ByVal tD2 As String) As Range
        ' Static, so the cursor persists across calls and is shared by every wave and decode line;
        ' it changes only when tFindFirst is True.
        Static DecodeNext As Long
        Dim Modified As String
        Dim TotalItems As Integer
        Dim X As Integer
        Dim Range As Range

        ' Set up the range to be returned
        Range = New Range()
        ' -1 in both fields means no label was accepted.
        Range.StartSample = -1
        Range.EndSample = -1

        ' Figure the total number of bus decodes for this wave and line in the decodelist
        TotalItems = DecodeList(tWave, tOffset).Count

        ' Find the correct offset.
        X = tOffset

        ' If this is the first find in a series of finds, set the next entry to 0. Else use the next entry to search.
        If tFindFirst = True Then
            ' A first find rescans from the start of the list.
            DecodeNext = 0
        End If

        ' For every entry in the DecodeList waveform and decode line
        For tIndex As Long = DecodeNext To TotalItems - 1
            ' Skip to the first entry that is after the start sample
            If DecodeList(tWave, X)(tIndex).EndSample <= tStartSample Then
                ' Entries ending at or before the window start are passed over, which also skips
                ' an entry saved at the cursor once the window has moved past it.
                Continue For
            End If

            ' If we pass the end sample, don't do any more
            If DecodeList(tWave, X)(tIndex).StartSample >= tEndSample Then
                ' Entries are assumed to be in start order, so the first one beginning at or after
                ' the window end stops the search.
                Exit For
            End If

            ' Get the label of this decode entry
            Modified = DecodeList(tWave, X)(tIndex).Label

            ' Check to see if the label matches our requirements
            If DoBusStatesMatch(Modified, tD1, tD1Type, tD2) Then
                ' The matched label's own span is returned, which may reach outside the window.
                Range.StartSample = DecodeList(tWave, X)(tIndex).StartSample
                Range.EndSample = DecodeList(tWave, X)(tIndex).EndSample
                If tFindFirst = True Then ' Save the current index as the start point for the next find.
                    ' The cursor is saved on the matched entry itself rather than the next one, so
                    ' a later call tests it again unless the skip above excludes it.
                    DecodeNext = tIndex
                    ' Raises FirstFoundRangeEnd to the end of the matched label, so DecodeSearch's
                    ' advance does not fall inside it.
                    If FirstFoundRangeEnd < Range.EndSample Then
                        FirstFoundRangeEnd = Range.EndSample
                    End If
                End If
                Return Range
            Else
                ' A follow-up search accepts or rejects only the first overlapping label.
                If tFindFirst = False Then
                    Return Range
                End If
            End If
        Next
        ' Reached when no entry overlapped the window or none matched in a first find.
        Return Range

    End Function

    ''' <summary>
    ''' Holds the last accepted value and only takes a new one when it differs by more than 1. From
    ''' 100, inputs 101 and 99 both return 100, 102 returns 102, and from there 100 returns 102.
    ''' </summary>
    Public Function FilteredSample(ByVal tSample As Integer) As Integer
        ' Static and shared by every caller and channel, so a value left by one scan affects the
        ' first results of the next.
        Static LastVal As Integer = 0

        ' If the new sample is more than 1 below the last, use the new sample
        If tSample < LastVal - 1 Then
            ' A drop of two or more counts is accepted at once.
            LastVal = tSample
        End If

        ' If the new sample is more than 1 above the last, use the new sample
        If tSample > LastVal + 1 Then
            ' A rise of two or more counts is accepted at once.
            LastVal = tSample
        End If

        Return LastVal
    End Function

    ''' <summary>
    ''' Finds the first run of samples in tStartSample..tEndSample + 1 whose filtered analog value
    ''' lies in the band between the counts for tVTo and tVfrom (tType 0), or outside it (any other
    ''' tType). Unlike GetNextDigitalStatesMatch, the returned end is the first sample that fails,
    ''' not the one before it. The same one-sample back-extension and the tEndSample + 1 fallback
    ''' apply.
    ''' </summary>
    Public Function GetNextAnalogMatch(ByVal tStartSample As Integer, ByVal tEndSample As Integer, ByVal tChannel As Integer, ByVal tVfrom As Single, ByVal tVTo As Single, ByVal tType As Integer) As Range
        Dim thissample As Integer
        Dim lastsample As Integer
        Dim LowLimit As Single
        Dim HighLimit As Single
        Dim FoundNewState As Boolean
        Dim Bytemask As Integer
        Dim FoundFirst As Boolean
        Dim Index As Integer
        Dim Range As Range

        Range = New Range()
        Range.StartSample = -1
        Range.EndSample = -1

        FoundFirst = False

        ' Same channel-to-byte mapping as DoAnalogEdgesExist: 0 uses bits 16-23, others bits
        ' 24-31.
        If tChannel = 0 Then
            Bytemask = 16
        Else
            Bytemask = 24
        End If


        ' Both voltages are converted to counts once, before the scan.
        LowLimit = CountGivenVolts(tVfrom, tChannel + 1)
        HighLimit = CountGivenVolts(tVTo, tChannel + 1)

        For thissample = tStartSample To tEndSample + 1
            ' Every sample passes through FilteredSample, so changes of a single count are held
            ' off.
            lastsample = FilteredSample(((SampleData(thissample) >> Bytemask) And 255))
            ' Values below 4 are replaced by walking back through earlier samples until a value of
            ' at least 4 is found, or sample 0 is reached.
            For Index = thissample To 0 Step -1
                If lastsample >= 4 Then
                    Exit For
                End If
                lastsample = FilteredSample(((SampleData(Index) >> Bytemask) And 255))

            Next

            ' Check to see if our new value matches what we want
            FoundNewState = False
            ' Matches when HighLimit <= value <= LowLimit, that is, when the value lies between
            ' the count for tVTo and the count for tVfrom.
            If tType = 0 Then
                If (HighLimit <= lastsample) And (lastsample <= LowLimit) Then ' If we find states that match, set flag true
                    FoundNewState = True
                Else
                    FoundNewState = False
                End If
            Else
                ' The opposite of the band test above: the value is below HighLimit or above
                ' LowLimit.
                If (HighLimit > lastsample) Or (lastsample > LowLimit) Then ' If we find states that match, set flag true
                    FoundNewState = True
                Else
                    FoundNewState = False
                End If
            End If

            ' If the states all match...
            If FoundNewState = True Then
                If Range.StartSample < 0 Then
                    Range.StartSample = thissample
                End If
                If FirstFoundRangeEnd < thissample Then
                    FirstFoundRangeEnd = thissample
                End If
                FoundFirst = True
            Else
                If Range.StartSample >= 0 Then  ' End of range!
                    ' The range closes on the first sample that fails the test.
                    Range.EndSample = thissample

                    Exit For
                End If
            End If
        Next

        ' Either set the start sample or find the last state we're searching for
        If Range.StartSample < 0 Then
            Return Range
        End If
        ' The sample before the run gets the same band test, and it can only pass when the run
        ' starts at tStartSample.
        Dim LastMatchStart As Long = Range.StartSample - 1
        ' Check to see if our new value matches what we want
        lastsample = FilteredSample(((SampleData(LastMatchStart) >> Bytemask) And 255))
        FoundNewState = False
        If tType = 0 Then
            If (HighLimit <= lastsample) And (lastsample <= LowLimit) Then ' If we find states that match, set flag true
                FoundNewState = True
            Else
                FoundNewState = False
            End If
        Else
            If (HighLimit > lastsample) Or (lastsample > LowLimit) Then ' If we find states that match, set flag true
                FoundNewState = True
            Else
                FoundNewState = False
            End If
        End If

        ' If the states all match...
        If FoundNewState = True Then
            Range.StartSample = LastMatchStart
        End If
        ' A run still matching at the end of the scan closes at tEndSample + 1.
        If Range.StartSample >= 0 And Range.EndSample < 0 Then
            Range.EndSample = tEndSample + 1
        End If

        Return Range
    End Function


    ''' <summary>
    ''' Runs the search for one waveline as repeated passes over the capture. Each pass evaluates
    ''' search functions 0 to 31 in order, each with a window from GetStartAndEndSamples measured
    ''' from SampleAtEndOfLastEvent, then narrows the window through the enabled stages: digital or
    ''' analog edge, bus label, digital state range and analog range. A failing stage clears the
    ''' match and ends the pass. A surviving match is appended as a record through WriteEntry, and
    ''' the next pass starts after the earliest edge or range end recorded. The search ends when a
    ''' function's window starts at or after the last sample, and any exception ends it silently.
    ''' </summary>
    Public Sub DecodeSearch(ByVal Wave As Integer, ByVal OutFilename As String, ByVal NumberOfSamples As Long, ByVal RateIndex As Integer, ByVal Parameters As String)
        Dim PreviousMatchStart As Long
        Dim MatchCount As Integer
        Dim SampleFrequency As Double

        Dim id As Integer
        Dim DigitalEvent As Range
        Dim AnalogEdge As Range

        Dim UsingRange As Boolean
        Dim tRange As Range
        Dim Index As Integer
        Dim CannotFindIt As Boolean
        Dim AnalogRange As Range
        Dim BusRange As Range
        Dim CurrentPositionInFile As Long

        ' -1 never equals a real match start, so the first match is always written.
        PreviousMatchStart = -1

        ' Get the number of samples per second
        SampleFrequency = GetSampleRate(RateIndex)

        Dim FsOut As FileStream
        Dim BwOut As BinaryWriter
        Dim OpenForBusiness As Boolean
        Try
            ' Append mode keeps existing records; DecodeSearchThread deletes the file first so
            ' each search starts empty.
            FsOut = New FileStream(OutFilename, FileMode.Append, FileAccess.Write)
            BwOut = New BinaryWriter(FsOut)

            OpenForBusiness = True

            ' Each search starts from sample 0 with the match count at zero, and ProcessBus shows
            ' that count while the search runs.
            SampleAtEndOfLastEvent = 0
            Matches = 0
            Do While OpenForBusiness = True
                ' Per-pass reset: -1 marks the match and both advance markers as not yet found,
                ' and FoundIt lets the edge helpers set FirstFoundEdge afresh.
                MatchStartSample = -1
                MatchEndSample = -1
                FirstFoundRangeEnd = -1
                FirstFoundEdge = -1
                FoundIt = False

                ' Becomes search function 0's match start and serves as the start of the record
                ' written for this pass.
                CurrentPositionInFile = -1
                For Index = 0 To 31
                    ' Stays False for a function with no stage enabled, and that function then
                    ' leaves the match and SampleAtEndOfLastEvent untouched.
                    UsingRange = False
                    ' Get the sample window in which this search function is evaluated.
                    GetStartAndEndSamples(SampleFrequency, _
                                          Not SavedVariable.Search_EnabledTimeRnage(Wave, Index), _
                                          SavedVariable.Search_TimeFrom(Wave, Index), _
                                          SavedVariable.Search_TimeFromUnits(Wave, Index), _
                                          SavedVariable.Search_TimeTo(Wave, Index), _
                                          SavedVariable.Search_TimeToUnits(Wave, Index), _
                                          SavedVariable.Search_BetweenOrigin(Wave, Index), _
                                          SampleAtEndOfLastEvent, SavedVariable.ActualNumberOfSamples)

                    ' Only search for things if the start sample is before the end of the file...
                    If SearchStartSample < SavedVariable.ActualNumberOfSamples - 1 Then

                        ' id records the edge mode for the later stages: 0 no edge stage, 1 an
                        ' edge was used, 2 an edge whose happens-count setting is 0. The bus and
                        ' range stages use it to decide how their span must relate to the edge.
                        id = 0
                        AnalogEdge = Nothing
                        DigitalEvent = Nothing
                        ' Do we use Digital edge?
                        If SavedVariable.Search_EnabledDigitalEdge(Wave, Index) Then
                            ' The edge is searched for in the function's whole window; its span
                            ' then narrows the window for the following stages.
                            id = 1
                            UsingRange = True

                            ' Get the first instance of the edge start for this signal
                            DigitalEvent = DoDigitalEdgesExist(SearchStartSample, SearchEndSample, SavedVariable.Search_DigitalSignalName(Wave, Index), SavedVariable.Search_DigitalEdgeHappens(Wave, Index), SavedVariable.Search_DigitalEdge(Wave, Index))
                        End If

                        ' Do we use Analog edge?
                        If SavedVariable.Search_EnabledAnalogEdge(Wave, Index) Then
                            ' When both edge types are enabled, both searches run over the same
                            ' window, and the earlier result is chosen below.
                            id = 1
                            UsingRange = True

                            ' Get the first instance of the edge start for this signal
                            AnalogEdge = DoAnalogEdgesExist(SearchStartSample, SearchEndSample, SavedVariable.Search_AnalogSignalNameEdge(Wave, Index), SavedVariable.Search_AnalogEdgeHappens(Wave, Index), SavedVariable.Search_AnalogEdge(Wave, Index), SavedVariable.Search_VoltageThreshold(Wave, Index))
                        End If

                        ' If both are enabled, then see which one comes first and use that edge as the match instance
                        If SavedVariable.Search_EnabledDigitalEdge(Wave, Index) And SavedVariable.Search_EnabledAnalogEdge(Wave, Index) Then
                            ' A start of -1 compares as earlier, so if the digital edge was not
                            ' found while the analog one was, the digital branch is taken and the
                            ' pass fails.
                            If DigitalEvent.StartSample < AnalogEdge.StartSample Then ' If the digital edge is earlier, then set the search range to be the digital edge
                                If DigitalEvent.StartSample >= 0 Then
                                    ' The window shrinks to the edge span, so the following stages
                                    ' only look inside it.
                                    SearchStartSample = DigitalEvent.StartSample
                                    SearchEndSample = DigitalEvent.EndSample
                                    MatchStartSample = SearchStartSample
                                    MatchEndSample = SearchEndSample
                                Else
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    ' Leaves the function loop with no match, skipping the
                                    ' remaining functions; the advance at the end of the pass
                                    ' still runs.
                                    Exit For
                                End If
                                If SavedVariable.Search_EnabledDigitalEdge(Wave, Index) And SavedVariable.Search_DigitalEdgeHappens(Wave, Index) = 0 Then ' If the operator is "does not happen"
                                    ' A happens-count of 0 switches the later range stages to
                                    ' requiring their span to lie inside the edge span.
                                    id = 2
                                End If
                            Else
                                If AnalogEdge.StartSample >= 0 Then
                                    SearchStartSample = AnalogEdge.StartSample
                                    SearchEndSample = AnalogEdge.EndSample
                                    MatchStartSample = SearchStartSample
                                    MatchEndSample = SearchEndSample

                                Else
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    Exit For

                                End If
                                If SavedVariable.Search_EnabledAnalogEdge(Wave, Index) And SavedVariable.Search_AnalogEdgeHappens(Wave, Index) = 0 Then ' If the operator is "does not happen"
                                    id = 2
                                End If
                            End If
                        Else  ' If only one kind of edge is enabled, set the search range to be where one of them happens
                            ' With only one edge type enabled, that edge alone sets the window and
                            ' the match.
                            If SavedVariable.Search_EnabledDigitalEdge(Wave, Index) Then
                                If DigitalEvent.StartSample >= 0 Then
                                    SearchStartSample = DigitalEvent.StartSample
                                    SearchEndSample = DigitalEvent.EndSample
                                    MatchStartSample = SearchStartSample
                                    MatchEndSample = SearchEndSample
                                Else
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    Exit For
                                End If
                                If SavedVariable.Search_EnabledDigitalEdge(Wave, Index) And SavedVariable.Search_DigitalEdgeHappens(Wave, Index) = 0 Then ' If the operator is "does not happen"
                                    id = 2
                                End If

                            Else
                                If SavedVariable.Search_EnabledAnalogEdge(Wave, Index) Then
                                    If AnalogEdge.StartSample >= 0 Then
                                        SearchStartSample = AnalogEdge.StartSample
                                        SearchEndSample = AnalogEdge.EndSample
                                        MatchStartSample = SearchStartSample
                                        MatchEndSample = SearchEndSample
                                    Else
                                        MatchStartSample = -1
                                        MatchEndSample = -1
                                        Exit For
                                    End If
                                    If SavedVariable.Search_EnabledAnalogEdge(Wave, Index) And SavedVariable.Search_AnalogEdgeHappens(Wave, Index) = 0 Then ' If the operator is "does not happen"
                                        id = 2
                                    End If
                                End If
                            End If
                        End If

                        ' Do Bus Search
                        If SavedVariable.Search_EnabledBus(Wave, Index) Then
                            ' The bus stage needs a non-negative bus selector; a negative one
                            ' leaves the match unchanged.
                            UsingRange = True

                            ' If search bus name is >= 0, then get next bus match
                            If SavedVariable.Search_BusName(Wave, Index) >= 0 Then
                                ' Only search function 0 starts a fresh bus search; later
                                ' functions test just the first label overlapping their already
                                ' narrowed window.
                                If Index = 0 Then
                                    CannotFindIt = True
                                Else
                                    CannotFindIt = False
                                End If

                                BusRange = GetNextBusMatch(CannotFindIt, SavedVariable.Search_BusName(Wave, Index) And 63, SavedVariable.Search_BusName(Wave, Index) >> 6, SearchStartSample, SearchEndSample, SavedVariable.Search_Data1(Wave, Index), SavedVariable.Search_NotData1(Wave, Index), SavedVariable.Search_Data2(Wave, Index))

                                ' If we found a match...
                                If BusRange.StartSample >= 0 Then
                                    ' If this is Search function 0, store the Firstfoundrangeend to be the end of this range item
                                    If MatchStartSample < 0 Then
                                        ' When this stage sets the first match of the pass, the
                                        ' next pass is set to start one sample after the label's
                                        ' end.
                                        FirstFoundRangeEnd = BusRange.EndSample + 1

                                    Else
                                        ' If edge testing then make sure that the range covers the match edge
                                        If id = 0 Then
                                            ' With no edge, the label must lie inside the current
                                            ' window, and the advance point is not allowed to pass
                                            ' the label's end.
                                            If FirstFoundRangeEnd > BusRange.EndSample Then
                                                FirstFoundRangeEnd = BusRange.EndSample + 1
                                            End If
                                            If BusRange.StartSample < SearchStartSample Or BusRange.EndSample > SearchEndSample Then
                                                MatchStartSample = -1
                                                MatchEndSample = -1
                                                Exit For

                                            End If
                                        Else
                                            ' With an edge, the label must cover the whole edge
                                            ' span or the pass fails.
                                            If BusRange.StartSample <= SearchStartSample And BusRange.EndSample >= SearchEndSample Then
                                            Else
                                                MatchStartSample = -1
                                                MatchEndSample = -1
                                                Exit For
                                            End If
                                        End If

                                    End If
                                    ' The start only moves forward, while the end becomes the
                                    ' label's end, which can be later than the previous window.
                                    If SearchStartSample < BusRange.StartSample Then
                                        SearchStartSample = BusRange.StartSample
                                    End If
                                    ' The label's span becomes both the new window and the current
                                    ' match.
                                    SearchEndSample = BusRange.EndSample
                                    MatchStartSample = SearchStartSample
                                    MatchEndSample = SearchEndSample


                                Else
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    Exit For
                                End If

                            End If
                        End If

                        ' Do digital range
                        If SavedVariable.Search_EnabledDigitalRange(Wave, Index) Then
                            UsingRange = True
                            ' A zero channel mask skips this stage without changing the match.
                            If SavedVariable.Search_DigitalStatesFromMask(Wave, Index) <> 0 Then
                                tRange = GetNextDigitalStatesMatch(SearchStartSample, SearchEndSample, SavedVariable.Search_DigitalStatesFrom(Wave, Index), SavedVariable.Search_DigitalStatesTo(Wave, Index), SavedVariable.Search_DigitalStatesFromMask(Wave, Index), SavedVariable.Search_DigitalStatesToMask(Wave, Index), SavedVariable.Search_DigitalStateCompare(Wave, Index))
                                If tRange.StartSample >= 0 Then
                                    ' If this is Search function 0, store the Firstfoundrangeend to be the end of this range item
                                    If MatchStartSample < 0 Then
                                        ' As in the bus stage, a first match sets the next pass to
                                        ' start one sample after this range.
                                        FirstFoundRangeEnd = tRange.EndSample + 1

                                    Else
                                        ' If edge testing then make sure that the start of the range was after the start of the match range
                                        ' and that the end of the range was after the end of the match edge
                                        If id = 1 Then
                                            ' Edge mode 1: the state range must cover the whole
                                            ' edge span.
                                            If tRange.StartSample <= SearchStartSample And tRange.EndSample >= SearchEndSample Then
                                            Else
                                                MatchStartSample = -1
                                                MatchEndSample = -1
                                                Exit For

                                            End If
                                        ElseIf id = 2 Then
                                            ' Edge mode 2: the state range must lie inside the
                                            ' edge span, and the advance point is not allowed to
                                            ' pass the range's end.
                                            If FirstFoundRangeEnd > tRange.EndSample Then
                                                FirstFoundRangeEnd = tRange.EndSample + 1
                                            End If
                                            If tRange.StartSample >= SearchStartSample And tRange.EndSample <= SearchEndSample Then
                                            Else
                                                ' Range is outside the bounds of the edge test.
                                                MatchStartSample = -1
                                                MatchEndSample = -1
                                                Exit For
                                            End If
                                        Else
                                            ' With no edge, the range is accepted and only the
                                            ' advance point is limited.
                                            If FirstFoundRangeEnd > tRange.EndSample Then
                                                FirstFoundRangeEnd = tRange.EndSample + 1
                                            End If

                                        End If

                                    End If
                                    ' The state range replaces the window and the match, even if
                                    ' it extends past the previous window.
                                    SearchStartSample = tRange.StartSample
                                    SearchEndSample = tRange.EndSample
                                    MatchStartSample = SearchStartSample
                                    MatchEndSample = SearchEndSample

                                Else
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    Exit For
                                End If
                            End If
                        End If

                        ' Do analog range
                        If SavedVariable.Search_EnabledAnalogRange(Wave, Index) Then
                            ' The analog range stage runs whenever it is enabled; it has no mask
                            ' check.
                            UsingRange = True
                            AnalogRange = GetNextAnalogMatch(SearchStartSample, SearchEndSample, SavedVariable.Search_AnalogSignalNameRange(Wave, Index), SavedVariable.Search_VoltageFrom(Wave, Index), SavedVariable.Search_VoltageTo(Wave, Index), SavedVariable.Search_AnalogCompare(Wave, Index))
                            If AnalogRange.StartSample >= 0 Then
                                ' If this is Search function 0, store the Firstfoundrangeend to be the end of this range item
                                If MatchStartSample < 0 Then
                                    FirstFoundRangeEnd = AnalogRange.EndSample + 1

                                Else
                                    ' If edge testing then make sure that the start of the range was after the start of the match range
                                    ' and that the end of the range was after the end of the match edge
                                    If id = 1 Then
                                        ' The same edge-mode rules as the digital state range:
                                        ' cover the edge for mode 1, lie inside it for mode 2.
                                        If AnalogRange.StartSample <= SearchStartSample And AnalogRange.EndSample >= SearchEndSample Then
                                        Else
                                            MatchStartSample = -1
                                            MatchEndSample = -1
                                            Exit For

                                        End If
                                    ElseIf id = 2 Then
                                        If FirstFoundRangeEnd > AnalogRange.EndSample Then
                                            FirstFoundRangeEnd = AnalogRange.EndSample + 1
                                        End If
                                        ' Mode 2 fails the pass when the analog range reaches
                                        ' outside the edge span.
                                        If AnalogRange.StartSample >= SearchStartSample And AnalogRange.EndSample <= SearchEndSample Then
                                        Else
                                            MatchStartSample = -1
                                            MatchEndSample = -1
                                            Exit For
                                        End If
                                    Else
                                        If FirstFoundRangeEnd > AnalogRange.EndSample Then
                                            FirstFoundRangeEnd = AnalogRange.EndSample + 1
                                        End If
                                    End If

                                End If
                                SearchStartSample = AnalogRange.StartSample
                                SearchEndSample = AnalogRange.EndSample
                                MatchStartSample = SearchStartSample
                                MatchEndSample = SearchEndSample
                            Else
                                MatchStartSample = -1
                                MatchEndSample = -1
                                Exit For

                            End If

                        End If


                        ' Only functions that ran at least one stage are checked for width and can
                        ' move the event point.
                        If UsingRange = True Then

                            ' At this point all of the tests have been done and the Match start/end are set based on the last thing tested.
                            If MatchStartSample >= 0 Then

                                ' The width limits come from this function's time settings. With a
                                ' minimum of 100 and a maximum of 2000 samples, a match of
                                ' 5000..5050 (width 50) fails the pass; an accepted match becomes
                                ' SampleAtEndOfLastEvent, so the next function's window is
                                ' measured from its end.
                                Dim tWidth As Long = MatchEndSample - MatchStartSample

                                ' An out-of-range width discards the match and ends the pass.
                                If (tWidth > SearchSampleMaxWidth) Or (tWidth < SearchSampleMinWidth) Then
                                    MatchStartSample = -1
                                    MatchEndSample = -1
                                    Exit For
                                End If

                                ' Save the end sample as the end sample of the last valid item
                                SampleAtEndOfLastEvent = MatchEndSample

                            End If
                            ' If this is the first item in the file (index=0) then save the MatchStartTime
                            ' as the starttime to use if this is a PP item
                            If Index = 0 Then
                                ' The record written for this pass runs from search function 0's
                                ' match start to the last function's match end.
                                CurrentPositionInFile = MatchStartSample
                            End If
                        End If
                    Else
                        GoTo AllDone
                    End If

                Next Index

                ' A match that survives all 32 functions is a hit for this pass.
                If MatchStartSample >= 0 Then

                    ' A pass that finds the same start as the previous hit writes nothing, so one
                    ' event is not recorded twice.
                    If MatchStartSample <> PreviousMatchStart Then
                        ' The range detected was not previously noted. If new range is a single point, increment it by 3 to view before and after the point.
                        If MatchStartSample = MatchEndSample Then
                            ' A single-sample match is widened to four samples so that it shows as
                            ' a visible span.
                            MatchEndSample = MatchEndSample + 3
                        End If

                        ' Log and mark up the found event 
                        MatchCount = MatchCount + 1

                        ' The label is the hit number, and Str gives it a leading space, so hit 3
                        ' is stored as " 3".
                        WriteEntry(BwOut, CurrentPositionInFile, MatchEndSample, Str(MatchCount))
                        ' Published for ProcessBus, which shows it while the search thread runs.
                        Matches = MatchCount
                    End If
                    ' Updated for every hit, written or not, so consecutive passes with the same
                    ' start are written once.
                    PreviousMatchStart = MatchStartSample
                End If

                ' Markers still at -1 mean nothing was found, and they are set to NumberOfSamples,
                ' the capture's last index.
                If FirstFoundEdge < 0 Then
                    FirstFoundEdge = NumberOfSamples
                End If

                If FirstFoundRangeEnd < 0 Then
                    FirstFoundRangeEnd = NumberOfSamples
                End If

                ' The next pass starts at the earlier of the edge sample + 1 and the range end.
                ' For example, an edge at 1200 and a range end at 1500 give 1201. When neither was
                ' found, both equal NumberOfSamples, the else branch takes it, and the next pass's
                ' window start reaches the last sample, so the search ends.
                If FirstFoundEdge < FirstFoundRangeEnd Then
                    SampleAtEndOfLastEvent = FirstFoundEdge + 1
                Else
                    SampleAtEndOfLastEvent = FirstFoundRangeEnd
                End If


            Loop

' Reached from the window-start test inside the function loop; only this path closes the output
' file.
AllDone:
            FsOut.Close()

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Appends one result record in the format ReadDecodeFileIntoList reads: Int64 start, Int64
    ''' end, UInt32 count, then the text as single bytes followed by a zero byte. For " 3" the count
    ''' is 3 and the bytes are the space, the digit and 0. Any exception is swallowed, so a failure
    ''' partway leaves the bytes already written in the stream.
    ''' </summary>
    Public Sub WriteEntry(ByRef BW As BinaryWriter, StartSample As Long, EndSample As Long, ByRef TextString As String)
        Dim newLength As UInt32
        Dim j As Integer

        Try
            ' Long parameters make both positions 8-byte fields.
            BW.Write(StartSample)
            BW.Write(EndSample)
            ' The count includes the terminating zero, so an empty string writes count 1 and a
            ' single zero byte, which the reader still adds as an element.
            newLength = CUInt(TextString.Length + 1)
            BW.Write(newLength)
            ' Each character is written as its code-page value in one byte.
            For j = 0 To newLength - 2
                BW.Write(CByte(Asc(TextString(j))))
            Next
            ' The terminator is written after the text, as the count above expects.
            BW.Write(CByte(0))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same layout as WriteEntry, except that the start and end are UInt32 and take 4 bytes each,
    ''' so its records do not match the Int64 header that ReadDecodeFileIntoList reads.
    ''' </summary>
    Public Sub WriteEntryOld(ByRef BW As BinaryWriter, StartSample As UInt32, EndSample As UInt32, ByRef TextString As String)
        Dim newLength As UInt32
        Dim j As Integer

        Try
            ' UInt32 parameters make each position 4 bytes.
            BW.Write(StartSample)
            BW.Write(EndSample)
            newLength = CUInt(TextString.Length + 1)
            BW.Write(newLength)
            For j = 0 To newLength - 2
                BW.Write(CByte(Asc(TextString(j))))
            Next
            BW.Write(CByte(0))

        Catch ex As Exception

        End Try

    End Sub

End Module
