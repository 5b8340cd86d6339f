Imports System.IO
Imports ShellLib

Namespace Windows.Forms
''' <summary>
''' A control linked to a folder: RefreshNotify is called on the UI thread whenever anything changes
''' under Folder, and under its subfolders too when RecursiveCheck is set. A FileSystemWatcher stands
''' in for the Windows shell change notices here.
''' </summary>
Public Class IFolderLinked
    Inherits System.Windows.Forms.UserControl

    Private WithEvents Watcher As New FileSystemWatcher

    Private _Folder As String
    ''' <summary>
    ''' The folder watched; Nothing stops watching.
    ''' </summary>
    Protected Property Folder() As String
        Get
            Return _Folder
        End Get
        Set(ByVal Value As String)
            _Folder = Value
            Watcher.EnableRaisingEvents = False
            If Value Is Nothing Then Exit Property
            Watcher.Path = Path.GetFullPath(Value)
            Watcher.EnableRaisingEvents = True
        End Set
    End Property

    Public Property RecursiveCheck() As Boolean
        Get
            Return Watcher.IncludeSubdirectories
        End Get
        Set(ByVal Value As Boolean)
            Watcher.IncludeSubdirectories = Value
        End Set
    End Property

    Public Overridable Sub RefreshNotify(ByVal e As NotifyEventArgs)
    End Sub

    ''' <summary>
    ''' The watcher reports on its own threads. A control without a window has nothing to show, so
    ''' the notice is dropped.
    ''' </summary>
    Private Sub Notify(ByVal Notification As ShellApi.SHCNE)
        If Not IsHandleCreated Then Exit Sub
        Try
            BeginInvoke(New Action(Of NotifyEventArgs)(AddressOf RefreshNotify), New NotifyEventArgs(New NotifyInfos(Notification)))
        Catch ex As InvalidOperationException
            ' The window went away meanwhile.
        End Try
    End Sub

    Private Sub Watcher_Created(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles Watcher.Created
        If Directory.Exists(e.FullPath) Then Notify(ShellApi.SHCNE.SHCNE_MKDIR) Else Notify(ShellApi.SHCNE.SHCNE_CREATE)
    End Sub

    Private Sub Watcher_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles Watcher.Changed
        If Directory.Exists(e.FullPath) Then Notify(ShellApi.SHCNE.SHCNE_UPDATEDIR) Else Notify(ShellApi.SHCNE.SHCNE_UPDATEITEM)
    End Sub

    ''' <summary>
    ''' Whether a deleted path was a folder can no longer be told, so it is reported as one.
    ''' </summary>
    Private Sub Watcher_Deleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles Watcher.Deleted
        Notify(ShellApi.SHCNE.SHCNE_RMDIR)
    End Sub

    Private Sub Watcher_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs) Handles Watcher.Renamed
        If Directory.Exists(e.FullPath) Then Notify(ShellApi.SHCNE.SHCNE_RENAMEFOLDER) Else Notify(ShellApi.SHCNE.SHCNE_RENAMEITEM)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Watcher.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
