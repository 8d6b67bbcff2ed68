Imports System.IO.Ports
Imports Microsoft.Win32

Module SerialPort


    Public MySerialPort As System.IO.Ports.SerialPort

    ' return an array of all of the serial port COM strings (SerialPortX)
    Function GetPortValueStrings() As String()

        Dim VIDRegKey As RegistryKey

        Dim VIDSubNames() As String
        Dim k As Integer

        ' Open the registry to query
        VIDRegKey = Registry.LocalMachine.OpenSubKey("hardware\\devicemap\\serialcomm", False)

        ' With no serialcomm key, an empty array is returned, so callers can loop over the result
        ' without a null check.
        If VIDRegKey Is Nothing Then
            Return New String() {}
        End If

        ' Get the value names (one for each installed COM port)
        VIDSubNames = VIDRegKey.GetValueNames

        Dim Current As String
        Dim SerialPortStrings() As String

        ' UBound of an empty name list is -1, so this ReDim gives an empty array. Otherwise there
        ' is one slot per value name, filled in registry enumeration order.
        ReDim SerialPortStrings(UBound(VIDSubNames))

        k = 0
        For Each Current In VIDSubNames
            ' Each slot holds the value's data, not its name. The matching in
            ' GetComPortWithProtolyzer expects that data to be the text inside a friendly name's
            ' parentheses.
            SerialPortStrings(k) = VIDRegKey.GetValue(Current)
            k += 1
        Next

        VIDRegKey.Close()
        GetPortValueStrings = SerialPortStrings

    End Function

    ' return an array of all of the serial port Friendly Name strings
    Function GetFriendlyNameStrings() As String()

        Dim VIDRegKey As RegistryKey
        Dim SubThingRegKey As RegistryKey

        Dim VIDSubNames() As String
        Dim k As Integer

        ' Open the registry to query
        VIDRegKey = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Enum\\USB\\Vid_08A9&Pid_020A&MI_00", False)

        ' With no device key, the empty result makes GetComPortWithProtolyzer return -1.
        If VIDRegKey Is Nothing Then
            Return New String() {}
        End If

        ' Get the subkey names (one for each installed device instance)
        VIDSubNames = VIDRegKey.GetSubKeyNames

        Dim Current As String
        Dim SerialPortStrings() As String

        ReDim SerialPortStrings(UBound(VIDSubNames))

        k = 0
        For Each Current In VIDSubNames
            ' Each subkey is one device instance, and its FriendlyName value fills the slot at the
            ' same index.
            SubThingRegKey = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Enum\\USB\\Vid_08A9&Pid_020A&MI_00\\" & Current, False)
            'Registry \ HKEY_LOCAL_MACHINE \ SYSTEM\CurrentControlSet\Enum\USB\Vid_08A9&Pid_020A&MI_00
            SerialPortStrings(k) = SubThingRegKey.GetValue("FriendlyName")
            k += 1
            SubThingRegKey.Close()
        Next

        VIDRegKey.Close()
        GetFriendlyNameStrings = SerialPortStrings

    End Function

    ' find the index into the PortStrings array that corresponds to the Protolyzer
    ' inputs are PortStrings from the serial port registry and the ProtolyzerString
    ' from the Friendly Name registry.  These lists were obtained before opening the port
    ' to avoid the Friendly Name list will include a Protolyzer after the port is opened
    ' also the PortString list may have other devices before opening the port not found
    ' after the port is opened.
    '
    Function GetComPortWithProtolyzer(PortStrings() As String, ProtolyzerStrings() As String) As Integer

        Dim PortCurrent As String
        Dim ProtoCurrent As String
        Dim PortNum As Double

        ' examine all serial port strings
        For Each PortCurrent In PortStrings

            ' Only whole-string equality counts. The outer loop runs over ports, so the first
            ' matching port in registry order wins.
            For Each ProtoCurrent In ProtolyzerStrings

                ' search the list of friendly names for ones containing the form:
                '
                ' Friendly Name                           Value in the serial list
                ' --------------------------------------- ------------------------
                ' FenvaVik Protolyzer Virtual COM Port (COM4) \Device\VCP2
                ' FenvaVik Protolyzer COM Port (COM16)        \Device\VCP0
                '
                ' we want to find the Friendly Name with this pattern containing the COM port number
                ' that is also matched to an enumeration (a value in the serial port registry list above)
                '
                ' if these two conditions are met, we know which COM port has the Protolyzer
                '
                If ProtoCurrent = "FenvaVik Protolyzer Virtual COM Port (" & PortCurrent & ")" Then
                    ' Mid from position 4 drops the first three characters, and Val reads the
                    ' leading digits. For example, "COM16" gives 16.
                    PortNum = Val(Mid(PortCurrent, 4))
                    Return PortNum
                End If

                If ProtoCurrent = "FenvaVik Protolyzer COM Port (" & PortCurrent & ")" Then
                    PortNum = Val(Mid(PortCurrent, 4))
                    Return PortNum
                End If

            Next

        Next

        ' Reached when no pair matches, including when either list is empty.
        Return -1

    End Function

    ' return the COM port the Protolyzer is plugged in to, or -1 if none found
    Function FindComPort() As Integer

        Dim ProtoSerialStrings() As String
        Dim ProtoFriendlyStrings() As String

        ' get list of serial port enumeration values
        ProtoSerialStrings = GetPortValueStrings()

        ' get list of friendly names for COM ports
        ProtoFriendlyStrings = GetFriendlyNameStrings()

        ' find the COM port containing the Protolyzer
        Return GetComPortWithProtolyzer(ProtoSerialStrings, ProtoFriendlyStrings)

    End Function


End Module
