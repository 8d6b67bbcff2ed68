' Shared helpers for a capture viewer: timed waits that keep pumping window events, cursor
' switching on Form1, a log that is switched on by a marker file, click sounds played through
' winmm, string-to-colour hashing and "[ddd]" colour tags, and a search over the decoded packets
' in Decode.PacketStrings. A group of conversions links ADC counts, volts, screen pixels and
' sample indices, all reading scale settings from SavedVariable, and PixelGivenVolts and
' VoltsGivenPixel also write SavedVariable.VoltsPerPixel as a side effect. The sound and pixel
' routines do nothing until SavedVariable.Initialized is set, and Log writes only after LogInit
' has found the marker file. The save routines hand the chosen path to AddRecentFileToList and
' WriteData.
Imports System.Runtime.InteropServices

Partial Module Utils
    Const SND_SYNC As Integer = &H0 ' // play synchronously (default) 
    Const SND_ASYNC As Integer = &H1 '// play asynchronously 
    Const SND_NODEFAULT As Integer = &H2 '// silence (!default) if sound not found 
    Const SND_MEMORY As Integer = &H4 '// lpszSoundName points to a memory file 
    Const SND_ALIAS As Integer = &H10000 '// name is a registry alias 
    Const SND_FILENAME As Integer = &H20000 '// name is file name 
    Const SND_RESOURCE As Integer = &H40004 '// name is resource name or atom 
    Const SND_ALIAS_ID As Integer = &H110000 '// name is WAVE_ALIAS_ID 
    Const SND_ALIAS_START As Short = 0 '// must be > 4096 
    Const SND_LOOP As Integer = &H8 '// loop the sound until next sndPlaySound 
    Const SND_NOWAIT As Integer = &H2000 '// don't wait if the driver is busy 
    Const SND_VALIDFLAGS As Integer = &H17201F '// Set of valid flag bits.  Anything outside 
    '// this range will raise an error 
    Const SND_RESERVED As Integer = &HFF000000 '// In particular these flags are reserved 
    Const SND_TYPE_MASK As Integer = &H170007

    ''' <summary>
    ''' ANSI entry point, so lpszSoundName is marshalled as an ANSI string; PlaySound and
    ''' PlayCalComplete assign the return value but do not act on it.
    ''' </summary>
    Private Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer

    Public LogFilename As String
    Public Logging As Boolean = False
    Public stickyPenSize As Integer = 1
    Public stickyDashStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
    Private stickyX As Integer
    Private stickyY As Integer
    Private stickyWidth As Integer
    Private stickyHeight As Integer
    Private ostickyX As Integer
    Private ostickyY As Integer
    Private stickyBitmap As System.Drawing.Bitmap
    Public stickyPen As System.Drawing.Pen
    Public stickyPenColor As System.Drawing.Color = System.Drawing.Color.Yellow
    Private tmppoint As System.Drawing.Point
    Public cropPenSize As Integer = 1
    Public cropDashStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
    Private cropX As Integer
    Private cropY As Integer
    Private cropWidth As Integer
    Private cropHeight As Integer
    Private oCropX As Integer
    Private oCropY As Integer
    Private cropBitmap As System.Drawing.Bitmap
    Public cropPen As System.Drawing.Pen
    Public cropPenColor As System.Drawing.Color = System.Drawing.Color.Yellow
    Private _stopwatch As New Stopwatch()

    Public Const MaxNavigationPoints As Integer = 10
    Public PodString As String

    ''' <summary>
    ''' Moves keyboard focus to the Overview control on Form1.
    ''' </summary>
    Public Sub VelvovexMoveFocus()
        Form1.Overview.Focus()
    End Sub

    ''' <summary>
    ''' Rnd returns a value in [0,1), and Math.Round then rounds to nearest, so the result can be
    ''' any integer from 0 to num inclusive; for num = 10, Rnd() = 0.97 gives 9.7, which rounds to
    ''' 10.
    ''' </summary>
    Public Function Random(ByVal num As Integer) As Integer
        Random = Math.Round(CSng(num * Rnd()))
    End Function

    Sub Output(ByVal str As String)

    End Sub

    Sub DoEvent()
        ' Static flag that persists across calls: if DoEvents dispatches a handler that calls
        ' DoEvent again, the nested call returns at once instead of pumping recursively.
        Static bBusy As Boolean = False
        If bBusy Then
            Exit Sub
        End If
        bBusy = True
        System.Windows.Forms.Application.DoEvents()
        bBusy = False
    End Sub

    Public Sub mySleep(ByVal Secs As Single)
        Dim StartTime As Single
        ' Timer counts seconds since midnight, so it drops back to about 0 when the day rolls
        ' over.
        StartTime = Microsoft.VisualBasic.Timer
        Do
            DoEvent()
            ' On rollover the start is moved back one day (86400 s) so the elapsed time stays
            ' continuous; for example, a start of 86399.5 becomes -0.5, and with Secs = 1 the loop
            ' ends once Timer reaches 0.5.
            If Microsoft.VisualBasic.Timer < StartTime Then StartTime = StartTime - 86400
        Loop Until Secs + StartTime <= Microsoft.VisualBasic.Timer
    End Sub

    Public Sub WaitCursor()
        If Form1 Is Nothing Then Exit Sub
        ' Sets the Wait cursor from System.Windows.Input, so Form1 is expected to accept WPF
        ' cursors; when Form1 is Nothing the call does nothing.
        Form1.Cursor = System.Windows.Input.Cursors.Wait
    End Sub

    Public Sub NoWaitCursor()
        If Form1 Is Nothing Then Exit Sub
        Form1.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    Function GetColorFromString(ByRef tStr As String) As System.Drawing.Color
        Dim i As Integer

        ' Default returned when no tag is found, including for any string shorter than 5
        ' characters, where the loop does not run.
        GetColorFromString = System.Drawing.Color.AliceBlue

        For i = 0 To tStr.Length - 5
            If tStr(i) = "[" And tStr(i + 4) = "]" Then
                ' The first "[abc]" tag found wins; each of the three characters has 48 (the code
                ' of "0") subtracted and is multiplied by 28, so "[907]" gives red 252, green 0,
                ' blue 196. Only digit characters keep each component within 0..255.
                GetColorFromString = System.Drawing.Color.FromArgb(255, (Asc(tStr(i + 1)) - 48) * 28, (Asc(tStr(i + 2)) - 48) * 28, (Asc(tStr(i + 3)) - 48) * 28)
                Exit For
            End If
        Next


    End Function


    Function MakeString(ByRef bytes() As Byte) As String
        Dim i As Integer
        Dim tStr As String = ""

        ' Reads up to the first zero byte and at most 10000 bytes; Chr maps each byte through the
        ' current ANSI code page.
        For i = 0 To 9999
            If bytes(i) = 0 Then Exit For
            tStr = tStr & Chr(bytes(i))
        Next

        MakeString = tStr
    End Function

    Function StripString(ByVal tStr As String) As String
        Dim i As Integer
        Dim tstr2 As String = ""

        ' Strings shorter than 4 characters cannot hold a 5-character tag and are returned
        ' unchanged.
        If tStr.Length < 4 Then Return tStr

        For i = 0 To tStr.Length - 5

            If tStr(i) = "[" And tStr(i + 4) = "]" Then
                ' Together with the loop's own increment this skips all five characters of a
                ' "[xxx]" tag.
                i = i + 4
            Else
                tstr2 = tstr2 & tStr(i)
            End If

        Next

        ' The first loop stops 4 characters short of the end, so this copies the tail from
        ' wherever i stopped; for "ab[123]cd" the tag skip leaves i = 7 and this appends "cd",
        ' giving "abcd".
        For i = i To tStr.Length - 1
            tstr2 = tstr2 & tStr(i)
        Next

        Return tstr2

    End Function

    'Searches for the next match based upon any of the above defined search... string 1 to 4
    ' those match parameters should be declared at the form level.
    '  Forms is the part of the screen you search
    Function NextMatch(ByRef Forms As Byte, ByRef StartPacket As Integer, ByRef L1 As String, ByRef V1 As String, ByRef O1 As Byte, ByRef L2 As String, ByRef V2 As String, ByRef O2 As Byte, ByRef L3 As String, ByRef V3 As String, ByRef O3 As Byte, ByRef L4 As String, ByRef V4 As String, ByRef O4 As Byte, ByRef Op As Byte) As Integer
        Dim i As Integer

        ' Searches forward, starting after StartPacket and ending at the last decoded packet; the
        ' result is -1 when nothing matches.
        For i = StartPacket + 1 To Decode.TotalNumberOfPackets - 1
            If Match(Forms, i, L1, V1, O1, L2, V2, O2, L3, V3, O3, L4, V4, O4, Op) Then
                NextMatch = i
                Exit Function
            End If
        Next

        'If we make it to here then we didn't find a match.

        NextMatch = -1
    End Function

    Public Function PreviousMatch(ByRef Forms As Byte, ByRef StartPacket As Integer, ByRef L1 As String, ByRef V1 As String, ByRef O1 As Byte, ByRef L2 As String, ByRef V2 As String, ByRef O2 As Byte, ByRef L3 As String, ByRef V3 As String, ByRef O3 As Byte, ByRef L4 As String, ByRef V4 As String, ByRef O4 As Byte, ByRef Op As Byte) As Integer
        Dim i As Integer
        ' Backward counterpart of NextMatch, scanning from StartPacket - 1 down to packet 0; the
        ' result is -1 when nothing matches.
        For i = StartPacket - 1 To 0 Step -1
            If Match(Forms, i, L1, V1, O1, L2, V2, O2, L3, V3, O3, L4, V4, O4, Op) Then
                PreviousMatch = i
                Exit Function
            End If

        Next

        'If we make it to here, then we didn't find one.
        PreviousMatch = -1

    End Function

    Function Match(ByRef Forms As Byte, ByRef Packet As Integer, ByRef L1 As String, ByRef V1 As String, ByRef O1 As Byte, ByRef L2 As String, ByRef V2 As String, ByRef O2 As Byte, ByRef L3 As String, ByRef V3 As String, ByRef O3 As Byte, ByRef L4 As String, ByRef V4 As String, ByRef O4 As Byte, ByRef Op As Byte) As Boolean
        Dim S() As String
        Dim i As Integer
        Dim Al1 As String
        Dim Av1 As String
        Dim xAl1 As String
        Dim xAv1 As String
        Dim p1 As Boolean
        Dim p2 As Boolean
        Dim p3 As Boolean
        Dim p4 As Boolean

        'If we make it to this point, then we have to go through the process of finding a match.
        L1 = UCase(L1)
        ' All labels and values are ByRef, so uppercasing them here also changes the caller's
        ' variables.
        L2 = UCase(L2)
        L3 = UCase(L3)
        L4 = UCase(L4)
        V1 = UCase(V1)
        V2 = UCase(V2)
        V3 = UCase(V3)
        V4 = UCase(V4)
        ' Incremented on each call, whether or not the packet matches.
        SavedVariable.TotalPacketNumber = SavedVariable.TotalPacketNumber + 1

        ' Op = 0 combines the four conditions with AND, and a condition whose label is empty
        ' counts as already met. Any other Op combines them with OR, and every condition starts
        ' unmet.
        If Op = 0 Then
            If L1 = "" Then p1 = True Else p1 = False
            If L2 = "" Then p2 = True Else p2 = False
            If L3 = "" Then p3 = True Else p3 = False
            If L4 = "" Then p4 = True Else p4 = False
        Else
            p1 = False
            p2 = False
            p3 = False
            p4 = False
        End If

        Al1 = ""
        Av1 = ""
        i = 0
        NumberOfFields = 0

        ' A packet string is a comma-separated list of alternating field names and values, for
        ' example "ADDR,12,DATA,FF".
        S = Decode.PacketStrings(Packet).Split(",")

        NumberOfFields = S.Count()

        Dim Low As Integer = 1000000
        For i = 0 To NumberOfFields - 1 Step 2
            Al1 = S(i)
            Av1 = S(i + 1)
            xAl1 = UCase(Al1)
            xAv1 = UCase(Av1)
            ' ElseIf means a field is tested against only the first condition whose label equals
            ' its name. Operator codes are 0 equal, 1 not equal, 2 less, 3 greater, 4
            ' less-or-equal and 5 greater-or-equal. Values are compared as strings, so "10" is
            ' less than "9". Once a condition is met it stays met for the rest of the fields.
            If L1 = xAl1 Then
                If O1 = 0 And xAv1 = V1 Then p1 = True
                If O1 = 1 And xAv1 <> V1 Then p1 = True
                If O1 = 3 And xAv1 > V1 Then p1 = True
                If O1 = 2 And xAv1 < V1 Then p1 = True
                If O1 = 5 And xAv1 >= V1 Then p1 = True
                If O1 = 4 And xAv1 <= V1 Then p1 = True
            ElseIf L2 = xAl1 Then
                If O2 = 0 And xAv1 = V2 Then p2 = True
                If O2 = 1 And xAv1 <> V2 Then p2 = True
                If O2 = 3 And xAv1 > V2 Then p2 = True
                If O2 = 2 And xAv1 < V2 Then p2 = True
                If O2 = 5 And xAv1 >= V2 Then p2 = True
                If O2 = 4 And xAv1 <= V2 Then p2 = True
            ElseIf L3 = xAl1 Then
                If O3 = 0 And xAv1 = V3 Then p3 = True
                If O3 = 1 And xAv1 <> V3 Then p3 = True
                If O3 = 3 And xAv1 > V3 Then p3 = True
                If O3 = 2 And xAv1 < V3 Then p3 = True
                If O3 = 5 And xAv1 >= V3 Then p3 = True
                If O3 = 4 And xAv1 <= V3 Then p3 = True
            ElseIf L4 = xAl1 Then
                If O4 = 0 And xAv1 = V4 Then p4 = True
                If O4 = 1 And xAv1 <> V4 Then p4 = True
                If O4 = 3 And xAv1 > V4 Then p4 = True
                If O4 = 2 And xAv1 < V4 Then p4 = True
                If O4 = 5 And xAv1 >= V4 Then p4 = True
                If O4 = 4 And xAv1 <= V4 Then p4 = True
            End If
        Next

        If Op = 0 Then
            If p1 And p2 And p3 And p4 Then
                Match = True
            Else
                Match = False
            End If
        Else
            If p1 Or p2 Or p3 Or p4 Then
                Match = True
            Else
                Match = False
            End If
        End If
    End Function


    Function CalcUniqueColor(ByRef str_Renamed As String) As System.Windows.Media.Brush
        Dim Cval As Integer
        Dim crc32Register As Integer
        Dim s As Short
        Dim Limit As Integer
        Dim Min As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        ' Table-driven CRC-32 style hash of the string's characters, starting from all ones. Each
        ' step XORs the low byte with the next character to pick a table entry, shifts the
        ' register right 8 bits and XORs in that entry.
        crc32Register = -1
        Dim I As Integer
        For I = 1 To Len(str_Renamed)
            s = crc32Register And 255 Xor Asc(Mid(str_Renamed, I, 1))
            ' Masking before and after the integer division turns the signed division into a
            ' logical shift right by 8 bits, so the sign bit does not spread.
            crc32Register = (crc32Register And -256) \ &H100 And &HFFFFFF
            crc32Register = crc32Register Xor crc32Table(CInt(s))
        Next I

        ' The inverted register is split into bytes: the variable b takes bits 0-7, g bits 8-15
        ' and r bits 16-23.
        Cval = Not (crc32Register)
        b = Cval And 255
        g = (Cval / 256) And 255
        r = (Cval / 256 ^ 2) And 255


        ' Capping each component at 200 keeps the colour from getting close to white, so equal
        ' strings always produce the same mid-range colour.
        Limit = 200
        Min = 0
        'Red
        If r > Limit Then r = Limit
        If g > Limit Then g = Limit
        If b > Limit Then b = Limit
        If r < Min Then r = Min
        If g < Min Then g = Min
        If b < Min Then b = Min

        ' The components are passed in b, g, r order, so the lowest hash byte becomes the red
        ' channel.
        CalcUniqueColor = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, b, g, r))


    End Function

    ''' <summary>
    ''' Same hash and capping as CalcUniqueColor, returned as a System.Drawing colour, so a string
    ''' gets the same colour in both drawing systems.
    ''' </summary>
    Function CalcUniqueColorDrawing(ByRef str_Renamed As String) As System.Drawing.Color
        Dim Cval As Integer
        Dim crc32Register As Integer
        Dim s As Short
        Dim Limit As Integer
        Dim Min As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        crc32Register = -1
        Dim I As Integer
        For I = 1 To Len(str_Renamed)
            s = crc32Register And 255 Xor Asc(Mid(str_Renamed, I, 1))
            crc32Register = (crc32Register And -256) \ &H100 And &HFFFFFF
            crc32Register = crc32Register Xor crc32Table(CInt(s))
        Next I

        Cval = Not (crc32Register)
        b = Cval And 255
        g = (Cval / 256) And 255
        r = (Cval / 256 ^ 2) And 255


        Limit = 200
        Min = 0
        'Red
        If r > Limit Then r = Limit
        If g > Limit Then g = Limit
        If b > Limit Then b = Limit
        If r < Min Then r = Min
        If g < Min Then g = Min
        If b < Min Then b = Min

        CalcUniqueColorDrawing = System.Drawing.Color.FromArgb(255, b, g, r)


    End Function
    Sub LogInit()
        On Error GoTo Nofile

        ' Logging is turned on only when logit.txt can be opened. If it is missing, the error
        ' jumps to Nofile and LogIt stays False. When it exists, log.txt is truncated and a header
        ' line is written.
        FileOpen(1, "logit.txt", OpenMode.Input)
        FileClose(1)
        FileOpen(1, "log.txt", OpenMode.Output)
        PrintLine(1, Str(GetTickCount()) & "  " & "Log File Initialized.")
        FileClose(1)
        LogIt = True
        On Error GoTo 0
        Exit Sub

Nofile:
        LogIt = False


    End Sub

    Sub Log(ByRef TStr As String)
        ' Each line is appended to log.txt with a tick-count stamp; file number 1 is opened and
        ' closed on each call.
        If LogIt = False Then Exit Sub
        FileOpen(1, "log.txt", OpenMode.Append)
        PrintLine(1, Str(GetTickCount()) & "  " & TStr)
        FileClose(1)
    End Sub
    Public Sub DelayMS(ByRef delay As Integer)
        Dim k As Integer
        k = GetTickCount()

        ' Busy-waits while pumping window events, so the UI stays responsive and event handlers
        ' can run during the delay.
        While (GetTickCount() - k) < delay
            DoEvent()
        End While
    End Sub
    Public Sub DelayMSNoBreak(ByRef delay As Integer)
        Dim k As Integer
        k = GetTickCount()

        ' Spins without pumping events, so the window does not respond until the delay has passed.
        Do
        Loop Until (GetTickCount() - k) >= delay
    End Sub

    Sub PlaySound()
        Dim i As Integer
        Dim s As String
        If SavedVariable.Initialized = False Then Exit Sub

        s = My.Application.Info.DirectoryPath & "\click.wav"

        ' Only SND_NODEFAULT is passed, without SND_ASYNC, so the call waits until click.wav
        ' finishes, and a missing file plays nothing instead of the default sound.
        i = sndPlaySound(s, SND_NODEFAULT)

        If i = 0 Then
        End If
    End Sub
    Sub PlayCalComplete()
        Dim i As Integer
        Dim s As String
        If SavedVariable.Initialized = False Then Exit Sub

        s = My.Application.Info.DirectoryPath & "\complete.wav"

        ' SND_ASYNC returns at once while complete.wav plays in the background.
        i = sndPlaySound(s, SND_ASYNC Or SND_NODEFAULT)

        If i = 0 Then
        End If
    End Sub

    Public Function PixelGivenADCCount(ByRef ADCCount As Single, Channel As Integer, ByRef PixelHeight As Short, ByRef NumberOfDiv As Short, ByVal Limit As Boolean) As Integer
        ' Returns 0 (the function's default) when settings are not initialized or PixelHeight is
        ' 0, which also guards against division by zero below.
        If SavedVariable.Initialized = False Then Exit Function

        If PixelHeight = 0 Then Exit Function

        Dim Volts As Single

        Volts = VoltsGivenADCCount(ADCCount, Channel)
        PixelGivenADCCount = PixelGivenVolts(Volts, Channel, PixelHeight, NumberOfDiv)

        If Limit = True Then
            If PixelGivenADCCount < 0 Then
                PixelGivenADCCount = 0
            End If

            ' With Limit set, the pixel is clamped to the drawable rows 0..PixelHeight-1.
            If PixelGivenADCCount >= PixelHeight Then PixelGivenADCCount = PixelHeight - 1
        End If

    End Function

    Public Function PixelGivenVolts(ByRef Volts As Single, Channel As Integer, ByRef PixelHeight As Short, ByRef NumberOfDiv As Short) As Integer
        Dim VoltsPerDiv As Single
        Dim VoltsPerScreen As Single
        Dim RetVal As Integer
        Dim LeftPosition As Single


        ' Voltages are clamped to ±60 before being scaled.
        If Volts > 60 Then Volts = 60
        If Volts < -60 Then Volts = -60

        If Channel = 1 Then
            VoltsPerDiv = SavedVariable.ScopeVoltsPerDiv1
            LeftPosition = CSng(SavedVariable.CH1LeftPosition / 100)
        Else
            VoltsPerDiv = SavedVariable.ScopeVoltsPerDiv2
            LeftPosition = CSng(SavedVariable.CH2LeftPosition / 100)
        End If

        VoltsPerScreen = VoltsPerDiv * SavedVariable.NumberOfDiv
        ' Stored in shared state before the zero check below, so VoltsGivenPixel and other readers
        ' see the latest scale; the screen height is taken from SavedVariable.NumberOfDiv.
        SavedVariable.VoltsPerPixel = VoltsPerScreen / PixelHeight

        If VoltsPerDiv = 0 Then Exit Function

        'This is in pixels
        Dim temp As Double = (PixelHeight / 2) - (Volts / SavedVariable.VoltsPerPixel)

        ' The channel's left position setting is divided by 100 to give volts, then converted to a
        ' pixel shift.
        Dim tempoffset As Single = CSng(LeftPosition / SavedVariable.VoltsPerPixel)

        RetVal = CInt(temp + tempoffset)
        PixelGivenVolts = RetVal

    End Function

    Function PixelGivenSample(ByRef Sample As Long) As Integer
        Dim test1 As Double
        If SavedVariable.TScale <> 0 Then

            test1 = (Sample - SavedVariable.TStartingSample) / SavedVariable.TScale
        Else
            ' A zero time scale pushes every sample to pixel 100000.
            test1 = 100000
        End If

        ' Results beyond ±1000000 are clamped before CInt, which keeps the conversion from
        ' overflowing. For example, TStartingSample 1000, TScale 2 and Sample 1100 give pixel 50.
        If test1 > 1000000 Then
            PixelGivenSample = 100000
        ElseIf test1 < -1000000 Then
            PixelGivenSample = 0
        Else
            PixelGivenSample = CInt(test1)
        End If
    End Function

    Function SampleGivenPixel(ByRef Pixel As Integer) As Double
        ' Inverse of PixelGivenSample: pixel 50 with TScale 2 and TStartingSample 1000 gives
        ' sample 1100.
        SampleGivenPixel = (Pixel * SavedVariable.TScale) + SavedVariable.TStartingSample
    End Function
    Public Function VoltsGivenADCCount(ByRef ADCCount As Single, Channel As Integer) As Single
        Dim Volts As Single
        If Channel = 1 Then
            ' Counts run from high volts to low: with range 10 and offset 0, count 0 gives about
            ' +4.99 V and count 1023 gives -5 V, so each count is range/1024 volts.
            Volts = ((SavedVariable.VoltageCapturedRange_CH1 * (1023 - CDbl(ADCCount))) / 1024) - SavedVariable.VoltageCapturedRange_CH1 / 2 + SavedVariable.VoltageCapturedOffset_CH1
            ' For a x10 probe the result is scaled by the fixed factor shown, and CountGivenVolts
            ' divides by the same factor.
            If SavedVariable.CH1ProbeX = 10 Then Volts = Volts * 1.10304 * 10
        Else
            Volts = ((SavedVariable.VoltageCapturedRange_CH2 * (1023 - CDbl(ADCCount))) / 1024) - SavedVariable.VoltageCapturedRange_CH2 / 2 + SavedVariable.VoltageCapturedOffset_CH2
            If SavedVariable.CH2ProbeX = 10 Then Volts = Volts * 1.10304 * 10
        End If
        VoltsGivenADCCount = Volts

    End Function

    ''' <summary>
    ''' Volts is divided for a x10 probe, leaving the caller's value as it is. The result is always 0..255. Any
    ''' exception returns mid-scale 128.
    ''' </summary>
    Public Function CountGivenVolts(ByVal Volts As Single, Channel As Integer) As Single
        Dim ADCCount As Single
        Dim capturedOffset As Single

        Try
            If Channel = 1 Then
                capturedOffset = SavedVariable.VoltageCapturedRange_CH1 / 2 + SavedVariable.VoltageCapturedOffset_CH1
                If SavedVariable.CH1ProbeX = 10 Then Volts = Volts / 1.10304 / 10
                ' Eight-bit scale: with range 10 and offset 0, 0 V gives 255 - 5/10*256 = 127.
                ADCCount = 255 - (Volts + capturedOffset) / SavedVariable.VoltageCapturedRange_CH1 * 256

                If ADCCount > 255 Then ADCCount = 255
                If ADCCount < 0 Then ADCCount = 0
            Else
                capturedOffset = SavedVariable.VoltageCapturedRange_CH2 / 2 + SavedVariable.VoltageCapturedOffset_CH2
                If SavedVariable.CH2ProbeX = 10 Then Volts = Volts / 1.10304 / 10
                ADCCount = 255 - (Volts + capturedOffset) / SavedVariable.VoltageCapturedRange_CH2 * 256

                If ADCCount > 255 Then ADCCount = 255
                If ADCCount < 0 Then ADCCount = 0
            End If
            ' Although the function is declared As Single, the value is rounded to a whole count
            ' here.
            Return CLng(ADCCount) And 255
        Catch ex As Exception
            Return 128
        End Try
    End Function
    Public Function VoltsGivenPixel(ByRef Pixel As Integer, ByRef voltsperdiv As Single, ByRef voltoffset As Single, ByRef PixelHeight As Short, ByRef NumberOfDiv As Short) As Single
        Dim VoltsPerScreen As Single
        Dim middlepeak As Integer


        VoltsPerScreen = voltsperdiv * SavedVariable.NumberOfDiv

        ' Recomputes and stores the shared VoltsPerPixel, just as PixelGivenVolts does.
        SavedVariable.VoltsPerPixel = VoltsPerScreen / PixelHeight

        ' CInt rounds half to even, so for an odd PixelHeight the middle row can differ by one
        ' from the integer halving used elsewhere.
        middlepeak = CInt(PixelHeight / 2)


        ' Inverse of PixelGivenVolts without its left-position shift: with 0.02 V per pixel and
        ' height 400, pixel 150 gives (400 - 150 - 200) * 0.02 = 1 V, less voltoffset.
        VoltsGivenPixel = ((PixelHeight - Pixel - middlepeak) * SavedVariable.VoltsPerPixel) - voltoffset

    End Function
    Public Function VoltsGivenSample(ByVal Sample As Long, ByVal Channel As Integer)
        Dim Answer1 As Single
        Dim ADC1 As Integer
        Dim ADC2 As Integer

        ' Both channel arrays are read at Sample, whichever channel is requested.
        ADC1 = LoggedDataCH1(Sample)
        ADC2 = LoggedDataCH2(Sample)

        If Channel = 1 Then
            Answer1 = VoltsGivenADCCount(CSng(ADC1), Channel)
            VoltsGivenSample = Answer1
        Else
            Answer1 = VoltsGivenADCCount(CSng(ADC2), Channel)
            VoltsGivenSample = Answer1
        End If

    End Function
    Public Function AnalogValueScaled(ByRef Volts As Single, ByRef Slope As Single, ByRef Offset As Single) As Single
        ' Linear scaling: Volts 2, Slope 3 and Offset 1 give 7.
        AnalogValueScaled = (Volts * Slope) + Offset
    End Function

    Sub SaveAsMenuRoutine()
        Dim x As Byte
        Dim c As Integer
        Dim d As Byte
        Dim i As Integer
        Dim data() As Byte
        Dim Loi As Integer
        Dim l As Integer
        Dim u As Integer
        Dim tfile As String
        Dim zoomPoint As Integer
        Dim Zoomed As Integer

        ' Any error from here on, including in WriteData, restores the cursor and shows the error
        ' text.
        On Error GoTo CancelledEarly
        Dim CommonDialog1Save As New System.Windows.Forms.SaveFileDialog()

        CommonDialog1Save.CheckPathExists = True
        CommonDialog1Save.Filter = "All Files (*.*)|*.*|USBee RX Suite Capture Files (*.usbeerx)|*.usbeerx"
        ' Filter index 2 selects the capture-file filter as the default.
        CommonDialog1Save.FilterIndex = 2
        ' Cancelling the dialog exits without saving and without changing the cursor.
        If CommonDialog1Save.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If


        x = 0
        c = 0
        d = 0
        tfile = CommonDialog1Save.FileName
        Loi = 1
        l = 1
        zoomPoint = Form1.TriggerPositionScroll.Value
        Zoomed = SavedVariable.KnobValue2
        u = Zoomed
        i = 1



        WaitCursor()
        ' The path is added to the recent-file list before the data is written.
        AddRecentFileToList(tfile)
        WriteData(tfile)
        NoWaitCursor()


        Exit Sub

CancelledEarly:
        NoWaitCursor()
        MsgBox("Unable to save file: " & Err.Description, MsgBoxStyle.Exclamation)
    End Sub
    
    Sub SaveMenuRoutine()

        Dim x As Byte = 0
        Dim c As Integer = 0
        Dim d As Byte = 0
        Dim tfile As String
        Dim Loi As Integer = 1
        Dim l As Integer = 1
        Dim zoomPoint As Integer
        Dim Zoomed As Integer
        Dim u As Integer
        Dim i As Integer = 1


        ' If saving to the current name fails, the error handler opens the Save As dialog so the
        ' user can choose another path.
        On Error GoTo SaveAsMenuRoutineSentMe

        ' An empty SaveFilename means the capture has not been saved yet, so the Save As dialog is
        ' shown instead.
        If SaveFilename <> "" Then
            x = 0
            c = 0
            d = 0
            tfile = SaveFilename
            Loi = 1
            l = 1
            zoomPoint = Form1.TriggerPositionScroll.Value
            Zoomed = SavedVariable.KnobValue2
            u = Zoomed
            i = 1


            WaitCursor()
            AddRecentFileToList(tfile)
            WriteData(tfile)
            NoWaitCursor()
        Else
            SaveAsMenuRoutine()

        End If

        Exit Sub

SaveAsMenuRoutineSentMe:
        SaveAsMenuRoutine()

    End Sub
End Module
