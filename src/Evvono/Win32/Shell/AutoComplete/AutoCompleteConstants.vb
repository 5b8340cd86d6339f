Imports System.Runtime.InteropServices

Namespace Win32.Shell.AutoComplete
''' <summary>
''' Class IDs of the shell autocomplete object and its list sources. They must match the registered
''' CLSIDs.
''' </summary>
Friend Module GUIDs
    Friend CLSID_AutoComplete As New Guid("00BB2763-6A77-11D0-A535-00C04FD7D062")
    Friend CLSID_ACLHistory As New Guid("00BB2764-6A77-11D0-A535-00C04FD7D062")
    Friend CLSID_ACListISF As New Guid("03C036F1-A186-11D0-824A-00AA005B4383")
    Friend CLSID_ACLMRU As New Guid("6756a641-de71-11d0-831b-00aa005b4383")
    Friend CLSID_ACLMulti As New Guid("00BB2765-6A77-11D0-A535-00C04FD7D062")
    Friend CLSID_ACLCustomMRU As New Guid("6756a642-de71-11d0-831b-00aa005b4383")
End Module
''' <summary>
''' Options combine with Or: AutoSuggest Or AutoAppend = &amp;H3.
''' </summary>
<Flags()> Public Enum AutoCompleteOptions
    None = &H0
    AutoSuggest = &H1
    AutoAppend = &H2
    Search = &H4
    FilterPreFixes = &H8
    UseTab = &H10
    UpDownKeyDropsList = &H20
    RtlReading = &H40
    Suggest = AutoSuggest
    ' The typed texts go into the string table through STR.Tool.GetID, so the list source already
    ' holds the recently used ones.
    RecentlyUsed = &H80
    ' The SHAutoComplete flag names, with their values.
    SHACF_FILESYSTEM = &H1
    SHACF_URLHISTORY = &H2
    SHACF_USETAB = &H8
    SHACF_FILESYS_ONLY = &H10
End Enum
End Namespace
