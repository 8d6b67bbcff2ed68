' Stand-in for the outside USB HID library that 003 (GalmeVio, Proto.vb) uses, which can't be had
' here. It holds only what Proto.vb uses: the device list type (a field only) and a HID device with
' an input and an output report. No USB is reached: the device is a plain stand-in for the board,
' which keeps the last report that sets values (byte 1 nonzero) and sends those bytes back as its
' input report; a request report (byte 1 zero) changes nothing. Inputs it has no source for (supply,
' probe inputs, converters, keys) read as 0.

''' <summary>The list of USB devices of a kind; 003 only declares a field of this type.</summary>
Public Class USBDeviceList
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
