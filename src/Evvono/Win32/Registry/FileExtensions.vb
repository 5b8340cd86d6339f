Namespace Win32.Registry
''' <summary>
''' Registers file types in HKEY_CLASSES_ROOT: ".ext" names the file type "extfile", which holds
''' the description, the icon ("file,index") and, when given, the command that opens the files.
''' </summary>
Public Class FileExtensions

    Public Shared Sub Register(ByVal Extension As String, ByVal Description As String, ByVal OpenCommand As String, ByVal DefaultIcon As String)
        Dim FileType As String = Extension & "file"
        Dim Root As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Root.CreateSubKey("." & Extension).SetValue("", FileType)
        Dim TypeKey As Microsoft.Win32.RegistryKey = Root.CreateSubKey(FileType)
        TypeKey.SetValue("", Description)
        TypeKey.CreateSubKey("DefaultIcon").SetValue("", DefaultIcon)
        If OpenCommand IsNot Nothing Then TypeKey.CreateSubKey("shell\open\command").SetValue("", OpenCommand)
    End Sub

End Class
End Namespace
