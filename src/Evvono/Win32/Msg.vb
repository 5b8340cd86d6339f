Namespace Win32
''' <summary>
''' Window message numbers, as Windows Forms reports them in Message.Msg.
''' </summary>
Public Enum Msg
    WM_KEYDOWN = &H100
End Enum
End Namespace
