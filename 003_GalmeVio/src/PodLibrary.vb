''' <summary>
''' The functions of the pod's native library usbeerxste.dll that the program calls. Buffers are
''' passed by their first element; BigBuffer is the capture buffer handle MakeBuffer returns.
''' </summary>
Partial Module Globals

    'Pod registers and capture

    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?WriteRXReg@@YGJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function WriteRXReg(ByVal Register As Integer, ByVal Value As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the register's byte, 0 to 255.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?ReadRXReg@@YGJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function ReadRXReg(ByVal Register As Integer) As Integer
    End Function

    ''' <summary>
    ''' In the decorated entry point, YG marks the stdcall convention, the J after it is the Integer
    ''' result, and the remaining JJJ are Address, Register and Value in that order. All three must
    ''' stay 32-bit Integers in this order, because a swap would still compile and marshal but hand
    ''' the values to the wrong native parameters.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?WriteI2C@@YGJJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function WriteI2C(ByVal Address As Integer, ByVal Register As Integer, ByVal Value As Integer) As Integer
    End Function

    ''' <summary>
    ''' Fills all seven outputs; a non-zero result is an error.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?CaptureStatus@@YGJPAJ00PA_J110@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function CaptureStatus(ByRef Breaks As Integer, ByRef Running As Integer, ByRef Triggered As Integer, ByRef StartPointer As Long, ByRef EndPointer As Long, ByRef TriggerPosition As Long, ByRef Full As Integer) As Integer
    End Function

    ''' <summary>
    ''' The decoration reads JJJJJ, PAJ, JJJJ: five Integers, then TriggerBuffer as a pointer to a
    ''' 32-bit value, then four more Integers. TriggerBuffer is ByRef, so a caller passes the first
    ''' element of an Integer array and the native side sees only its address. TriggerPosition here
    ''' is a 32-bit Integer, while CaptureStatus reports TriggerPosition as a 64-bit Long, so the
    ''' two are not interchangeable. Buffer takes a handle from MakeBuffer, such as BigBuffer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?StartCapture16@@YGJJJJJJPAJJJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function StartCapture16(ByVal Channel As Integer, ByVal Mask As Integer, ByVal TriggerPosition As Integer, ByVal RateIndex As Integer, ByVal Mode As Integer, ByRef TriggerBuffer As Integer, ByVal TriggerStates As Integer, ByVal Buffer As Integer, ByVal Flags As Integer, ByVal StartCondition As Integer) As Integer
    End Function

    ''' <summary>
    ''' YGJXZ reads as stdcall, a 32-bit result and an empty parameter list. Because SetLastError is
    ''' True on each import here, the runtime saves the native last-error code right after the call,
    ''' so Marshal.GetLastWin32Error still returns it even if other managed code runs first.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?StopCapture@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function StopCapture() As Integer
    End Function

    ''' <summary>
    ''' Takes no arguments and returns a 32-bit Integer, like StopCapture. EntryPoint must keep the
    ''' exported symbol exactly as written, because ExactSpelling stops the runtime from trying the
    ''' A or W suffixed variants. The Visual Basic name can change freely, since only EntryPoint
    ''' decides which export is bound.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DemoData16@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DemoData16() As Integer
    End Function

    ''' <summary>
    ''' Returns the number of samples fetched from the pod.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?GetRXData@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function GetRXData() As Integer
    End Function

    ''' <summary>
    ''' Declared with no arguments and a 32-bit result, as YGJXZ shows. CharSet has no effect on
    ''' this import or on any other import without a String argument, since only strings are
    ''' converted.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?FlushRXData@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function FlushRXData() As Integer
    End Function

    ''' <summary>
    ''' The result is 64-bit: _J in YG_JXZ is the code for __int64, which maps to Visual Basic's
    ''' Long. Sample positions in this library are 64-bit throughout, as with CaptureStatus's
    ''' pointers, LoggedData's Index and FindNextEdge's Start, so the value can be passed to those
    ''' without narrowing. The declaration must stay Long for the whole value to arrive.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?FindTrigger@@YG_JXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function FindTrigger() As Long
    End Function

    ''' <summary>
    ''' Timer1_Tick ends the program unless this returns 34 * 3 + 21.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?GetGain@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function GetGain() As Integer
    End Function

    ''' <summary>
    ''' Both return the number of samples after decompression.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?InitCompression@@YGJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function InitCompression(ByVal PreFault As Integer, ByVal NumberOfSamples As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes one more 32-bit argument than InitCompression, with OverClock placed between PreFault
    ''' and NumberOfSamples (YGJJJJ). Since every argument is an Integer, the decoration cannot
    ''' catch a swapped OverClock and NumberOfSamples; such a call would run with the values
    ''' exchanged.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?InitCompressionOverClock@@YGJJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function InitCompressionOverClock(ByVal PreFault As Integer, ByVal OverClock As Integer, ByVal NumberOfSamples As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the number of pods found, or -1 for a pod on a full-speed port.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?EnumerateSXPods@@YGJPAJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function EnumerateSXPods(ByRef DevData As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the buffer handle, or 0 when the buffer can't be allocated.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?MakeBuffer@@YGJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function MakeBuffer(ByVal NumberOfSamples As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes as a 32-bit Integer the same handle that MakeBuffer returns and that StartCapture16,
    ''' ScaleDataToScreenRX and the decoders take as Buffer, such as BigBuffer. A 0 from MakeBuffer
    ''' marks a failed allocation, not a buffer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DeleteBuffer@@YGJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DeleteBuffer(ByVal Buffer As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns 0 when the pod can't keep up with the rate.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?TestIt16@@YGJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function TestIt16(ByVal Rate As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns a 64-bit total (_J, Visual Basic Long) and takes no arguments. By contrast,
    ''' InitCompression, InitCompressionOverClock and GetRXData return 32-bit Integer counts, which
    ''' top out at 2,147,483,647.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?GetTotalUncompressedSamples@@YG_JXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTotalUncompressedSamples() As Long
    End Function

    'Samples and display

    ''' <summary>
    ''' The sample word at Index, as SampleData in Decode.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?LoggedData@@YGJ_J@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function LoggedData(ByVal Index As Long) As Integer
    End Function

    ''' <summary>
    ''' Has the same shape as LoggedData: a 64-bit sample Index goes in (_J) and a 32-bit Integer
    ''' comes out (YGJ_J). Positions from FindTrigger or FindNextEdge can therefore be passed in as
    ''' they are, with no conversion.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?LoggedDataCH1@@YGJ_J@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function LoggedDataCH1(ByVal Index As Long) As Integer
    End Function

    ''' <summary>
    ''' Declared exactly like LoggedDataCH1 except for the exported symbol. A loop over samples that
    ''' calls either function should use a Long counter, since an Integer counter would overflow
    ''' after 2,147,483,647.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?LoggedDataCH2@@YGJ_J@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function LoggedDataCH2(ByVal Index As Long) As Integer
    End Function

    ''' <summary>
    ''' Direction 1 searches forward and 0 backward; a negative result means no further edge.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?FindNextEdge@@YG_J_JKK@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function FindNextEdge(ByVal Start As Long, ByVal Mask As UInteger, ByVal Direction As UInteger) As Long
    End Function

    ''' <summary>
    ''' Takes Channel then Pixel, both 32-bit, and returns a 32-bit Integer, as YGJJJ shows. Nothing
    ''' in the decoration tells the two arguments apart, so only this declaration keeps their order.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?GetPixelMap@@YGJJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function GetPixelMap(ByVal Channel As Integer, ByVal Pixel As Integer) As Integer
    End Function

    ''' <summary>
    ''' Fills the per-pixel buffers of the 16 digital channels and the analog low/high buffers for
    ''' Width pixels from StartSample, Scale samples a pixel.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?ScaleDataToScreenRX@@YGJJPAE000000000000000PAF111_JJNJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function ScaleDataToScreenRX(ByVal Buffer As Integer, ByRef D0 As Byte, ByRef D1 As Byte, ByRef D2 As Byte, ByRef D3 As Byte, ByRef D4 As Byte, ByRef D5 As Byte, ByRef D6 As Byte, ByRef D7 As Byte, ByRef D8 As Byte, ByRef D9 As Byte, ByRef D10 As Byte, ByRef D11 As Byte, ByRef D12 As Byte, ByRef D13 As Byte, ByRef D14 As Byte, ByRef D15 As Byte, ByRef A1L As Short, ByRef A1H As Short, ByRef A2L As Short, ByRef A2H As Short, ByVal StartSample As Long, ByVal Width As Integer, ByVal Scale As Double, ByVal ClearNext As Integer) As Integer
    End Function

    ''' <summary>
    ''' Turns one channel's pixel buffer into its run list.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?CreateVectors@@YGJPAEPAFJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function CreateVectors(ByRef Pixels As Byte, ByRef Vectors As Short, ByVal Width As Integer) As Integer
    End Function

    ''' <summary>
    ''' Writes Count values, real and imaginary parts interleaved, from Output on.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?CreateSpectrumAnalyzer@@YGJJJJPAM@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function CreateSpectrumAnalyzer(ByVal Window As Integer, ByVal Channel As Integer, ByVal Count As Integer, ByRef Output As Single) As Integer
    End Function

    'Sample files

    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?OutputSampleData@@YGJPAD_J1JJJ1@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function OutputSampleData(ByVal FileName As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal DigitalChannels As Integer, ByVal AnalogChannels As Integer, ByVal TriggerSample As Long) As Integer
    End Function

    ''' <summary>
    ''' FileName travels as an ANSI char pointer (PAD) because CharSet is Ansi. The runtime builds a
    ''' null-terminated single-byte copy of the String for the call, so characters outside the
    ''' system code page may be replaced, and the path the native side sees can then differ from the
    ''' one on disk.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?AppendSampleData@@YGJPADJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function AppendSampleData(ByVal FileName As String, ByVal Mode As Integer) As Integer
    End Function

    ''' <summary>
    ''' The decoration PAD_JJJ traces the arguments. PAD is FileName as a char pointer, _J is the
    ''' 64-bit StartSample, and two 32-bit J values follow for NumberOfSamples and Mode. So
    ''' StartSample can be any Long position, such as 3,000,000,000, while NumberOfSamples must fit
    ''' an Integer, such as 1000.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?AppendBetweenSampleData@@YGJPAD_JJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function AppendBetweenSampleData(ByVal FileName As String, ByVal StartSample As Long, ByVal NumberOfSamples As Integer, ByVal Mode As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes FileName as an ANSI char pointer and NumberOfSamples as a 32-bit count (PADJ). A
    ''' String passed ByVal reaches the native side as a temporary copy, so nothing written into it
    ''' there comes back to the caller's String.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?ExtracTBufferFromFile@@YGJPADJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function ExtracTBufferFromFile(ByVal FileName As String, ByVal NumberOfSamples As Integer) As Integer
    End Function

    'Protocol decoders: each reads the capture buffer from StartSample to EndSample, writes its
    'result files and fills ErrorString with a message, or a zero first byte when all went well.

    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeSPI@@YGJJPAD00_J1JJJJJJJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeSPI(ByVal Buffer As Integer, ByVal OutFile As String, ByVal MOSIFile As String, ByVal MISOFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal SSSignal As Integer, ByVal SCKSignal As Integer, ByVal MOSISignal As Integer, ByVal MISOSignal As Integer, ByVal MISOEdge As Integer, ByVal MOSIEdge As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal SSOn As Integer, ByVal SSLevel As Integer, ByVal BytesPerLine As Integer, ByVal BitsPerByte As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' The decoration uses back-references. After PAD for OutFile, each 0 repeats that type, so 00
    ''' covers CMDFile and DataFile, and 1 repeats _J for EndSample. Near the end, 000 covers
    ''' ControlFile, PacketFile1 and PacketFile2, leaving PAE for ErrorString. Adding or removing a
    ''' signal argument shifts every later value.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeSDIO@@YGJJPAD00_J1JJJJJJJJJJJ000PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeSDIO(ByVal Buffer As Integer, ByVal OutFile As String, ByVal CMDFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal ClkSignal As Integer, ByVal CMDSignal As Integer, ByVal DAT0Signal As Integer, ByVal DAT1Signal As Integer, ByVal DAT2Signal As Integer, ByVal DAT3Signal As Integer, ByVal ClockEdge As Integer, ByVal Mode As Integer, ByVal ASCII As Integer, ByVal BytesPerLine As Integer, ByVal ControlFile As String, ByVal PacketFile1 As String, ByVal PacketFile2 As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Traced through the decoration: J is Buffer, PAD is OutFile, 00 covers HostFile and
    ''' DeviceFile, and _J1 covers StartSample and EndSample. JJJJJ covers the five Integers from
    ''' RateIndex to ASCII, 00 covers ControlFile and PacketFile, and PAE is ErrorString. A Byte
    ''' array is blittable, so it is pinned and passed as a pointer to its first byte, and the
    ''' message the native side writes lands in the caller's array.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodePS2@@YGJJPAD00_J1JJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodePS2(ByVal Buffer As Integer, ByVal OutFile As String, ByVal HostFile As String, ByVal DeviceFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal DataSignal As Integer, ByVal ClockSignal As Integer, ByVal MSBFirst As Integer, ByVal ASCII As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Unlike the other decoders, RateIndex does not follow EndSample here; it comes after
    ''' Endpoint, Address, DPlusSignal, DMinusSignal and Speed. Code that builds this call by
    ''' copying another decoder's argument list must move it. Besides OutFile only one file,
    ''' DataFile, comes before the sample range (PAD0).
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeUSB@@YGJJPAD0_J1JJJJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeUSB(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal Endpoint As Integer, ByVal Address As Integer, ByVal DPlusSignal As Integer, ByVal DMinusSignal As Integer, ByVal Speed As Integer, ByVal RateIndex As Integer, ByVal Option1 As Integer, ByVal Option2 As Integer, ByVal Option3 As Integer, ByVal ASCII As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' The Integers after EndSample run from RateIndex to ASCII, with MaxID before MinID. Since
    ''' both are 32-bit, the decoration cannot catch a swapped pair, and a call with them reversed
    ''' would still run with the two bounds exchanged.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeCAN@@YGJJPAD0_J1JJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeCAN(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal CANSignal As Integer, ByVal BitRate As Integer, ByVal MaxID As Integer, ByVal MinID As Integer, ByVal Option1 As Integer, ByVal Option2 As Integer, ByVal ASCII As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Follows DecodeSerial's layout with two differences: an extra BitOffset comes right after
    ''' DataSignal, and WordSelectSignal sits where DecodeSerial has AlignChannel. From
    ''' UseAlignChannel on, the two lists match item for item, through Option1 before the control
    ''' and packet files.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeI2S@@YGJJPAD0_J1JJJJJJJJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeI2S(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal DataSignal As Integer, ByVal BitOffset As Integer, ByVal AlignValue As Integer, ByVal AlignEdge As Integer, ByVal WordSelectSignal As Integer, ByVal UseAlignChannel As Integer, ByVal ClockSignal As Integer, ByVal ClockEdge As Integer, ByVal BitsPerValue As Integer, ByVal MSBFirst As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal Option1 As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Option1 is the last Integer, after ASCII, as in DecodeI2S. The four String arguments,
    ''' OutFile, DataFile, ControlFile and PacketFile, are each converted to an ANSI copy for the
    ''' call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeSerial@@YGJJPAD0_J1JJJJJJJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeSerial(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal DataSignal As Integer, ByVal AlignValue As Integer, ByVal AlignEdge As Integer, ByVal AlignChannel As Integer, ByVal UseAlignChannel As Integer, ByVal ClockChannel As Integer, ByVal ClockEdge As Integer, ByVal BitsPerValue As Integer, ByVal MSBFirst As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal Option1 As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Takes a single Channels Integer where the other decoders take one Integer per signal. It
    ''' places ClockSignal and Option1 before ClockEdge, and Option2 after ASCII, so its options are
    ''' not in the order the other decoders use.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeParallel@@YGJJPAD0_J1JJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeParallel(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal Channels As Integer, ByVal ClockSignal As Integer, ByVal Option1 As Integer, ByVal ClockEdge As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal Option2 As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Traced through the decoration: J is Buffer, PAD0 covers OutFile and DataFile, and _J1 covers
    ''' the sample range. JJJJJ covers RateIndex, DataSignal, Option1, HexOn and ASCII, 00 covers
    ''' ControlFile and PacketFile, and PAE is ErrorString, the same buffer convention as the other
    ''' decoders.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?Decode1Wire@@YGJJPAD0_J1JJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function Decode1Wire(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal DataSignal As Integer, ByVal Option1 As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Like DecodeSPI and DecodePS2, it takes two extra files after OutFile (PAD00), here TxFile
    ''' then RxFile. TxSignal then RxSignal follow RateIndex in the same order as those files, and
    ''' BaudRate, Parity and DataBits come next as plain 32-bit Integers.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeASYNC@@YGJJPAD00_J1JJJJJJJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeASYNC(ByVal Buffer As Integer, ByVal OutFile As String, ByVal TxFile As String, ByVal RxFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal TxSignal As Integer, ByVal RxSignal As Integer, ByVal BaudRate As Integer, ByVal Parity As Integer, ByVal DataBits As Integer, ByVal Invert As Integer, ByVal MSBFirst As Integer, ByVal Option1 As Integer, ByVal HexOn As Integer, ByVal ASCII As Integer, ByVal BytesPerLine As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Also decodes SMBus.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeI2C@@YGJJPAD0_J1JJJJJJJ00PAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeI2C(ByVal Buffer As Integer, ByVal OutFile As String, ByVal DataFile As String, ByVal StartSample As Long, ByVal EndSample As Long, ByVal RateIndex As Integer, ByVal SDASignal As Integer, ByVal SCLSignal As Integer, ByVal ShowAck As Integer, ByVal Delimiter As Integer, ByVal ShowAll As Integer, ByVal ASCII As Integer, ByVal ControlFile As String, ByVal PacketFile As String, ByVal ErrorString() As Byte) As Integer
    End Function

    ''' <summary>
    ''' Names the bus whose result files the next decode writes.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?DecodeSetName@@YGJPAD@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function DecodeSetName(ByVal Name As String) As Integer
    End Function

    ''' <summary>
    ''' Loads a decoder's packet file into packet presenter Wave and returns the number of packets.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?LoadPackets@@YGJJPAD@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function LoadPackets(ByVal Wave As Integer, ByVal FileName As String) As Integer
    End Function

    ''' <summary>
    ''' Takes the same Wave number that was given to LoadPackets. The decoration YGJJ shows one
    ''' 32-bit argument and a 32-bit result, with no file name, so the presenter is identified by
    ''' Wave alone.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?UnLoadPackets@@YGJJ@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function UnLoadPackets(ByVal Wave As Integer) As Integer
    End Function

    'Board bootloader and EEPROM

    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?BulkOut@@YGJJJPAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function BulkOut(ByVal Pipe As Integer, ByVal Length As Integer, ByRef Buffer As Byte) As Integer
    End Function

    ''' <summary>
    ''' Buffer is ByRef Byte, so a caller passes the first element of a Byte array, and the native
    ''' side gets only that address plus Length. The array must therefore hold at least Length
    ''' bytes; for example, Length 64 needs an array with upper bound 63 or more. BulkOut uses the
    ''' same decoration (YGJJJPAE) and follows the same rule.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?BulkIn@@YGJJJPAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function BulkIn(ByVal Pipe As Integer, ByVal Length As Integer, ByRef Buffer As Byte) As Integer
    End Function

    ''' <summary>
    ''' Declared with no arguments and an Integer result (YGJXZ), the same shape as StopCapture.
    ''' InitBootloader and CloseBootloader differ only in the exported symbol named in EntryPoint.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?InitBootloader@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function InitBootloader() As Integer
    End Function

    ''' <summary>
    ''' DllImport functions are bound on their first call. If this export is absent from
    ''' usbeerxste.dll, the failure shows up only when it is first called, as an
    ''' EntryPointNotFoundException, not when the program starts.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?CloseBootloader@@YGJXZ", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function CloseBootloader() As Integer
    End Function

    ''' <summary>
    ''' Data follows BulkIn's rule: it is the first element of a Byte array that must hold at least
    ''' Length bytes, because the native side writes through the address alone. Address and Length
    ''' are both 32-bit Integers.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?ReadEEPROM@@YGJJJPAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function ReadEEPROM(ByVal Address As Integer, ByVal Length As Integer, ByRef Data As Byte) As Integer
    End Function

    ''' <summary>
    ''' Has the same decoration shape as ReadEEPROM (YGJJJPAE), so only the EntryPoint string tells
    ''' the two apart. A wrong symbol there would bind to the other export without any error at the
    ''' call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("usbeerxste.dll", EntryPoint:="?WriteEEPROM@@YGJJJPAE@Z", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Function WriteEEPROM(ByVal Address As Integer, ByVal Length As Integer, ByRef Data As Byte) As Integer
    End Function

    'Windows API

    ''' <summary>
    ''' shell32's ShellExecute, opening File with Operation.
    ''' </summary>
    Public Declare Function ShellExecuteAny Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

End Module
