Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Decoder entry point for the capture software. It keeps the trigger and X1/X2 positions between
''' the two calls the host makes, and writes its results as binary entries through WriteEntry.
''' </summary>
Public Class CustomGalmeVioDecoderRX            'This class houses the main code for this decoder.
                                            'Rename the name and namespace of this class as appropriate.
    'Declared variables and API references for communication with the software
    'Do not change these declarations in user-developed custom decoders!
    <DllImport("usbeerxste.dll", EntryPoint:="?LoggedData@@YGJ_J@Z", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function SampleData(ByVal Index As Long) As Integer
    End Function
    ''' <summary>
    ''' Every caller passes direction 1 and treats a negative result as meaning no further edge on
    ''' the masked line, so each negative check below ends the scan.
    ''' </summary>
    <DllImport("usbeerxste.dll", EntryPoint:="?FindNextEdge@@YG_J_JKK@Z", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function FindNextEdge(ByVal start As Long, ByVal Mask As Integer, ByVal direction As Integer) As Long
    End Function
    Dim GTriggerSample As Long
    Dim GX1Sample As Long
    Dim GX2Sample As Long
    ''' <summary>
    ''' These values are used only by the HELLOWORLD branch. If this is never called they stay 0,
    ''' and those labels land at sample 0.
    ''' </summary>
    Public Sub SetCaptureParameters(ByVal TriggerSample As Long, ByVal X1Sample As Long, ByVal X2Sample As Long)
        'This sub is called after the capture is completed with the trigger point sample number as well as the X1 and X2 sample numbers
        'You can save these numbers and use them to set, for example, the time reference in your decoder output
        'Do not delete or modify this method unless you require the X1, X2 and trigger information in your custom decoder output.
        GTriggerSample = TriggerSample
        GX1Sample = X1Sample
        GX2Sample = X2Sample
    End Sub
    ''' <summary>
    ''' Parameters is a keyword followed by a space and a bit number, for example "RISE 3". The
    ''' first keyword found, in the order CHANGE, RISE, HELLOWORLD, NECIR, BIPHASE, picks the
    ''' branch. It can appear anywhere in the string and in any case. If the bit number is missing,
    ''' reading index 1 throws, the catch ends the decode silently, and the output is left as
    ''' written so far.
    ''' </summary>
    Public Sub DecodeCustom(ByVal OutFilename As String, ByVal NumberOfSamples As Long, ByVal SamplingRate As Integer, ByVal Parameters As String)
        'The actual code for the custom decoder is in this sub
        'Inputs are the output filename (actually a temporary file,) number of samples captured, the sampling rate, and any defined parameters.
        Dim CustomOutStream As FileStream = Nothing
        Try
            'Open the file for the output decode file
            CustomOutStream = New FileStream(OutFilename, FileMode.Append, FileAccess.Write)
            Dim CustomWriter As New BinaryWriter(CustomOutStream)

            Dim Sample As Long                      'Loop processing sample number
            Dim LastState As UInteger
            SampleData(0)

            If InStr(Parameters.ToUpper, "CHANGE", CompareMethod.Binary) <> 0 Then
                Dim CustomDecoderParams() As String = Parameters.Split(" ")
                Dim ParamNum As Double = Val(CustomDecoderParams(1))
                Dim Mask As Integer = 1 << ParamNum
                For Sample = 0 To NumberOfSamples - 1
                    Dim EdgeSample As Long
                    EdgeSample = FindNextEdge(Sample, Mask, 1)
                    ' Each label is a fixed 100 samples wide, whatever the sampling rate.
                    If EdgeSample >= 0 Then WriteEntry(CustomWriter, EdgeSample, EdgeSample + 100, "Changed! S:" & Sample & "N:" & EdgeSample)
                    If EdgeSample < 0 Then Exit For
                    ' The For step adds 1, so the next search starts at EdgeSample itself.
                    Sample = EdgeSample - 1
                Next
            ElseIf InStr(Parameters.ToUpper, "RISE", CompareMethod.Binary) <> 0 Then
                Dim CustomDecoderParams() As String = Parameters.Split(" ")
                Dim ParamNum As Double = Val(CustomDecoderParams(1))
                Dim Mask As Integer = 1 << ParamNum
                For Sample = 0 To NumberOfSamples - 1
                    Dim SampleState As UInteger = SampleData(Sample) And Mask
                    ' LastState starts at 0, so a line that is already high at sample 0 is
                    ' reported as a rise there.
                    If (SampleState <> LastState) And (LastState = 0) Then
                        'Rise
                        WriteEntry(CustomWriter, Sample, Sample + 100, "Rise!")
                    End If
                    LastState = SampleState
                Next
            ElseIf InStr(Parameters.ToUpper, "HELLOWORLD", CompareMethod.Binary) <> 0 Then
                ' <------- this clause sets the displayed text on-screen in the custom window.
                ' just for fun, I'll highlight the trigger, X1 and X2 if you set them in your demodscript.txt file
                WriteEntry(CustomWriter, 0, 100, "Hello World!")
                WriteEntry(CustomWriter, GTriggerSample, GTriggerSample + 100, "Trigger Is Here!")
                WriteEntry(CustomWriter, GX1Sample, GX1Sample + 100, "X1 Is Here!")
                WriteEntry(CustomWriter, GX2Sample, GX2Sample + 100, "X2 Is Here!")
            ElseIf InStr(Parameters.ToUpper, "NECIR", CompareMethod.Binary) <> 0 Then
                'Parms: data mask number (low number is lowest bit, bit 0 = LSB
                'data is sent LSBeeFirst I think, no need to do special processing.
                WriteEntry(CustomWriter, 0, 100, "NEC IR Decoder 3.0")
                Dim CustomDecoderParams() As String = Parameters.Split(" ")
                Dim ParamNum As Double = Val(CustomDecoderParams(1))
                Dim Mask As Integer = 1 << ParamNum
                Dim Mode As Integer = 1
                Dim DataByte As Integer = 0
                Dim DataBitCount As Integer = 0
                Dim LeadSample, RepeatSample, ByteStart As Long
                For Sample = 0 To NumberOfSamples - 1
                    ' 1 = Start Decode, 2 = In Byte Decodes
                    Dim SampleState As UInteger = SampleData(Sample) And Mask
                    If Mode = 1 Then
                        If (SampleState <> 0) Then
                            ' Found a Burst
                            RepeatSample = FindNextEdge(Sample, Mask, 1)
                            If (RepeatSample >= 0) Then
                                ' Intervals are converted to seconds. At 1,000,000 samples/s, 9000
                                ' samples gives 0.009, which falls inside the 8-10 ms lead window.
                                Dim DeltaT As Double = (RepeatSample - Sample) / SamplingRate
                                If (DeltaT >= 0.008) And (DeltaT <= 0.010) Then
                                    ' Found 9ms LEAD Burst
                                    LeadSample = FindNextEdge(RepeatSample, Mask, 1)
                                    If (LeadSample >= 0) Then
                                        DeltaT = (LeadSample - RepeatSample) / SamplingRate
                                        If (DeltaT >= 0.004) And (DeltaT <= 0.005) Then
                                            ' Found 4.5ms Gap After 9ms Burst, Now Decoding Data.
                                            WriteEntry(CustomWriter, Sample, LeadSample, "Lead Code")
                                            Mode = 2
                                            ' The gap is consumed, and the next data burst is
                                            ' looked for after this edge.
                                            Sample = LeadSample
                                            ByteStart = Sample
                                            DataBitCount = 0
                                            DataByte = 0
                                        ElseIf (DeltaT >= 0.002) And (DeltaT <= 0.003) Then
                                            LeadSample = FindNextEdge(LeadSample, Mask, 1)
                                            If LeadSample < 0 Then Exit For
                                            WriteEntry(CustomWriter, Sample, LeadSample, "Repeat")
                                            Sample = LeadSample
                                        Else
                                            Sample = LeadSample
                                        End If
                                    Else : Exit For
                                    End If
                                Else
                                    ' Not the Right Length, try another...
                                    Sample = RepeatSample
                                End If
                            Else : Exit For
                            End If
                        End If

                    ElseIf Mode = 2 Then
                        ' A full byte is written only when the next sample is processed in mode 2.
                        ' A byte completed on the last edge, or just before a timing failure, is
                        ' never output.
                        If DataBitCount = 8 Then
                            ' Hex gives no leading zero, so 5 is written as "5".
                            WriteEntry(CustomWriter, ByteStart, LeadSample, Hex(DataByte))
                            DataBitCount = 0
                            DataByte = 0
                        End If
                        If (SampleState <> 0) Then
                            ' Decoding Data Bits!
                            RepeatSample = FindNextEdge(Sample, Mask, 1)
                            If (RepeatSample >= 0) Then
                                Dim DeltaT As Double = (RepeatSample - Sample) / SamplingRate
                                ' A bit is a 0.5-0.7 ms burst followed by a gap: 0.4-0.6 ms is a 0
                                ' and 1-2 ms is a 1.
                                If (DeltaT >= 0.0005) And (DeltaT <= 0.0007) Then
                                    ' Found Burst
                                    LeadSample = FindNextEdge(RepeatSample, Mask, 1)
                                    If (LeadSample >= 0) Then
                                        DeltaT = (LeadSample - RepeatSample) / SamplingRate
                                        If (DeltaT >= 0.0004) And (DeltaT <= 0.0006) Then
                                            ' Found A ZERO - Shift Right
                                            DataByte = DataByte >> 1
                                            DataByte = DataByte And 127
                                            If DataBitCount = 0 Then ByteStart = Sample
                                            DataBitCount = DataBitCount + 1
                                            Sample = LeadSample
                                        ElseIf (DeltaT >= 0.001) And (DeltaT <= 0.002) Then
                                            ' Found A ONE
                                            DataByte = DataByte >> 1
                                            DataByte = DataByte Or 128
                                            If DataBitCount = 0 Then ByteStart = Sample
                                            DataBitCount = DataBitCount + 1
                                            Sample = LeadSample
                                        Else
                                            ' Exit because timing is messed up.
                                            Mode = 1
                                            ' A failed timing drops back to lead search. The
                                            ' partial count is only reset when the next lead code
                                            ' is found.
                                            Sample = LeadSample
                                        End If
                                    Else : Exit For
                                    End If
                                Else
                                    ' Not the Right Length, try another...
                                    Sample = RepeatSample
                                    Mode = 1
                                End If
                            Else
                                Exit For
                            End If
                        End If
                    End If
                Next
            ElseIf InStr(Parameters.ToUpper, "BIPHASE", CompareMethod.Binary) <> 0 Then
                ' Simple Manchester Code Decoder...
                Dim CustomDecoderParams() As String = Parameters.Split(" ")
                Dim ParamNum As Double = Val(CustomDecoderParams(1))
                Dim Mask As Integer = 1 << ParamNum
                Dim Mode As Integer = 1   ' 1 and 2 are valid modes:  1 = Scan for lead, 2= Decode data
                Dim Index As Integer = 0
                Dim BitCounter As Integer = 0

                Sample = 0
                Dim tBitEnd As Long
                Dim ByteStart As Long
                ' FindNextEdge returns a sample number, so this masks the position, not a line
                ' level.
                Dim Last As UInteger = FindNextEdge(Sample, Mask, 1) And Mask
                Dim tBit As Long
                Dim OneCount As Integer = 0
                Dim DC As Integer
                For Sample = Sample To NumberOfSamples - 1
                    If Mode = 1 Then
                        ' If we are in the scanning for lead mode
                        tBit = FindNextEdge(Sample, Mask, 1)
                        If tBit >= 0 Then
                            Dim DeltaT As Double = (tBit - Sample) / SamplingRate
                            ' A short interval is 4-11 us and a long one is 12-19 us. At
                            ' 24,000,000 samples/s, 10 us is 240 samples.
                            If (DeltaT >= 0.000004) And (DeltaT <= 0.000011) Then
                                'Found the Lead Code of 1 - Synchronize and decode the data
                                OneCount = OneCount + 1
                                tBitEnd = FindNextEdge(tBit, Mask, 1)
                                If tBitEnd < 0 Then Exit For
                                ' Short and long intervals both add to OneCount, but only a short
                                ' one can switch to decoding, and only once the count reaches
                                ' five. Any other interval resets the count.
                                If OneCount > 4 Then Mode = 2
                                ByteStart = Sample
                                ' Decoding starts with BitCounter at 1, so the first byte is
                                ' written after seven more bits.
                                BitCounter = 1
                                Index = 0
                                DC = 0
                                ' A short interval uses two edges (the pulse and its partner),
                                ' while a long one uses one.
                                Sample = tBitEnd
                            ElseIf (DeltaT >= 0.000012) And (DeltaT <= 0.000019) Then
                                ' Change To Two Long Ones
                                ' Here we are counting consecutive ones, but wait...
                                Sample = tBit
                                OneCount = OneCount + 1
                            Else
                                Sample = tBit
                                OneCount = 0
                            End If
                        Else : Exit For
                        End If
                    ElseIf Mode = 2 Then
                        ' If we are in decode data mode
                        If BitCounter = 8 Then
                            ' The byte label runs from the first bit to the current sample. Bits
                            ' arrive in bit 7 and shift right, as in NECIR.
                            WriteEntry(CustomWriter, ByteStart, Sample, Hex(Index))
                            BitCounter = 0
                            Index = 0
                        End If
                        tBit = FindNextEdge(Sample, Mask, 1)
                        If (tBit >= 0) Then
                            Dim DeltaT As Double = (tBit - Sample) / SamplingRate
                            If (DeltaT >= 0.000004) And (DeltaT <= 0.000011) Then
                                'Found the One
                                tBitEnd = FindNextEdge(tBit, Mask, 1)
                                If tBitEnd < 0 Then Exit For
                                'here we evaluate to see if this is a 1 or not.  If not, then we assume it is a 0...
                                'However, if last time was a 1, need to skip half a bit time down the road...
                                'Since these are 0's and 1's, where's the high order bit?
                                ' Is the data LSB or MSB first?  you decide.  I just chose most likely (I think)
                                'Do NOT shift the lead code!  (the first two repeating ones)
                                If DC <> 5 Then
                                    Index = Index >> 1
                                    Index = Index And 127
                                    If BitCounter = 0 Then ByteStart = Sample
                                    BitCounter = BitCounter + 1
                                End If
                                DC = 0
                                Sample = tBitEnd
                            ElseIf (DeltaT >= 0.000012) And (DeltaT <= 0.000019) Then
                                ' Found a Long One
                                ' Here we are counting consecutive ones, but wait...
                                DC = DC + 1
                                ' So I guess all I need to do here when I have two longs is to add to the current bit
                                ' count and append a 1 to the right of the data and shift left (or right, your choice)
                                Index = Index >> 1
                                Index = Index Or 128
                                If BitCounter = 0 Then ByteStart = Sample
                                BitCounter = BitCounter + 1
                                Sample = tBit
                            Else
                                Sample = tBit
                                ' An interval outside both windows ends byte decoding and goes
                                ' back to lead search.
                                Mode = 1
                                OneCount = 0
                            End If
                        Else : Exit For
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            'this exception block should have not errors under normal conditions
            'should only be entered if exception condition occurred or if the
            'output file could not be opened (e.g., file access conflict)
        Finally
            If CustomOutStream IsNot Nothing Then CustomOutStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Entry layout: start sample as Int64, end sample as Int64, a UInt32 length that counts the
    ''' terminator, one byte per character, then a 0 byte. "Rise!" writes length 6 followed by six
    ''' bytes. An exception inside leaves a partly written entry in the file.
    ''' </summary>
    Public Sub WriteEntry(ByRef BW As BinaryWriter, ByVal StartSample As Long, ByVal EndSample As Long, ByRef TextString As String)
        'Helper sub for writing custom decoder data to output file
        Try
            BW.Write(StartSample)           'write starting sample number to custom output file
            BW.Write(EndSample)             'write ending sample to custom output file
            'Write a string to the file... first write the length, then
            'the characters, and finally a null terminator
            Dim L As UInteger
            ' L is UInteger, so the length is always written as 4 bytes.
            L = TextString.Length + 1
            BW.Write(L)
            Dim I As Integer
            ' The upper bound L - 2 equals the last character index. The terminator is written
            ' separately below.
            For I = 0 To L - 2
                BW.Write(CByte(Asc(TextString.Chars(I))))
            Next
            BW.Write(CByte(0))
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
End Class
