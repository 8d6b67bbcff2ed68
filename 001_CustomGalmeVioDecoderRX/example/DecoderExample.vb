''' <summary>
''' Runs the custom decoder the way the main program's DecodeCustomThread does, then prints the
''' entries of its output file as ReadDecodeFileIntoList reads them.
''' Usage: DecoderExample.exe SAMPLEFILE SAMPLERATE "PARAMETERS" [TRIGGER X1 X2]
''' SAMPLEFILE is the pod stand-in's capture file (one sample word per line, see
''' stubs/usbeerxste/usbeerxste.h); it is passed on through POD_SAMPLE_FILE.
''' </summary>
Module DecoderExample
    Function Main(ByVal Args() As String) As Integer
        If Args.Length < 3 Then
            Console.Error.WriteLine("usage: DecoderExample SAMPLEFILE SAMPLERATE ""PARAMETERS"" [TRIGGER X1 X2]")
            Return 2
        End If
        Environment.SetEnvironmentVariable("POD_SAMPLE_FILE", Path.GetFullPath(Args(0)))
        ' The host passes the last sample index; the capture has one sample per word line.
        Dim Count As Long = File.ReadAllLines(Args(0)).Count(Function(L) L.Trim() <> "" AndAlso Not L.Trim().StartsWith("#"))
        Dim OutFile As String = Path.GetTempFileName()
        File.Delete(OutFile)

        Dim DecodeObject As New CustomGalmeVioDecoderRX.CustomGalmeVioDecoderRX
        If Args.Length >= 6 Then
            DecodeObject.SetCaptureParameters(CLng(Args(3)), CLng(Args(4)), CLng(Args(5)))
        Else
            DecodeObject.SetCaptureParameters(0, 0, 0)
        End If
        DecodeObject.DecodeCustom(OutFile, Count - 1, CInt(Args(1)), Args(2))

        If Not File.Exists(OutFile) Then Return 1
        ' A decode that fails ends quietly but leaves its output open (and empty): nothing to print.
        If New FileInfo(OutFile).Length = 0 Then Return 0
        Using Reader As New BinaryReader(File.OpenRead(OutFile))
            While Reader.BaseStream.Position < Reader.BaseStream.Length
                Dim StartSample As Long = Reader.ReadInt64()
                Dim EndSample As Long = Reader.ReadInt64()
                Dim Text() As Byte = Reader.ReadBytes(CInt(Reader.ReadUInt32()))
                Console.WriteLine(StartSample & vbTab & EndSample & vbTab & System.Text.Encoding.ASCII.GetString(Text).TrimEnd(Chr(0)))
            End While
        End Using
        File.Delete(OutFile)
        Return 0
    End Function
End Module
