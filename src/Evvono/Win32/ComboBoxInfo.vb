' Mirrors the Win32 COMBOBOXINFO layout. The public GetComboBoxInfo fills one for a combo box
' window, giving callers its edit and list child handles.
Option Explicit
Option Strict

Namespace Win32
    Public Structure ComboBoxInfo
        Public cbSize As Integer
        Public rcItem As Evvono.Win32.API.User.Rect
        Public rcButton As Evvono.Win32.API.User.Rect
        Public stateButton As Integer
        Public hwndCombo As IntPtr
        Public hwndEdit As IntPtr
        Public hwndList As IntPtr

        <System.Runtime.InteropServices.DllImport("User32.dll", EntryPoint:="GetComboBoxInfo")> _
        Private Shared Function GetComboBoxInfo(ByVal hwndCombo As IntPtr, ByRef info As ComboBoxInfo) As Boolean
        End Function

        Public Shared Function GetComboBoxInfo(ByVal hwndCombo As IntPtr) As ComboBoxInfo
            Dim info As New Evvono.Win32.ComboBoxInfo()
            ' The native call fails unless cbSize already holds the marshalled size of the
            ' structure.
            info.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(info)
            If GetComboBoxInfo(hwndCombo, info) Then
                Return info
            Else
                ' For a structure, Nothing is a zeroed value, so a failure shows up as cbSize 0
                ' and zero handles.
                Return Nothing
            End If
        End Function
    End Structure

End Namespace
