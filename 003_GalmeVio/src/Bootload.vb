' Reflashes a device from a hex text file chosen by configuration number, then restarts the Proto
' module. PickConfig drives the whole sequence. It enters the bootloader, then handles each later
' line of the file as one row: thirteen SetDataCommand packets and then one ProgramRowCommand
' carrying the last bytes and the row address. Rows 48 to 255 that no line touched are erased, and
' then the bootloader is exited. Every command shares the module's TxBuffer and RxBuffer, so these
' calls must run one after another.
Imports System.IO
Module Bootload


    Private InputText As String
    Private CurrentBlock As Integer
    Private ArrayValue As Integer
    Private RowValue As Integer
    Private InputFileAsString As String
    Private tChecksum As Integer

    ''' <summary>
    ''' Each command rewrites only its own header, payload and checksum bytes. BulkOut is given an
    ''' explicit length, so bytes left from an earlier, longer packet are not sent.
    ''' </summary>
    Dim TxBuffer(512) As Byte '0 default to 512 byte packet size
    Dim RxBuffer(512) As Byte


    Public Sub PickConfig(ByVal config As Integer)

        ' Indexed by row number. The array bound is inclusive, so 0 through 256 are valid and the
        ' parsed row can index it directly.
        Dim tarray(256) As Boolean
        For lcv As Integer = 48 To 255
            tarray(lcv) = False
        Next


        Dim protocfile As String = Proto.GetDebugCenterDataFilename(config)
        Dim rawdataFile As New FileStream(protocfile, FileMode.Open, System.IO.FileAccess.Read)
        Dim rawdataSTREAM As New StreamReader(rawdataFile)
        ' The first line is read only to skip it and is never programmed.
        InputText = rawdataSTREAM.ReadLine
        Dim Flag As Boolean
        EnterBootloader()
        Flag = True
        Dim LineProgrammed As Integer
        While Flag
            InputText = rawdataSTREAM.ReadLine
            ' At end of file ReadLine returns Nothing, which compares equal to "" here, so a blank
            ' line and end of file both stop programming.
            If InputText = "" Then Exit While
            ' All thirteen 21-byte blocks must be latched before ProgramRowCommand sends the final
            ' 15 bytes and commits the row.
            For Block As Integer = 0 To 12
                SetDataCommand(Block, InputText)
            Next
            ProgramRowCommand(InputText)
            ' The row number is taken from hex characters 4 to 7, so "0030" gives 48, the same
            ' field ProgramRowCommand sends.
            LineProgrammed = Val("&h" & (Mid(InputText, 4, 4)))
            tarray(LineProgrammed) = True 'record that we just programmed this line
        End While
        'go back and erase the lines we didn't hit....
        For lcv As Integer = 48 To 255
            ' Any row in range that no line programmed is erased, so older data is not left
            ' behind.
            If tarray(lcv) = False Then

                EraseRowCommand(lcv)

            End If
        Next

        ExitBootloader()
        rawdataSTREAM.Close()
        rawdataFile.Close()
        ' Gives the device time to restart after leaving the bootloader before Proto
        ' reinitializes.
        Utils.DelayMS(2000)

        Proto.InitProtolyzer()

    End Sub 'PickConfig

    Public Sub EnterBootloader()

        TxBuffer(0) = 8
        TxBuffer(1) = 1
        TxBuffer(2) = &H38 'ENTER_BTLDR
        TxBuffer(3) = 0
        TxBuffer(4) = 0
        TxBuffer(5) = &HC7 'ENTER_BTLDR_ONE
        TxBuffer(6) = &HFF
        TxBuffer(7) = &H17 'EOP_ID 
        BulkOut(1, 8, TxBuffer(0))
        BulkIn(1, 255, RxBuffer(0))
    End Sub

    Sub ExitBootloader()
        TxBuffer(0) = &H8
        TxBuffer(1) = &H1
        TxBuffer(2) = &H3B 'EXIT_BTLDR
        TxBuffer(3) = &H1
        TxBuffer(4) = &H0
        TxBuffer(5) = &H0
        TxBuffer(6) = &HC3 'EXIT_BTLDR_ONE
        TxBuffer(7) = &HFF
        TxBuffer(8) = &H17 'EOP_ID 
        BulkOut(1, 9, TxBuffer(0))

    End Sub

    Public Sub SetDataCommand(ByVal Block As Integer, ByVal InputText As String)
        'This command copies data from the buffer, sent by the host, to the data latches.
        TxBuffer(0) = &H8
        TxBuffer(1) = &H1
        TxBuffer(2) = &H37 'SET_DATA
        TxBuffer(3) = &H15
        TxBuffer(4) = &H0
        TxBuffer(28) = &H17 'EOP_ID 
        Dim accumChecksum As Integer
        accumChecksum = &H4D 'Sum of "1"s
        Dim Count As Integer
        For Count = 0 To 20
            Dim index As String
            Dim value As Double
            ' Each block spans 42 hex characters, and the data starts at character 12. For
            ' example, Block 1 with Count 0 reads characters 54 to 55.
            index = Mid(InputText, Count * 2 + Block * 42 + 12, 2)
            value = Val("&h" & index)
            accumChecksum += value
            TxBuffer(Count + 5) = value
        Next
        ' Negating the sum makes it a two's complement, which is split into low and high bytes.
        ' For example, a sum of &H1234 becomes bytes &HCC and &HED.
        accumChecksum = -accumChecksum 'Twos complement
        TxBuffer(26) = accumChecksum And &HFFS
        TxBuffer(27) = (accumChecksum >> 8) And &HFFS
        BulkOut(1, 29, TxBuffer(0))
        BulkIn(1, 255, RxBuffer(0))

    End Sub

    Public Sub ProgramRowCommand(ByVal InputText As String)
        'This command writes the data in the four data latches into program store memory.
        Dim i As Integer
        ' Block 13 comes after the thirteen blocks sent by SetDataCommand, so its 15 bytes start
        ' at character 558.
        i = 13
        TxBuffer(0) = &H8
        TxBuffer(1) = &H1
        TxBuffer(2) = &H39 'PROGRAM_ROW
        TxBuffer(3) = &H12
        TxBuffer(4) = &H0
        TxBuffer(25) = &H17 'EOP_ID 
        Dim InputTextFlash As String
        Dim InputTextRow As String
        ' Characters 2 to 3 hold the flash field and characters 4 to 7 hold the row, read as hex.
        InputTextFlash = Mid(InputText, 2, &H2)
        InputTextRow = Mid(InputText, 4, &H4)
        Dim doubleFlash, doubleRow As Double
        doubleFlash = Val("&h" & InputTextFlash)
        doubleRow = Val("&h" & InputTextRow)
        TxBuffer(5) = doubleFlash And &HFFL
        TxBuffer(6) = doubleRow And &HFFL
        TxBuffer(7) = (doubleRow >> 8) And &HFFL
        Dim accumChecksum As Integer
        accumChecksum = &H4C 'Sum of "1"s
        accumChecksum += TxBuffer(5) 'Flash
        accumChecksum += TxBuffer(6) 'Row_LSB
        accumChecksum += TxBuffer(7) 'Row_MSB
        Dim Count As Integer
        For Count = 0 To 14

            Dim index As String
            Dim value As Double
            index = Mid(InputText, Count * 2 + i * 42 + 12, 2)
            value = Val("&h" & index)
            accumChecksum += value
            TxBuffer(Count + 8) = value
        Next
        accumChecksum = -accumChecksum 'Twos complement
        TxBuffer(23) = accumChecksum And &HFFS
        TxBuffer(24) = (accumChecksum >> 8) And &HFFS
        BulkOut(1, 26, TxBuffer(0))
        BulkIn(1, 255, RxBuffer(0))
    End Sub

    Public Sub EraseRowCommand(ByVal Row As Integer)
        'This command erases a row from program store memory.

        TxBuffer(0) = &H8
        TxBuffer(1) = &H1
        TxBuffer(2) = &H34 'ERASE_ROW
        TxBuffer(3) = &H3
        TxBuffer(4) = &H0

        TxBuffer(5) = &H0 'Control value - Reserved
        ' Row 48 is sent as LSB &H30 and MSB &H00.
        TxBuffer(6) = Row And &HFFS 'Row LSB
        TxBuffer(7) = (Row >> 8) And &HFFS 'Row MSB
        TxBuffer(10) = &H17 'EOP_ID 
        Dim accumChecksum As Integer = &H38 'Sum of "1"s
        accumChecksum += TxBuffer(5)
        accumChecksum += TxBuffer(6)
        accumChecksum += TxBuffer(7)
        accumChecksum = -accumChecksum 'Twos complement
        TxBuffer(8) = accumChecksum And &HFFS
        TxBuffer(9) = (accumChecksum >> 8) And &HFFS
        ' Eleven bytes: a five-byte header, three data bytes, two checksum bytes and the end
        ' marker.
        BulkOut(1, 11, TxBuffer(0))
        BulkIn(1, 255, RxBuffer(0))
    End Sub

End Module
