' The decoder reads its capture through the pod library's stand-in, which takes the file from
' POD_SAMPLE_FILE; the tests share that variable, so they run one at a time in this collection.
<Collection("POD_SAMPLE_FILE")>
Public Class DecodeCustomTests
    Implements IDisposable

    Private ReadOnly TempFiles As New List(Of String)

    ' A capture of one line on Bit: it starts low and each run length toggles it.
    Private Shared Function Runs(ByVal Bit As Integer, ByVal ParamArray Lengths() As Integer) As Integer()
        Dim Samples As New List(Of Integer)
        For I As Integer = 0 To Lengths.Length - 1
            Samples.AddRange(Enumerable.Repeat((I Mod 2) << Bit, Lengths(I)))
        Next
        Return Samples.ToArray()
    End Function

    ' NEC bits, LSB first: a 12-sample burst, then a 10-sample gap for 0 or 30 for 1 (at 20,000/s).
    Private Shared Function NecByte(ByVal Value As Integer) As Integer()
        Return Enumerable.Range(0, 8).SelectMany(Function(I) {12, If((Value >> I And 1) = 1, 30, 10)}).ToArray()
    End Function

    ' Bi-phase bits as the decoder reads them (at 1,000,000/s): 1 is one 16-sample interval, 0 two of 8.
    Private Shared Function BiphaseBits(ByVal ParamArray Bits() As Integer) As Integer()
        Return Bits.SelectMany(Function(B) If(B = 1, {16}, {8, 8})).ToArray()
    End Function

    ' Does what the host does: a fresh output file, SetCaptureParameters, then DecodeCustom with the
    ' last sample index. Returns the entries as "start end label"; fails if the decode doesn't end.
    Private Function Decode(ByVal Samples() As Integer, ByVal Rate As Integer, ByVal Parameters As String,
                            Optional ByVal Trigger As Long = 0, Optional ByVal X1 As Long = 0, Optional ByVal X2 As Long = 0) As List(Of String)
        Dim SampleFile As String = Path.GetTempFileName()
        Dim OutFile As String = Path.GetTempFileName()
        TempFiles.AddRange({SampleFile, OutFile})
        File.WriteAllLines(SampleFile, {"# test capture"}.Concat(Samples.Select(Function(S) "0x" & Hex(S))))
        File.Delete(OutFile)
        Environment.SetEnvironmentVariable("POD_SAMPLE_FILE", SampleFile)

        Dim Decoder As New CustomGalmeVioDecoderRX.CustomGalmeVioDecoderRX
        Decoder.SetCaptureParameters(Trigger, X1, X2)
        Dim Run As Task = Task.Run(Sub() Decoder.DecodeCustom(OutFile, Samples.Length - 1, Rate, Parameters))
        Assert.True(Run.Wait(TimeSpan.FromSeconds(20)), "DecodeCustom did not end")

        Dim Entries As New List(Of String)
        ' A decode that fails early leaves its output empty.
        If New FileInfo(OutFile).Length = 0 Then Return Entries
        Using Reader As New BinaryReader(File.OpenRead(OutFile))
            While Reader.BaseStream.Position < Reader.BaseStream.Length
                Dim StartSample As Long = Reader.ReadInt64()
                Dim EndSample As Long = Reader.ReadInt64()
                Dim Text() As Byte = Reader.ReadBytes(CInt(Reader.ReadUInt32()))
                Assert.Equal(0, CInt(Text(Text.Length - 1)))
                Entries.Add(StartSample & " " & EndSample & " " & Text.Take(Text.Length - 1).Aggregate("", Function(S, C) S & Chr(C)))
            End While
        End Using
        Return Entries
    End Function

    <Fact>
    Public Sub ChangeReportsEachEdgeWithThePreviousOne()
        Assert.Equal({"2 102 Changed! S:0N:2", "5 105 Changed! S:2N:5"}, Decode({0, 0, 1, 1, 3, 0, 0}, 1000000, "CHANGE 0"))
    End Sub

    <Fact>
    Public Sub RiseReportsEachRiseAndALineHighAtTheStart()
        Assert.Equal({"0 100 Rise!", "3 103 Rise!"}, Decode({1, 1, 0, 1, 0}, 1000000, "RISE 0"))
    End Sub

    <Fact>
    Public Sub HelloWorldLabelsTriggerAndCursorsSetBeforeTheDecode()
        Assert.Equal({"0 100 Hello World!", "3 103 Trigger Is Here!", "4 104 X1 Is Here!", "5 105 X2 Is Here!"},
                     Decode({0, 0}, 1000000, "HELLOWORLD", 3, 4, 5))
    End Sub

    <Fact>
    Public Sub NecIrDecodesLeadCodeBytesAndRepeat()
        Dim Capture = Runs(0, {20, 180, 90}.Concat(NecByte(&HA5)).Concat({12, 400, 180, 50, 12, 40}).ToArray())
        Assert.Equal({"0 100 NEC IR Decoder 3.0", "20 290 Lead Code", "291 546 A5", "959 1200 Repeat"}, Decode(Capture, 20000, "NECIR 0"))
    End Sub

    <Fact>
    Public Sub BiphaseDecodesBytesAfterFiveShortLeadIntervals()
        Dim Capture = Runs(0, {20, 8, 8, 8, 8, 8, 8, 8, 8, 8, 8}.Concat(BiphaseBits(1, 0, 1, 1, 0, 0, 1)).Concat(BiphaseBits(1, 0, 1, 0, 0, 1, 0, 1)).Concat({50}).ToArray())
        Assert.Equal({"85 213 9A", "213 341 A5"}, Decode(Capture, 1000000, "BIPHASE 0"))
    End Sub

    <Fact>
    Public Sub KeywordIsFoundInAnyCaseInOrderAndTheSecondWordIsTheBit()
        ' Bit 1 rises at sample 2 and falls at 4; bit 0 changes elsewhere.
        Dim Capture = {0, 1, 3, 2, 0, 1}
        Assert.Equal({"2 102 Changed! S:0N:2", "4 104 Changed! S:2N:4"}, Decode(Capture, 1000000, "change 1"))
        Assert.Equal({"2 102 Rise!"}, Decode(Capture, 1000000, "Rise 1 helloworld"))
        ' CHANGE comes before RISE, and the bit is read from the second word only ("RISE" gives 0).
        Assert.Equal({"1 101 Changed! S:0N:1", "3 103 Changed! S:1N:3", "5 105 Changed! S:3N:5"}, Decode(Capture, 1000000, "x RISE CHANGE 1"))
    End Sub

    <Fact>
    Public Sub MissingBitNumberEndsTheDecodeQuietly()
        Assert.Empty(Decode({0, 1, 0}, 1000000, "RISE"))
        ' The output is closed, so the host can open it alone and delete it before the next decode.
        Using New FileStream(TempFiles.Last(), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    ' Each of these searches used to take a missing edge (-1) as sample -1 and scan again from 0 for ever.
    <Fact>
    Public Sub SearchWithNoEdgeLeftEndsTheDecode()
        ' NECIR: the repeat burst runs to the end of the capture.
        Assert.Equal({"0 100 NEC IR Decoder 3.0", "20 290 Lead Code", "291 546 A5"},
                     Decode(Runs(0, {20, 180, 90}.Concat(NecByte(&HA5)).Concat({12, 400, 180, 50, 40}).ToArray()), 20000, "NECIR 0"))
        ' BIPHASE: a short lead interval, then a short data interval, with no partner edge.
        Assert.Empty(Decode(Runs(0, 20, 8, 8, 8, 8, 8, 8, 8, 8, 8, 40), 1000000, "BIPHASE 0"))
        Assert.Equal({"85 213 9A"}, Decode(Runs(0, {20, 8, 8, 8, 8, 8, 8, 8, 8, 8, 8}.Concat(BiphaseBits(1, 0, 1, 1, 0, 0, 1)).Concat({8, 40}).ToArray()), 1000000, "BIPHASE 0"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each F As String In TempFiles
            If File.Exists(F) Then File.Delete(F)
        Next
    End Sub
End Class
