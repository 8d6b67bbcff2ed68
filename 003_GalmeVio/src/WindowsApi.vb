''' <summary>
''' The Windows API functions the program calls, and the key codes it sends through keybd_event.
''' </summary>
Partial Module Utils
    Public Const VK_MENU As Byte = &H12 ' Alt
    Public Const VK_SNAPSHOT As Byte = &H2C ' Print Screen
    Public Const KEYEVENTF_KEYUP As Integer = &H2

    Public Declare Function GetTickCount Lib "kernel32.dll" () As Integer
    Public Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
End Module
