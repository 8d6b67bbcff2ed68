' Stand-in for the outside USB HID library that 003 (GalmeVio, Proto.vb) uses, which can't be had
' here. It holds only what Proto.vb uses: the device list made for a kind of device and looked up by
' vendor and product ID, the constant for HID, and a HID device with an input and an output report.
' No USB is reached: a HID list holds one stand-in board under the IDs of the board it stands in
' for (vendor &H08A9, product &H020A); a lookup with other IDs gives Nothing. The board keeps the
' last report that sets values (byte 1 nonzero) and sends those bytes back as its input report; a
' request report (byte 1 zero) changes nothing. Inputs it has no source for (supply, probe inputs,
' converters, keys) read as 0.

''' <summary>The kinds of device a USBDeviceList is made for.</summary>
Public Class CyConst
    Public Const DEVICES_HID As Byte = 1
End Class

''' <summary>The list of USB devices of a kind, made afresh on each New.</summary>
Public Class USBDeviceList
    Private ReadOnly mBoard As CyHidDevice

    Public Sub New(DeviceMask As Byte)
        If (DeviceMask And CyConst.DEVICES_HID) <> 0 Then mBoard = New CyHidDevice
    End Sub

    ''' <summary>The device with these vendor and product IDs, or Nothing.</summary>
    Default Public ReadOnly Property Item(VID As Integer, PID As Integer) As CyHidDevice
        Get
            If VID = &H8A9 And PID = &H20A Then Return mBoard
            Return Nothing
        End Get
    End Property
End Class

''' <summary>One HID report: byte 0 is the report ID, then the 64 data bytes.</summary>
Public Class CyHidReport
    Public ReadOnly DataBuf(64) As Byte
End Class

''' <summary>The HID board, with one input and one output report.</summary>
Public Class CyHidDevice
    Private Const SetValuesByte As Integer = 1

    Private ReadOnly mInputs As New CyHidReport
    Private ReadOnly mOutputs As New CyHidReport
    ' What the board holds: the data of the last report that set values.
    Private ReadOnly mState(64) As Byte

    Public ReadOnly Property Inputs As CyHidReport
        Get
            Return mInputs
        End Get
    End Property

    Public ReadOnly Property Outputs As CyHidReport
        Get
            Return mOutputs
        End Get
    End Property

    ''' <summary>Sends the output report to the board.</summary>
    Public Function WriteOutput() As Boolean
        If mOutputs.DataBuf(SetValuesByte) <> 0 Then
            Array.Copy(mOutputs.DataBuf, mState, mState.Length)
        End If
        Return True
    End Function

    ''' <summary>Reads the board's input report into Inputs.DataBuf.</summary>
    Public Function ReadInput() As Boolean
        Array.Copy(mState, mInputs.DataBuf, mState.Length)
        Return True
    End Function
End Class
