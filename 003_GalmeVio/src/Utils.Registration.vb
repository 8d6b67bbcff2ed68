Imports System.Drawing

Partial Module Utils

    ''' <summary>
    ''' Fills the five recent-file menu items from the per-user settings store (section "Recent",
    ''' keys F1 to F5, default empty). An item with no stored path is collapsed so it takes no space
    ''' in the menu, and any non-empty entry is shown with the path as its header.
    ''' </summary>
    Public Sub FillRecentFileMenu()
        Form1.File1.Header = GetSetting("galmevio", "Recent", "F1", "")
        Form1.File2.Header = GetSetting("galmevio", "Recent", "F2", "")
        Form1.File3.Header = GetSetting("galmevio", "Recent", "F3", "")
        Form1.File4.Header = GetSetting("galmevio", "Recent", "F4", "")
        Form1.File5.Header = GetSetting("galmevio", "Recent", "F5", "")
        If Form1.File1.Header = "" Then
            Form1.File1.Visibility = Windows.Visibility.Collapsed
        Else
            Form1.File1.Visibility = Windows.Visibility.Visible
        End If
        If Form1.File2.Header = "" Then
            Form1.File2.Visibility = Windows.Visibility.Collapsed
        Else
            Form1.File2.Visibility = Windows.Visibility.Visible
        End If
        If Form1.File3.Header = "" Then
            Form1.File3.Visibility = Windows.Visibility.Collapsed
        Else
            Form1.File3.Visibility = Windows.Visibility.Visible
        End If

        If Form1.File4.Header = "" Then
            Form1.File4.Visibility = Windows.Visibility.Collapsed
        Else
            Form1.File4.Visibility = Windows.Visibility.Visible
        End If
        If Form1.File5.Header = "" Then
            Form1.File5.Visibility = Windows.Visibility.Collapsed
        Else
            Form1.File5.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Asks for a license key tied to the connected pod, and stops in demo mode before anything is
    ''' stored. Cancel in InputBox returns an empty string, which exits without saving. The default
    ''' text is not empty, so accepting it unchanged saves and checks that text. Both keys are saved
    ''' to the "Startup" section before the parameterless check runs, and they stay saved even when
    ''' it fails. The check's result sets ProFeaturesEnabled.
    ''' </summary>
    Public Sub EnterLicenseKey()
        Dim NewLicenseKey As String
        Dim RegistrationKey As String
        If DemoMode Then
            Windows.MessageBox.Show("You can not register in Demo Mode.  " + vbCr + "Please re-run the program with your USBee Pod plugged in.")
            Exit Sub
        End If
        RegistrationKey = ConvertPodIDToRegistrationKey(USBeePodID)

        NewLicenseKey = InputBox("The GalmeVio Pro can be purchased directly from us at vendor.example.  If you have not yet purchased it, please press Cancel here as we will not be able to validate your registration." + Constants.vbCrLf + Constants.vbCrLf + "If you have purchased the GalmeVio Pro, below is your Registration Key" + Constants.vbCrLf + Constants.vbCrLf + RegistrationKey + Constants.vbCrLf + Constants.vbCrLf + "Send this Registration Key plus your order details (purchaser name, email, order date) to us at support@vendor.example and we will validate your order and return your License Key." + Constants.vbCrLf + Constants.vbCrLf + "You are licensed to use this software only on unmodified hardware provided by TORSALOR, Inc. which is enforceable by USA and International laws. Violators will be prosecuted." + vbCrLf + vbCrLf + "Please Enter that License Key here to complete the registration.", "GalmeVio Pro Registration", "Enter License Key Here")
        If NewLicenseKey = "" Then
            Exit Sub
        End If
        SaveSetting("galmevio", "Startup", "RegistrationKey", RegistrationKey)
        SaveSetting("galmevio", "Startup", "LicenseKey", NewLicenseKey)
        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then
            Windows.MessageBox.Show("Thank you for using the GalmeVio Pro. Your insallation has now been registered." + vbCrLf + vbCrLf + "You are licensed to use this software only on unmodified hardware provided by TORSALOR, Inc. which is enforceable by USA and International laws. Violators will be prosecuted.")
            SavedVariable.ProFeaturesEnabled = True
        Else
            Windows.MessageBox.Show("Sorry, that is not a valid GalmeVio Pro License Key. Please contact us at support@vendor.example to purchase and receive your GalmeVio Pro License Key.")
            SavedVariable.ProFeaturesEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Follows the same flow, keyed on the computer name instead of the pod ID; it has no demo-mode
    ''' guard and saves only the license key.
    ''' </summary>
    Public Sub EnterLicenseKeyOld()
        Dim NewLicenseKey As String
        Dim RegistrationKey As String
        Dim cn As String
        cn = My.Computer.Name

        RegistrationKey = ConvertComputerNameToRegistrationKey(cn)

        NewLicenseKey = InputBox("Below is your Registration Key" + vbCrLf + vbCrLf + RegistrationKey + vbCrLf + vbCrLf + "Send this Registration Key to us at support@vendor.example and we will return your License Key." + vbCrLf + "Please Enter that License Key here to complete the registration.", "GalmeVio Pro Registration", "Enter License Key Here")
        If NewLicenseKey = "" Then
            Exit Sub
        End If
        SaveSetting("galmevio", "Startup", "LicenseKey", NewLicenseKey)

        If ThouShaltNotStealOrAreDamnedToHellSweetDreams() Then
            Windows.MessageBox.Show("Thank you for using the GalmeVio Pro.  Your insallation has now been registered.")
            SavedVariable.ProFeaturesEnabled = True
        Else
            Windows.MessageBox.Show("Sorry, that is not a valid GalmeVio Pro License Key. Please contact us at support@vendor.example to receive your GalmeVio Pro License Key.")
            SavedVariable.ProFeaturesEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Chains the two derivations: first the registration key from the name, then the license key
    ''' from that registration key.
    ''' </summary>
    Public Function ConvertComputerNameToLicenseKey(ByVal ComputerName As String) As String
        ConvertComputerNameToLicenseKey = GatherUserInformationAndSendToTORSALOR(ConvertComputerNameToRegistrationKey(ComputerName))
    End Function

    ''' <summary>
    ''' Pads the registration key with a fixed suffix when it is shorter than MaxNavigationPoints.
    ''' It then joins, as decimal text, the character codes at positions 5, 1, 7, 3 and 2, each
    ''' adjusted by a small offset. After padding the input needs at least eight characters, or the
    ''' indexing throws.
    ''' </summary>
    Public Function GatherUserInformationAndSendToTORSALOR(ByVal SneekPeek As String) As String
        Dim LicKey As String
        If SneekPeek.Length < MaxNavigationPoints Then
            SneekPeek = SneekPeek + "kwid95478dk39"
        End If
        ' Because + and - bind tighter than &, each term is computed as a number first and then
        ' joined as text.
        LicKey = Asc(SneekPeek(5)) - 1 & Asc(SneekPeek(1)) + 1 & Asc(SneekPeek(7)) + 3 & Asc(SneekPeek(3)) + 3 & Asc(SneekPeek(2)) - 8
        GatherUserInformationAndSendToTORSALOR = LicKey
    End Function

    ''' <summary>
    ''' Derives a numeric registration key from the first four characters of a name, padding names
    ''' shorter than four with a fixed suffix. position is the padded length plus 2, and it is added
    ''' to or subtracted from the character codes. For "ABCD", position is 6, giving 71, "9", 62,
    ''' 74, "8" and 65, joined as 7196274865.
    ''' </summary>
    Public Function ConvertComputerNameToRegistrationKey(ByVal ComputerName As String) As String
        Dim RegKey As String
        Dim position As Integer
        If ComputerName.Length < 4 Then
            ComputerName = ComputerName + "xYz169"
        End If
        position = ComputerName.Length + 2
        RegKey = Asc(ComputerName(1)) - 1 + position & "9" & Asc(ComputerName(2)) + 1 - position & Asc(ComputerName(0)) + 3 + position & "8" & Asc(ComputerName(3)) + 3 - position
        ConvertComputerNameToRegistrationKey = RegKey
    End Function

    ''' <summary>
    ''' Applies the same derivation to Str(PodID), which puts a leading space before non-negative
    ''' numbers, so index 0 is that space and the digits start at index 1. For PodID 1234 the text
    ''' is " 1234" and position is 7, giving 5594442847. IDs from 0 to 99 give text shorter than
    ''' four characters and are padded.
    ''' </summary>
    Public Function ConvertPodIDToRegistrationKey(ByVal PodID As Integer) As String
        Dim RegKey As String
        Dim position As Integer
        Dim sPodID As String
        sPodID = Str(PodID)
        If sPodID.Length < 4 Then
            sPodID = sPodID + "xYz169"
        End If
        position = sPodID.Length + 2
        RegKey = Asc(sPodID(1)) - 1 + position & "9" & Asc(sPodID(2)) + 1 - position & Asc(sPodID(0)) + 3 + position & "8" & Asc(sPodID(3)) + 3 - position
        ConvertPodIDToRegistrationKey = RegKey
    End Function

    'CRC Data Generation
    Public Sub CRCInit()
        ' Fills crc32Table with one entry for each byte value 0 to 255, using the reflected
        ' polynomial &HEDB88320. Each value is shifted right eight times, and the polynomial is
        ' XORed in whenever the bit shifted out was 1. The shift is emulated on a Long by clearing
        ' bit 0, dividing by 2 and masking to 31 bits.
        Dim crc32RegVar As Long
        Dim CRC32POLYNOM As Long = &HEDB88320
        Dim DivideByTwoValue As Long

        ReDim crc32Table(256)
        ' iTemp = Input number
        For iTemp As Integer = 0 To 255
            ' fill register
            crc32RegVar = iTemp
            ' arithmetic shifting
            For iTemp2 As Integer = 0 To 7
                ' The low bit is tested before the shift because it is the bit about to be
                ' dropped.
                If crc32RegVar And 1 Then
                    ' shift
                    DivideByTwoValue = (crc32RegVar And &HFFFFFFFE)
                    crc32RegVar = DivideByTwoValue \ 2 And &H7FFFFFFF
                    ' XOR
                    crc32RegVar = crc32RegVar Xor CRC32POLYNOM
                Else
                    ' shift
                    DivideByTwoValue = (crc32RegVar And &HFFFFFFFE)
                    crc32RegVar = DivideByTwoValue \ 2 And &H7FFFFFFF
                End If
            Next
            ' save CRC
            crc32Table(iTemp) = crc32RegVar
        Next
    End Sub

    ''' <summary>
    ''' Escapes text for RTF: braces become escaped control symbols, and each space becomes a group
    ''' holding a "~" whose foreground and highlight are both BGColor, so it shows as a blank cell
    ''' of that color. The group's closing brace restores the previous formatting. Mid(Str(BGColor),
    ''' 2) strips the sign space that Str adds, so BGColor 3 gives "{\cf3\highlight3 ~}". All other
    ''' characters are copied unchanged.
    ''' </summary>
    Public Function ReplaceSpaces(ByRef InS As String, ByRef BGColor As Integer) As String

        Dim j As Integer
        Dim s As String

        s = ""

        For j = 1 To Len(InS)
            If Mid(InS, j, 1) = "{" Then
                s = s & "\{ "
            ElseIf Mid(InS, j, 1) = "}" Then
                s = s & "\} "
            ElseIf Mid(InS, j, 1) = " " Then
                s = s & "{\cf" & Mid(Str(BGColor), 2) & "\highlight" & Mid(Str(BGColor), 2) & " ~}"
            Else
                s = s & Mid(InS, j, 1)
            End If
        Next
        ReplaceSpaces = s

    End Function
    ''' <summary>
    ''' Writes the matching packets as RTF, two colored rows per packet, to rtf.txt in
    ''' DefaultDataPath through file number 1, so no other file may hold that number at the time. It
    ''' then loads the file into a RichTextBox as plain text and returns that text, which is the RTF
    ''' markup itself, not rendered text.
    ''' </summary>
    Function ConvertPacketsToRTF(ByRef Index As Byte) As String
        Dim Layer As Integer
        Dim TitleS, InfoS As String
        Dim PastLen, TitleLen, InfoLen, SpaceBefore, SpaceAfter, cp, bgcolor, Pin As Integer
        Dim arr() As String
        Dim e As Long
        Dim r, g, b As Integer
        Dim PacketNum As Integer
        Dim MaxPackets As Integer
        Dim RTB As New Windows.Forms.RichTextBox

        FileOpen(1, DefaultDataPath + "rtf.txt", OpenMode.Output)
        Print(1, "{\rtf1\ansi\deff0{\fonttbl{\f0\fmodern Courier New;}}{\colortbl")
        ' The color table holds the 16 QBColor entries, so \cf and \highlight indexes 0 to 15 map
        ' to them; QBColor packs red in the low byte, green in the next and blue in the third.
        For Pin = 0 To 15
            bgcolor = QBColor(Pin)
            r = bgcolor And &HFF
            g = (Int(bgcolor / 256) And &HFF)
            b = (Int(bgcolor / 65536) And &HFF)
            Print(1, "\red" & Mid(Str(r), 2) & "\green" & Mid(Str(g), 2) & "\blue" & Mid(Str(b), 2) & ";")
        Next Pin
        Print(1, "}")

        ' \fs16 sets the font size in half-points, which is 8 pt.
        Print(1, "{\*\generator Msftedit 5.41.21.2509;}\viewkind4\uc1\pard\lang9\f0\fs16\par")
        e = 2000000000
        ' The packet bound is only a ceiling; the loop really ends when NextMatch returns -1.
        ' DoEvents keeps the window responsive during long runs.
        MaxPackets = 800000000
        ' NextMatch searches from the packet after the one it is given, so -1 starts at packet 0.
        cp = -1
        For PacketNum = 0 To MaxPackets - 1
            System.Windows.Forms.Application.DoEvents()
            If (SavedVariable.FilterOn(Index) = True) Then
                ' With the filter on, four label/value/operator criteria and the combining
                ' operator are passed; otherwise empty criteria are passed.
                cp = NextMatch(Index, cp, SavedVariable.FilterLabel1(Index), SavedVariable.FilterValue1(Index), SavedVariable.FilterOp1(Index), SavedVariable.FilterLabel2(Index), SavedVariable.FilterValue2(Index), SavedVariable.FilterOp2(Index), SavedVariable.FilterLabel3(Index), SavedVariable.FilterValue3(Index), SavedVariable.FilterOp3(Index), SavedVariable.FilterLabel4(Index), SavedVariable.FilterValue4(Index), SavedVariable.FilterOp4(Index), SavedVariable.FilterOperator(Index))
            Else
                cp = NextMatch(Index, cp, "", "", 0, "", "", 0, "", "", 0, "", "", 0, False)
            End If

            If (cp = -1) Then Exit For
            PrintLine(1, "\par ")

            ' The packet string is split on commas into alternating title and info fields. Pairs
            ' are printed for layers 0 to NumberOfFields - 3, so the last two pairs never appear;
            ' for example, 10 fields make 5 pairs, and layers 0 to 2 are printed.
            arr = Decode.PacketStrings(cp).Split(",")
            NumberOfFields = arr.Count / 2
            For Layer = 0 To NumberOfFields - 3
                ' Layer 0 shows the packet index and a time formatted from its second field
                ' instead of the raw info.
                If (Layer = 0) Then 'layer 1 should print the packet number and timestamp
                    TitleS = "Layer: " + arr((Layer * 2))
                    InfoS = "Packet:" & cp & "  Time:" & TimeString_Renamed(Val(arr((Layer * 2) + 1)))
                Else
                    TitleS = arr((Layer * 2))
                    InfoS = arr((Layer * 2) + 1)
                End If
                PastLen = Len(TitleS)
                InfoLen = Len(InfoS)
                ' The title is hashed to color index 1 to 12, which keeps 0 and the white index 15
                ' out of the layer colors.
                bgcolor = (ColorTranslator.ToOle(CalcUniqueColorDrawing(TitleS)) Mod 12) + 1
                ' The title row draws white text on the layer color. When the info is longer, the
                ' title is centered with "~" padding drawn in the layer color on itself, which
                ' makes it invisible. Title "ACK" with info "Data 0x12" leaves 6 extra columns: 3
                ' before and 3 after.
                If (PastLen >= InfoLen) Then 'this is overflowing
                    Print(1, "\cf15\highlight" & Mid(Str(bgcolor), 2) & " ") 'c for foreground, h for  background color
                    Print(1, ReplaceSpaces(TitleS, bgcolor))
                Else
                    SpaceBefore = Int((InfoLen - PastLen) / 2)
                    SpaceAfter = InfoLen - PastLen - SpaceBefore
                    Print(1, "\cf" + Mid(Str(bgcolor), 2) + "\highlight" + Mid(Str(bgcolor), 2) + " ")
                    Print(1, New String("~", SpaceBefore)) 'spaces before title
                    Print(1, "\cf15\highlight" & Mid(Str(bgcolor), 2) & " ") 'c for foreground, h for background color
                    Print(1, ReplaceSpaces(TitleS, bgcolor))
                    Print(1, "\cf" + Mid(Str(bgcolor), 2) + "\highlight" + Mid(Str(bgcolor), 2) + " ")
                    Print(1, New String("~", SpaceAfter)) 'after packet title
                End If
                Print(1, " ")
            Next Layer
            PrintLine(1, "\par ")

            For Layer = 0 To NumberOfFields - 3
                If (Layer = 0) Then 'layer 1 should print the packet number and timestamp
                    TitleS = "Layer: " + arr((Layer * 2))
                    InfoS = "Packet:" & cp & "  Time:" & TimeString_Renamed(Val(arr((Layer * 2) + 1)))
                Else
                    TitleS = arr((Layer * 2))
                    InfoS = arr((Layer * 2) + 1)
                End If
                PastLen = Len(TitleS)
                InfoLen = Len(InfoS)
                bgcolor = (ColorTranslator.ToOle(CalcUniqueColorDrawing(TitleS)) Mod 12) + 1
                ' The info row puts text in the layer color on a white background and is padded
                ' the same way when the title is longer, so both rows of a layer have the same
                ' width. A title of 8 with info of 3 pads 2 before and 3 after.
                If (PastLen <= InfoLen) Then 'this is overflowing
                    Print(1, "\highlight15\cf" & Mid(Str(bgcolor), 2) & " ")
                    Print(1, ReplaceSpaces(InfoS, 15))
                Else
                    SpaceBefore = Int((PastLen - InfoLen) / 2)
                    SpaceAfter = PastLen - InfoLen - SpaceBefore
                    Print(1, "\highlight15\cf15 ")
                    Print(1, New String("~", SpaceBefore)) 'spaces before title
                    Print(1, "\highlight15\cf" & Mid(Str(bgcolor), 2) & " ")
                    Print(1, ReplaceSpaces(InfoS, 15))
                    Print(1, "\highlight15\cf15 ")
                    Print(1, New String("~", SpaceAfter)) 'after packet title
                End If
                Print(1, " ")

            Next Layer
            PrintLine(1, "\par ")
            e = SavedVariable.PacketSample

        Next PacketNum
        Print(1, "}")
        FileClose(1)

        RTB.LoadFile(DefaultDataPath + "rtf.txt", Windows.Forms.RichTextBoxStreamType.PlainText)
        Return RTB.Text

    End Function

End Module
