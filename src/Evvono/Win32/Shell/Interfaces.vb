' COM interop declarations for the Windows shell autocomplete object. IAutoComplete and
' IAutoComplete2 attach a list source to an edit control's window handle, and IObjMgr combines
' several sources. Every method is PreserveSig, so a failure comes back as an HRESULT integer
' rather than an exception.
Imports System.Runtime.InteropServices

Namespace Win32.Shell

<ComImport(), _
Guid("00BB2761-6A77-11D0-A535-00C04FD7D062"), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IObjMgr
    ''' <summary>
    ''' Method order fixes the vtable slots and must match the native interface.
    ''' </summary>
    <PreserveSig()> Function Append(<MarshalAs(UnmanagedType.IUnknown)> ByVal punk As Object) As Integer
    <PreserveSig()> Function Remove(<MarshalAs(UnmanagedType.IUnknown)> ByVal punk As Object) As Integer
End Interface

End Namespace

Namespace Win32.Shell.AutoComplete

<ComImport(), _
Guid("00BB2762-6A77-11D0-A535-00C04FD7D062"), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IAutoComplete

    ''' <summary>
    ''' punkACL goes over as a raw IUnknown, and both strings are marshalled as wide-character
    ''' pointers.
    ''' </summary>
    <PreserveSig()> Function Init(ByVal hwndEdit As IntPtr, _
     <MarshalAs(UnmanagedType.IUnknown)> ByVal punkACL As Object, _
     <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszRegKeyPath As String, _
     <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszQuickComplete As String _
    ) As Integer
    <PreserveSig()> Function Enable(ByVal fEnable As Integer) As Integer
End Interface
<ComImport(), _
Guid("EAC04BC0-3791-11D2-BB95-0060977B464C"), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IAutoComplete2

    ''' <summary>
    ''' Init and Enable are declared again before the new methods because a ComImport interface does
    ''' not take vtable slots from another interface.
    ''' </summary>
    <PreserveSig()> Function Init(ByVal hwndEdit As IntPtr, _
     <MarshalAs(UnmanagedType.IUnknown)> ByVal punkACL As Object, _
     <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszRegKeyPath As String, _
     <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszQuickComplete As String _
    ) As Integer

    ''' <summary>
    ''' The Boolean is marshalled as a four-byte integer to match the Win32 BOOL.
    ''' </summary>
    <PreserveSig()> Function Enable( _
     <MarshalAs(UnmanagedType.I4)> ByVal fEnable As Boolean) As Integer

    ''' <summary>
    ''' The flags travel as an unsigned 32-bit value.
    ''' </summary>
    <PreserveSig()> Function SetOptions( _
     <MarshalAs(UnmanagedType.U4)> ByVal dwFlags As AutoCompleteOptions _
    ) As Integer

    ''' <summary>
    ''' ByRef lets the object write its current flags back into the caller's variable.
    ''' </summary>
    <PreserveSig()> Function GetOptions( _
     <MarshalAs(UnmanagedType.U4)> ByRef dwFlags As AutoCompleteOptions) _
      As Integer
End Interface

End Namespace
