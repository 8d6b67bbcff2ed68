' Converts sample positions from captures into times, time strings and frequencies, using the
' shared SavedVariable settings: the sample rate, the trigger and cursor positions, the timeline
' mode and the time scale. It also stores calibration values in the device EEPROM as fixed-point
' bytes and reads them back, splits file paths, and snaps a cursor to a nearby signal edge. It
' saves captures in stages. The SavedVariable header is serialized to a file, the sample data is
' appended, and the result can be GZip-compressed into the target file while Form1's progress bar
' and status label are updated.
Option Strict Off
Option Explicit On
Imports PresentationControls
Imports System.Windows.Controls
Imports PresentationCore
Imports ION.Net
Imports System.IO.IsolatedStorage
Imports System.IO
Imports System.Windows.Xps
Imports System.Windows
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Partial Module Utils

	
	''' <summary>
	''' Returns the time of Sample in nanoseconds, measured from the reference point chosen by
	''' SavedVariable.TimelineMode. Mode 0 uses the trigger, 1 the X cursor and 2 the O cursor. Any
	''' other mode leaves the absolute time, counted from sample zero.
	''' </summary>
	Function TimeValue_Renamed(ByRef Sample As Long) As Double
		Dim TimeValue As Double
		Dim ts As Double
		Dim tTrigger As Double
		Dim tXCursor As Double
		Dim tOCursor As Double
		
		' ts is the length of one sample in nanoseconds. For example, a rate of 1,000,000 gives ts
		' = 1000 ns.
		ts = 1000000000 / GetSampleRate(SavedVariable.Rate_Renamed)
		TimeValue = Sample * ts
		tTrigger = SavedVariable.TTrigger * ts
		tXCursor = SavedVariable.TXCursor * ts
		tOCursor = SavedVariable.TOCursor * ts
		
		If SavedVariable.TimelineMode = 0 Then
			TimeValue = TimeValue - tTrigger
		ElseIf SavedVariable.TimelineMode = 1 Then 
			TimeValue = TimeValue - tXCursor
		ElseIf SavedVariable.TimelineMode = 2 Then 
			TimeValue = TimeValue - tOCursor
		End If
		
		TimeValue_Renamed = TimeValue
		
	End Function
	
	''' <summary>
	''' Same relative time as TimeValue_Renamed, but rounded to the nearest graticule tick and
	''' formatted with a unit. In this function, a TimelineMode other than 0 to 2 leaves VTL at its
	''' default of 0, so the result is "0ns".
	''' </summary>
	Function TimeString_Renamed(ByRef Sample As Long) As String
		Dim TimeValue As Double
		Dim TValue As Double
		Dim ts As Double
		Dim tTrigger As Double
		Dim Vtl As Double
		Dim tXCursor As Double
		Dim tOCursor As Double
		Dim STR As String
		
		ts = 1000000000 / GetSampleRate(SavedVariable.Rate_Renamed)

		TimeValue = Sample * ts
		tTrigger = SavedVariable.TTrigger * ts
		tXCursor = SavedVariable.TXCursor * ts
		tOCursor = SavedVariable.TOCursor * ts
		
		If SavedVariable.TimelineMode = 0 Then
			VTL = TimeValue - tTrigger
		ElseIf SavedVariable.TimelineMode = 1 Then 
			VTL = TimeValue - tXCursor
		ElseIf SavedVariable.TimelineMode = 2 Then 
			VTL = TimeValue - tOCursor
		End If
		
		TimeValue = VTL
		
		'insure TimeValue is aligned with graticules
        Dim Tick As Double = ts * SavedVariable.TScale
        ' A tick spans TScale samples. With ts = 1000 ns and TScale = 10, Tick = 10,000 ns, and a
        ' relative time of 2,003,000 ns gives LL = 200 and NN = 2,000,000. CLng rounds to the
        ' nearest whole number, with halves going to the even value.
        Dim LL As Long = CLng(TimeValue / Tick)
        Dim NN As Long = CLng(LL * Tick)
        TimeValue = NN


        ' The unit is picked by magnitude, so negative times before the reference keep their sign.
        ' For example, 2,000,000 ns falls under 1e9 and prints as "2ms". The "days" branch divides
        ' by 86,400e9.
        If Math.Abs(TimeValue) < 1000 Then
			TValue = TimeValue
			STR = Format$(TValue, "##0.#") & "ns"
		ElseIf Math.Abs(TimeValue) < 1000000 Then 
			TValue = TimeValue / 1000
			STR = Format$(TValue, "##0.###") & "us"
		ElseIf Math.Abs(TimeValue) < 1000000000 Then 
			TValue = TimeValue / 1000000
			STR = Format$(TValue, "##0.######") & "ms"
		ElseIf Math.Abs(TimeValue) < CDbl(60000000000) Then 
			TValue = TimeValue / 1000000000
			STR = Format$(TValue, "##0.#########") & "s"
		ElseIf Math.Abs(TimeValue) < CDbl(3600000000000) Then 
			TValue = TimeValue / 1000000000 / 60
			STR = Format$(TValue, "##0.######") & "min"
		ElseIf Math.Abs(TimeValue) < 86400000000000 Then 
			TValue = TimeValue / 1000000000 / 60 / 60
			STR = Format$(TValue, "##0.######") & "hr"
		Else
			TValue = TimeValue / 1000000000 / 60 / 24 / 60
			STR = Format$(TValue, "##0.######") & "days"
		End If
		
		TimeString_Renamed = STR
		
	End Function
	
	''' <summary>
	''' Formats the absolute time of Sample, counted from sample zero with no reference offset and
	''' no tick rounding, using the same unit thresholds as TimeString_Renamed.
	''' </summary>
	Function AbsoluteTimeString(ByRef Sample As Long) As String
		Dim TimeValue As Double
		Dim STR As String
		Dim ts As Double
        Dim TValue As Double
        Dim NN As Double
		
		ts = 1000000000 / GetSampleRate(SavedVariable.Rate_Renamed)
		TimeValue = Sample * ts
		
		NN = TimeValue
		

        If Math.Abs(NN) < 1000 Then
			TValue = NN
			STR = Format$(TValue, "##0.#") & "ns"
		ElseIf Math.Abs(NN) < 1000000 Then 
			TValue = NN / 1000
			STR = Format$(TValue, "##0.###") & "us"
		ElseIf Math.Abs(NN) < 1000000000 Then 
			TValue = NN / 1000000
			STR = Format$(TValue, "##0.######") & "ms"
        ElseIf Math.Abs(NN) < CDbl(60000000000) Then
            TValue = NN / 1000000000
            STR = Format$(TValue, "##0.#########") & "s"
        ElseIf Math.Abs(NN) < CDbl(3600000000000) Then
            TValue = NN / 1000000000 / 60
            STR = Format$(TValue, "##0.######") & "min"
        ElseIf Math.Abs(NN) < 86400000000000 Then
            TValue = NN / 1000000000 / 60 / 60
            STR = Format$(TValue, "##0.######") & "hr"
        Else
            TValue = NN / 1000000000 / 60 / 24 / 60
            STR = Format$(TValue, "##0.######") & "days"
        End If

        AbsoluteTimeString = STR
    End Function
	
	
	''' <summary>
	''' Gives the time of Sample relative to the trigger in seconds, always with nine decimal places
	''' and no unit. It ignores TimelineMode.
	''' </summary>
	Function SampleTimeValueString(ByRef Sample As Long) As String
		Dim TimeValue As Double
		Dim STR As String
		Dim ts As Double
		Dim tTrigger As Double
		Dim Rel As Double
		
		ts = 1000000000 / GetSampleRate(SavedVariable.Rate_Renamed)
		TimeValue = Sample * ts
		
		tTrigger = SavedVariable.TTrigger * ts
		Rel = TimeValue - tTrigger
		STR = Format$(Rel / 1000000000, "##0.000000000")
		SampleTimeValueString = STR
		
	End Function
	
	''' <summary>
	''' Treats Sample as a period length in samples and returns the matching frequency, which is the
	''' sample rate divided by Sample. For example, a rate of 24,000,000 and Sample = 24000 give
	''' 1,000,000 ns and 1000 Hz. That value is not below 1000, so it prints as "1.000kHz". A zero
	''' period returns "infinity" before any division.
	''' </summary>
	Function AbsoluteFrequencyString(ByRef Sample As Long) As String
		Dim STR As String
		Dim TimeValue As Double
		Dim Ampl As Double
        Dim ts As Double = 1000
		
		If Sample = 0 Then
			STR = "infinity"
		Else
            ts = 1000000000 / GetSampleRate(SavedVariable.Rate_Renamed)
            TimeValue = Sample * ts
            Ampl = 1000000000 / TimeValue

            If Math.Abs(Ampl) < 1000 Then
                STR = Format(Ampl, "##0.000") & "Hz"
            ElseIf Math.Abs(Ampl) < 1000000 Then
                Ampl = Ampl / 1000
                STR = Format(Ampl, "##0.000") & "kHz"
            ElseIf Math.Abs(Ampl) < 1000000000 Then
                Ampl = Ampl / 1000000
                STR = Format(Ampl, "##0.000") & "MHz"
            Else
                Ampl = Ampl / 1000000000
                STR = Format(Ampl, "##0.000") & "GHz"
            End If
        End If
		AbsoluteFrequencyString = STR
		
	End Function
	
	''' <summary>
	''' Converts a time span into a sample count at the saved rate. Since ts is derived as 1e9 /
	''' rate in nanoseconds, TimeDelta is in seconds. The assignment to Integer rounds the product.
	''' </summary>
	Function ComputeSample(ByRef TimeDelta As Double) As Integer


        Dim Rate As Double = GetSampleRate(SavedVariable.Rate_Renamed)
		ComputeSample = Rate * TimeDelta
	End Function
	
	''' <summary>
	''' The rate is always read from SavedVariable.Rate_Renamed, so the result equals ComputeSample
	''' for the same TimeDelta.
	''' </summary>
	Function SamplesGivenTimeDelta(ByVal RateIndex As Integer, ByRef TimeDelta As Double) As Integer
		'finds the number of samples given a Time delta
		Dim Rate As Double

        Rate = GetSampleRate(SavedVariable.Rate_Renamed)
		SamplesGivenTimeDelta = Rate * TimeDelta
	End Function
	
	
	''' <summary>
	''' Runs a short blocking capture on Channel and returns one ADC reading taken from ScopeData.
	''' -999 signals that no reading was possible.
	''' </summary>
	Function GetADCValueAverage(ByRef Channel As Short) As Single
		Dim I As Object
		Dim StartCon As Object
		Dim Min As Object
		Dim Sum As Double
        Dim Average As Single
		Dim Flags As Integer
		Dim Keep As Boolean
		
		' No capture is started in demo mode or while another capture runs.
		If DemoMode Then GetADCValueAverage = - 999 : Exit Function
		If CaptureRunning Then GetADCValueAverage = - 999 : Exit Function
		
		' Trigger settings 0 to 18 are all overwritten with -1 before the capture. They are not
		' restored afterwards.
		For I = 0 To 18 'force capture to trigger on Dead center waveform
			SavedVariable.TriggerSetting(I) = - 1
		Next I
		
		Flags = 262140
		' StartCon keeps only the upper 16 bits of Flags.
		StartCon = (Flags And &HFFFF0000)
		Min = 0
		
		ReturnVal = StartCapture16((Channel), (Min Or 64), 128, 17, 2, SavedVariable.TBuffer(0), (SavedVariable.TriggerStates), (BigBuffer), Flags, (StartCon))
		Keep = True
		' Polls CaptureStatus while pumping UI messages, until the capture stops running. A
		' nonzero status while it is still running aborts the capture and returns -999.
		While Keep
			System.Windows.Forms.Application.DoEvents()
			ReturnVal = CaptureStatus(TBreaks, TRunning, TTriggered, TStartP, TEndP, SavedVariable.TTrigger, TFull)
			If TRunning = 0 Then
				StopCapture()
				Keep = False
			Else
				If ReturnVal Then
					StopCapture()
					GetADCValueAverage = - 999
					Exit Function
				End If
			End If
		End While
		Sum = 0
		For I = 0 To 100
            Sum = Sum + ScopeData(I, 1)
        Next I
        Average = ScopeData(1024, 1)
        GetADCValueAverage = Average
		
	End Function
	
	Function WriteCalValue(ByRef Address As Integer, ByVal tData As Single) As Integer
		Dim x(255) As Byte
		
		x(3) = Int(tData)
		tData = tData - Int(tData)
		tData = tData * 256
		x(2) = Int(tData)
		tData = tData - Int(tData)
		tData = tData * 256
		x(1) = Int(tData)
		tData = tData - Int(tData)
		tData = tData * 256
		x(0) = Int(tData)
		
		
		' Four bytes are handed to WriteEEPROM starting at x(0), the finest fraction byte.
		WriteCalValue = WriteEEPROM(Address, 4, x(0))
		
	End Function
	
	Function WriteIDValue() As Integer
		Dim x(255) As Byte
        x(0) = &HC0
        x(1) = &H69
        x(2) = &H9
        x(3) = &H69
        WriteIDValue = WriteEEPROM(0, 4, x(0))
	End Function

    ''' <summary>
    ''' Reverses WriteCalValue. With x(3) = 1 and x(2) = 128, the result is 1 + 128/256 = 1.5. The
    ''' fraction resolution is 1/16,777,216.
    ''' </summary>
    Function ReadCalValue(ByRef Address As Integer) As Single
        Dim x(255) As Byte
        Dim Value As Single

        Dim Result As Object = ReadEEPROM(Address, 4, x(0))
        Value = x(3) + x(2) / 256 + x(1) / 256 / 256 + x(0) / 256 / 256 / 256
        ReadCalValue = Value

    End Function
    ''' <summary>
    ''' Splits a full path at its last backslash. ReturnType 16 returns the folder, 0 returns the
    ''' file name, and any other value returns the input unchanged. An empty path returns "".
    ''' </summary>
    Function ParsePath(ByRef strFullPathName As String, ByRef ReturnType As Short, Optional ByRef StripLastBackslash As Object = Nothing) As String
        Dim intIndex As Short
        Dim strDelimiter As String
        Dim strFilePath As String
        Dim strFileName As String

        If IsNothing(StripLastBackslash) Then StripLastBackslash = False

        If Len(strFullPathName) > 0 Then
            strDelimiter = ""
            intIndex = Len(strFullPathName)

            ' Scans backward from the last character and stops only on finding a backslash, so a
            ' non-empty path is expected to contain one.
            Do While strDelimiter <> "\"
                strDelimiter = Mid$(strFullPathName, intIndex, 1)
                If strDelimiter = "\" Then
                    ' StripLastBackslash is added to the length. True is -1 in VB, so it drops the
                    ' backslash. For "C:\a\b.txt" the backslash is at 5, giving "C:\a\" by default
                    ' and "C:\a" with True, and the file name is "b.txt".
                    strFilePath = Left$(strFullPathName, intIndex + StripLastBackslash)
                    strFileName = Right$(strFullPathName, Len(strFullPathName) - intIndex)
                End If
                intIndex = intIndex - 1
            Loop

            Select Case ReturnType
                Case 16
                    ParsePath = strFilePath
                Case 0
                    ParsePath = strFileName
                Case Else
                    ParsePath = strFullPathName
            End Select
        Else
            ParsePath = ""
        End If

    End Function

    ''' <summary>
    ''' Prints the Form1.PaintGrid visual only if the user confirms the print dialog.
    ''' </summary>
    Sub PrintIt()
        Dim PD As New System.Windows.Controls.PrintDialog

        If PD.ShowDialog() = True Then
            PD.PrintVisual(Form1.PaintGrid, "Scaled USBee Printout")
        End If

    End Sub

    ''' <summary>
    ''' Moves sample X to the nearest signal edge within SnapInc samples. If no edge exists nearby,
    ''' X is returned unchanged.
    ''' </summary>
    Function Snap(ByVal X As Long) As Long
        Dim SnapInc As Double
        Dim S As Integer
        Dim TestPixel As Double
        Dim IsSame As Integer
        Dim LeftPixel As Double
        Dim RightPixel As Double
        Dim NextSample As Long
        Dim LastSample As Long
        Dim ZeroSample As Long
        Dim CursorPixel As Integer

        ' SnapInc is measured in samples: 20 pixels times TScale samples per pixel.
        SnapInc = SavedVariable.TScale * 20 ' about 20 pixels on either side of cursor
        S = LoggedData(X) And &HFFFF ' look at this sample
        ZeroSample = 0
        LastSample = SavedVariable.ActualNumberOfSamples
        CursorPixel = PixelGivenSample(X)
        LeftPixel = CursorPixel - 20
        RightPixel = CursorPixel + 20
        ' Checks all 16 channels across the 41 pixels from CursorPixel - 20 to CursorPixel + 20.
        ' The first pixel that differs from the leftmost one jumps to the edge search.
        For I As Integer = 0 To 15
            IsSame = GetPixelMap((I), (LeftPixel))
            For TestPixel = LeftPixel To RightPixel
                If GetPixelMap((I), (TestPixel)) <> IsSame Then GoTo CheckNext
            Next TestPixel
        Next I
        ' Reached only when every channel is flat across the window, so there is no edge to snap
        ' to.
        Snap = X
        Exit Function
CheckNext: 'now look for nearest edge by scanning right and left by one sample until reach &20 pixels from X
        ' Searches right (direction 1) and left (False) for edges on all 16 bits. The closer edge
        ' wins, and a tie goes to the left one. For example, with X = 1000, edges at 1030 and 980,
        ' and SnapInc = 40, the left edge is nearer (20 < 30) and inside 40, so the result is 980.
        NextSample = FindNextEdge((X), &HFFFF, 1)
        LastSample = FindNextEdge((X), &HFFFF, False)

        'see which one is closer
        If (NextSample - X) < (X - LastSample) Then
            If (NextSample - X) < SnapInc Then
                Snap = NextSample
            Else
                Snap = X
            End If
        ElseIf (X - LastSample) < SnapInc Then
            Snap = LastSample
        Else
            Snap = X
        End If
    End Function

    ''' <summary>
    ''' GZip-compresses sourceFile into destinationFile, reading 1 MiB chunks and updating
    ''' Form1.Progress. A missing source throws before any file is created.
    ''' </summary>
    Sub CompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        ' make sure the source file is there
        If File.Exists(sourceFile) = False Then
            Throw New FileNotFoundException()
        End If

        ' create the streams and byte arrays needed
        Dim buffer As Byte()
        Dim sourceLen As Integer = 1024 * 1024

        buffer = Nothing

        Dim sourceStream As FileStream = Nothing
        Dim destinationStream As FileStream = Nothing
        Dim compressedStream As System.IO.Compression.GZipStream = Nothing

        ' Only ApplicationException is caught here. Other exceptions, such as I/O errors,
        ' propagate to the caller after the Finally closes the streams.
        Try
            ' read the source file into a byte array
            sourceStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            destinationStream = New FileStream(destinationFile, FileMode.Create, FileAccess.Write)
            compressedStream = New System.IO.Compression.GZipStream(destinationStream, System.IO.Compression.CompressionMode.Compress, True)
            ' New Byte(sourceLen) has sourceLen + 1 elements, but each read requests at most
            ' sourceLen bytes.
            buffer = New Byte(sourceLen) {}
            Dim nRead As Integer
            Dim I As Integer

            ' Copies whole chunks while at least one full chunk remains. For a 2.5 MiB file,
            ' chunks start at I = 0 and I = 1 MiB, and the loop exits with I = 2 MiB. A file under
            ' 1 MiB skips the loop with I = 0.
            For I = 0 To sourceStream.Length - sourceLen Step sourceLen


                ' Progress is refreshed only on every fifth chunk, at offsets that are multiples
                ' of 5 MiB.
                If (I Mod (sourceLen * 5)) = 0 Then
                    Form1.Progress.Value = ((I / (sourceStream.Length - sourceLen)) * 100)
                    DoEvent()
                End If
                nRead = sourceStream.Read(buffer, 0, sourceLen)
                compressedStream.Write(buffer, 0, nRead)

            Next I

            ' Reads the tail that remains after the loop, which is 0.5 MiB in the example above.
            nRead = sourceStream.Read(buffer, 0, CInt(sourceStream.Length - I))
            compressedStream.Write(buffer, 0, nRead)


        Catch ex As ApplicationException
            System.Windows.MessageBox.Show(ex.Message, "An Error occured during compression", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            ' make sure you always clean up
            If sourceStream IsNot Nothing Then sourceStream.Close()
            ' The GZip stream was opened with leaveOpen True, so it must be closed while the file
            ' is still open to write its trailer, and the file stream is closed after it.
            If compressedStream IsNot Nothing Then compressedStream.Close()
            If destinationStream IsNot Nothing Then destinationStream.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Decompresses a GZip file into destinationFile in 256 KiB reads, showing progress against the
    ''' uncompressed size.
    ''' </summary>
    Sub DecompressFile(ByVal sourceFile As String, ByVal destinationFile As String)
        ' make sure the source file is there
        If File.Exists(sourceFile) = False Then
            Throw New FileNotFoundException()
        End If

        ' create the streams and byte arrays needed
        Dim buffer As Byte()
        Dim sourceLen As Integer = 1024 * 256

        Dim sourceStream As FileStream = Nothing
        Dim destinationStream As FileStream = Nothing
        Dim compressedStream As System.IO.Compression.GZipStream = Nothing
        Dim fileLenghtBuffer As Byte()

        Try
            ' read the source file into a byte array
            sourceStream = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
            ' leaveOpen True keeps sourceStream usable, so its Position can be moved to read the
            ' trailer before decompression starts.
            compressedStream = New System.IO.Compression.GZipStream(sourceStream, System.IO.Compression.CompressionMode.Decompress, True)

            fileLenghtBuffer = New Byte(4) {}
            ' The last four bytes of a GZip file hold the uncompressed length modulo 2^32. They
            ' serve only as the progress total, and the position is reset to 0 afterwards.
            sourceStream.Position = CInt(sourceStream.Length) - 4
            sourceStream.Read(fileLenghtBuffer, 0, 4)
            sourceStream.Position = 0

            Dim decompressedLen As Integer = BitConverter.ToInt32(fileLenghtBuffer, 0)

            buffer = New Byte(sourceLen) {}

            Dim nRead As Integer = 0
            Dim T As Integer = 0

            destinationStream = New FileStream(destinationFile, FileMode.Create, FileAccess.Write)

            While True
                If T Mod (sourceLen * 5) Then
                    Form1.Progress.Value = ((T / decompressedLen) * 100)
                    DoEvent()

                End If
                ' Decompression ends when Read returns 0. Each read writes exactly the bytes it
                ' returned.
                Dim i As Integer = compressedStream.Read(buffer, 0, sourceLen)
                If i = 0 Then
                    Exit While
                Else
                    If (i < sourceLen) Then

                        destinationStream.Write(buffer, 0, i)
                        T = T + i

                    Else


                        destinationStream.Write(buffer, 0, sourceLen)
                        T = T + sourceLen
                    End If

                End If
            End While
            ' The Finally then closes the GZip stream before the file streams.
            destinationStream.Flush()

        Catch ex As ApplicationException
            System.Windows.MessageBox.Show(ex.Message, "An Error occured during compression", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            ' make sure you always clean up
            If sourceStream IsNot Nothing Then sourceStream.Close()
            If compressedStream IsNot Nothing Then compressedStream.Close()
            If destinationStream IsNot Nothing Then destinationStream.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the capture to Filename. A name containing the compressed extension is first written
    ''' to a temporary file in DefaultDataPath and then compressed into Filename. Any other name
    ''' receives the uncompressed data directly.
    ''' </summary>
    Sub WriteBetweenData(ByVal Filename As String)

        ' Any error jumps to FrameError, which closes the stream and reports the failure.
        On Error GoTo FrameError

        Dim SFilename As String = DefaultDataPath & "TMP021169.BIN"
        Dim fs As System.IO.FileStream
        Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ' InStr returns 0 when the extension is absent, so only then is SFilename replaced by
        ' Filename.
        If InStr(Filename, ".usbeecomp") Then
        Else
            SFilename = Filename
        End If

        Form1.Progress.Visibility = System.Windows.Visibility.Visible
        Form1.Status.Content = "Writing Header"
        Form1.Progress.Value = 0
        DelayMS(50)
        ' When the pending sample count differs, it is synced, and the size slider moves to the
        ' tick whose size in MiB times 1,048,576 equals NumberOfSamples.
        If SavedVariable.NewNumberOfSamples <> SavedVariable.NumberOfSamples Then
            SavedVariable.NewNumberOfSamples = SavedVariable.NumberOfSamples
            Dim ST As Single
            For ST = Form1.SizeScroll.Minimum To Form1.SizeScroll.Maximum
                SavedVariable.SizeScrollValue = Form1.SizeScroll.Value
                If SizeAtSliderTick(ST) * 1024 * 1024 = SavedVariable.NumberOfSamples Then Form1.SizeScroll.Value = ST
            Next
        End If

        bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        fs = New System.IO.FileStream(SFilename, System.IO.FileMode.Create, _
                                       System.IO.FileAccess.Write, System.IO.FileShare.None)
        bf.Serialize(fs, SavedVariable)
        ' The stream is opened with FileShare.None, so it is closed before AppendSampleData adds
        ' the samples after the serialized header in the same file.
        fs.Close()
        Form1.Progress.Value = 25
        Form1.Status.Content = "Writing Sample Data"
        DelayMS(50)
        AppendSampleData(SFilename, 1)
        Form1.Progress.Value = 50
        Form1.Status.Content = "Compressing File"
        DelayMS(50)

        ' The same test as above. Compression happens only when the temporary file was used.
        If InStr(Filename, ".usbeecomp") Then
            CompressFile(SFilename, Filename)
        End If
        Form1.Status.Content = "Ready"
        DelayMS(50)
        Form1.Progress.Visibility = System.Windows.Visibility.Visible
        Exit Sub
FrameError:
        If fs IsNot Nothing Then fs.Close()
        MsgBox("Unable to save file: " & Err.Description, MsgBoxStyle.Exclamation)
    End Sub
    ''' <summary>
    ''' Makes a deep copy by serializing obj to memory and deserializing it again, so every object
    ''' reachable from obj must be serializable. The 100,000-byte capacity is only the starting size
    ''' of the stream.
    ''' </summary>
    Function ObjectCopy(ByVal obj As Object) As Object

        Dim stream As New MemoryStream(100000)
        Dim context As New StreamingContext(StreamingContextStates.Clone)
        Dim bformatter As New Binary.BinaryFormatter(Nothing, context)
        bformatter.Serialize(stream, obj)
        stream.Seek(0, SeekOrigin.Begin)
        ObjectCopy = bformatter.Deserialize(stream)
        stream.Close()
    End Function
    ''' <summary>
    ''' Always saves in compressed form. The header and samples go to the temporary file first, and
    ''' CompressFile writes the result to Filename.
    ''' </summary>
    Sub WriteData(ByVal Filename As String)

        On Error GoTo FrameError

        Dim SFilename As String = DefaultDataPath & "TMP021169.BIN"
        Dim fs As System.IO.FileStream
        Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        ' The file name is recorded and the title updated before writing, so both change even if
        ' the save fails.
        SaveFilename = Filename
        SetTitle()

        Form1.Progress.Visibility = System.Windows.Visibility.Visible
        Form1.Status.Content = "Writing Header"
        Form1.Progress.Value = 0
        DelayMS(50)
        ' The trigger slider position is copied into SavedVariable so that it is serialized with
        ' the header.
        SavedVariable.TriggerPositionSetting = Form1.TriggerPositionScroll.Value

        If SavedVariable.NewNumberOfSamples <> SavedVariable.NumberOfSamples Then
            SavedVariable.NewNumberOfSamples = SavedVariable.NumberOfSamples
            Dim ST As Single
            For ST = Form1.SizeScroll.Minimum To Form1.SizeScroll.Maximum
                SavedVariable.SizeScrollValue = Form1.SizeScroll.Value
                If SizeAtSliderTick(ST) * 1024 * 1024 = SavedVariable.NumberOfSamples Then Form1.SizeScroll.Value = ST
            Next
        End If

        bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        fs = New System.IO.FileStream(SFilename, System.IO.FileMode.Create, _
                                       System.IO.FileAccess.Write, System.IO.FileShare.None)
        bf.Serialize(fs, SavedVariable)
        fs.Close()
        Form1.Progress.Value = 25
        Form1.Status.Content = "Writing Sample Data"
        DelayMS(50)
        AppendSampleData(SFilename, 1)
        Form1.Progress.Value = 50
        Form1.Status.Content = "Compressing File"
        DelayMS(50)

        ' Exceptions that CompressFile does not catch are handled by FrameError, which shows the
        ' message box.
        CompressFile(SFilename, Filename)


        Form1.Status.Content = "Ready"
        DelayMS(50)
        Form1.Progress.Visibility = System.Windows.Visibility.Hidden
        Exit Sub
FrameError:
        If fs IsNot Nothing Then fs.Close()
        MsgBox("Unable to save file: " & Err.Description, MsgBoxStyle.Exclamation)
    End Sub

End Module
