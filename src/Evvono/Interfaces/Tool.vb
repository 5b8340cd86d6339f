Namespace Interfaces
''' <summary>
''' The base of every tool of a MOD. The program creates one instance of each tool, calls Init when a
''' MOD is opened, and shows the editors the tool announces through its events.
''' </summary>
Public MustInherit Class Tool

    ''' <summary>
    ''' The Edit values 100-107 are the ones MainFrame's Edit menu and toolbar pass. The object
    ''' clipboard actions of the dialog editor share the values of the plain ones, so the Edit menu
    ''' reaches them.
    ''' </summary>
    Public Enum Action
        Undo = 100
        Redo = 101
        Cut = 102
        Copy = 103
        Paste = 104
        Delete = 105
        SelectAll = 106
        FindReplace = 107
        Save
        SaveAs
        Print
        PrintPreview
        CutObj = Cut
        CopyObj = Copy
        PasteObj = Paste
        DeleteObj = Delete
    End Enum

    Private ReadOnly l_ToolName As String
    Protected _RootNode As Evvono.Windows.Forms.TreeNode
    Protected _ImageOffset As Integer

    Public Event NewEditorCreated(ByVal Tool As Tool, ByVal edt As IEditor)
    Public Event EditorActivate(ByVal Tool As Tool, ByVal edt As IEditor)
    Public Event RequireEditorClose(ByVal Tool As Tool, ByVal edt As IEditor)
    ''' <summary>
    ''' progress is a fraction from 0 to 1; any other value ends the progress display.
    ''' </summary>
    Public Event LoadProgress(ByVal ProcessText As String, ByVal progress As Single)

    Protected Sub New(ByVal ToolName As String)
        l_ToolName = ToolName
    End Sub

    ''' <summary>
    ''' The key of the tool's TOOL element in the MOD file.
    ''' </summary>
    Public ReadOnly Property ToolName() As String
        Get
            Return l_ToolName
        End Get
    End Property

    Public MustOverride Function Init(ByVal Basedir As String, ByVal XMLNode As System.Xml.XmlNode, ByVal ImageOffset As Integer) As Boolean
    Public MustOverride Function UnInit() As Boolean
    Public MustOverride Sub WriteXML(ByVal Writer As System.Xml.XmlWriter)
    Public MustOverride ReadOnly Property ToolNode() As Evvono.Windows.Forms.TreeNode
    Public MustOverride ReadOnly Property NewItems() As Evvono.Windows.Forms.MenuCommand()

    Public Overridable ReadOnly Property Toolbars() As ToolbarDlg()
        Get
            Return New ToolbarDlg() {}
        End Get
    End Property

    Protected Friend MustOverride Sub PleaseRefresh(ByVal edt As IEditor)

    ''' <summary>
    ''' Exceptions of the handlers reach the caller: a MissingMemberException from EditorActivate
    ''' tells the tool that its editor is gone.
    ''' </summary>
    Protected Sub InvokeNewEditorCreated(ByVal edt As IEditor)
        RaiseEvent NewEditorCreated(Me, edt)
    End Sub

    Protected Sub InvokeEditorActivate(ByVal edt As IEditor)
        RaiseEvent EditorActivate(Me, edt)
    End Sub

    Protected Sub InvokeRequireEditorClose(ByVal edt As IEditor)
        RaiseEvent RequireEditorClose(Me, edt)
    End Sub

    Protected Sub InvokeLoadProgress(ByVal ProcessText As String, ByVal progress As Single)
        RaiseEvent LoadProgress(ProcessText, progress)
    End Sub

End Class
End Namespace
