Namespace Win32.Hooks
''' <summary>
''' Stand-in for a thread CBT hook (SetWindowsHookEx with WH_CBT), which only Windows offers. Nothing
''' is hooked here, so the events never fire and message boxes keep their standard look.
''' </summary>
Public Class CbtHook
    Public Event WindowCreated(ByVal sender As Object, ByVal e As CbtEventArgs)
    Public Event WindowDestroyed(ByVal sender As Object, ByVal e As CbtEventArgs)
    Public Event WindowActivated(ByVal sender As Object, ByVal e As CbtEventArgs)
End Class

''' <summary>
''' The window a CBT hook code is about, and whether it is a dialog window (a message box).
''' </summary>
Public Class CbtEventArgs
    Inherits EventArgs

    Public ReadOnly Handle As IntPtr
    Public ReadOnly IsDialogWindow As Boolean
End Class
End Namespace
