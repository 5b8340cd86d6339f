' Members take the values 0 to 9 in declared order, the same numbers Windows gives the HCBT_
' codes.
Namespace Win32.Hooks
#Region " Enumerations "
Public Enum CbtHookAction
    HCBT_MOVESIZE
    HCBT_MINMAX
    HCBT_QS
    HCBT_CREATEWND
    HCBT_DESTROYWND
    HCBT_ACTIVATE
    HCBT_CLICKSKIPPED
    HCBT_KEYSKIPPED
    HCBT_SYSCOMMAND
    HCBT_SETFOCUS
End Enum
#End Region
End Namespace
