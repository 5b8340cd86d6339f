'  Purpose  : Main class for the dialog editor
Imports Evvono
Imports Evvono.Interfaces


Namespace DLG
    Public Class Tool
        Inherits Interfaces.Tool

        ''' <summary>
        ''' Shared, so every Tool instance uses one toolbar and one property dialog. Shared
        ''' initializers run in declaration order, so PropBar must come before PropGrid.
        ''' </summary>
        Friend Shared ToolBar As New DEToolbar
        Friend Shared PropBar As New DEPropertyGrid
        Friend Shared PropGrid As PropertyGrid = PropBar.Grid

        ''' <summary>
        ''' Set to the most recently created editor by CreateNewEditor, and read by both toolbar
        ''' dialogs.
        ''' </summary>
        Friend Shared CurrentEditor As Editor
        Friend Shared InternalClipboard() As Object

        Private _DialogsFile As String
        Private _SubNodes As Evvono.Collections.NamedObjectCollection
        ''' <summary>
        ''' Open editors keyed by their title. OnEditorTitleChanged re-keys an entry, and
        ''' OnEditorClosed removes it.
        ''' </summary>
        Private _Editors As New Evvono.Collections.NamedObjectCollection(True)

        Public Sub New()
            MyBase.New("Dialog Resource")
        End Sub

        Private Function CreateNewEditor() As Editor
            Dim NewEditor As New Editor(Me)

            ' The toolbar is enabled and the new editor becomes current before it is registered.
            ' The title used as its key is the one it has at this point.
            ToolBar.Enabled = True
            CurrentEditor = NewEditor
            Me._Editors.Add(NewEditor, NewEditor.Title)

            AddHandler NewEditor.TitleChanged, AddressOf OnEditorTitleChanged
            AddHandler NewEditor.HasBeenClosed, AddressOf OnEditorClosed

            Return NewEditor
        End Function

        Private Sub AddAllNodes()
            ' Iterates a copy of the definition names. Leaves are grouped under one node per base
            ' type, and each group node is created once and cached in _SubNodes.
            Dim s As String, c As Evvono.Windows.Forms.TreeNode, col As New ArrayList(Instancer.Defs.DefinitionNames)


            For Each s In col
                If Not Instancer.Defs(s).DontSave Then
                    Dim def As Definition = Instancer.Defs(s), str As String = def.Base.ToString
                    Dim tn As Evvono.Windows.Forms.TreeNode
                    If Me._SubNodes.Contains(str) Then
                        tn = Me._SubNodes.Item(str)
                    Else
                        tn = New Evvono.Windows.Forms.TreeNode(str)
                        MyBase._RootNode.Nodes.Add(tn)
                        Me._SubNodes.Add(tn, str)
                    End If

                    Dim FoundNode As Boolean = False
                    For Each c In tn.Nodes
                        ' A leaf is added only if no sibling already has that text. Repeated calls
                        ' therefore add new definitions but never remove nodes for deleted ones.
                        If c.Text = def.Name Then
                            FoundNode = True
                            Exit For
                        End If
                    Next
                    If Not FoundNode Then
                        Dim NewNode As New Evvono.Windows.Forms.TreeNode(def.Name, MyBase._ImageOffset)
                        AddHandler NewNode.DoubleClick, AddressOf OnNodeDoubleClick
                        AddHandler NewNode.KeyDown, AddressOf OnNodeKeyDown
                        tn.Nodes.Add(NewNode)
                    End If
                End If
            Next
        End Sub

        Public Overrides ReadOnly Property NewItems() As Evvono.Windows.Forms.MenuCommand()
            Get
                Dim c(0) As Evvono.Windows.Forms.MenuCommand
                ' The image list comes from the root node's TreeView, so the root must already sit
                ' in a tree view when this is read.
                c(0) = New Evvono.Windows.Forms.MenuCommand(Me.ToolName, "Create a new empty dialog resource", _
                  Shortcut.None, New EventHandler(AddressOf OnNewDialogClick), Me._RootNode.TreeView.ImageList, Me._ImageOffset, Nothing)
                Return c
            End Get
        End Property

        Public Overrides ReadOnly Property Toolbars() As Interfaces.ToolbarDlg()
            Get
                ' The toolbar comes first and the property dialog second.
                Dim r(1) As Interfaces.ToolbarDlg
                r(0) = ToolBar
                r(1) = PropBar
                Return r
            End Get
        End Property

        Public Overrides ReadOnly Property ToolNode() As Evvono.Windows.Forms.TreeNode
            Get
                Return Me._RootNode
            End Get
        End Property

        Public Overrides Function UnInit() As Boolean
            'Clear defs
            Instancer.Defs.Clear()
            ' Dropping the group cache means the next Init starts a fresh set of group nodes.
            Me._SubNodes = Nothing
            GC.Collect()
        End Function

        Public Overrides Sub WriteXML( _
                ByVal Writer As System.Xml.XmlWriter)

            ' Written under the element name that Init searches for, which is matched
            ' case-insensitively.
            Writer.WriteElementString("DialogsFile", Me._DialogsFile)
        End Sub

        Public Overrides Function Init( _
                ByVal Basedir As String, _
                ByVal XMLNode As System.Xml.XmlNode, _
                ByVal ImageOffset As Integer) As Boolean


            'Get Our Options
            Me._SubNodes = New Evvono.Collections.NamedObjectCollection(True)
            ' The default file name applies unless the first child named DialogsFile, in any case,
            ' overrides it. The GoTo leaves the loop at that first match.
            Me._DialogsFile = "dialogs.gml"
            If Not XMLNode Is Nothing Then
                For Each x As System.Xml.XmlNode In XMLNode.ChildNodes
                    If x.Name.ToUpper = "DIALOGSFILE" Then
                        Me._DialogsFile = x.InnerText : GoTo Done_DialogsFile
                    End If
                Next
            End If
Done_DialogsFile:

            'Prepare some strings
            Dim FullDialogsFileName As String = Basedir & Me._DialogsFile
            Instancer.XMLFile = FullDialogsFileName
            Instancer.XMLPath = IO.Path.GetDirectoryName(FullDialogsFileName) & "\"

            'Read Base Definitions; a MOD without the file yet gets the defaults ReadXML would give
            GlobalOptions.WorkspaceDimensions = New Size(800, 600)
            ' Definitions come from the file if it exists, otherwise from the built-in defaults.
            ' GlobalOptions.Init runs only after they are in place.
            If IO.File.Exists(FullDialogsFileName) Then Instancer.ReadXML() Else Evvono.ComponentModel.BaseTypes.AddDefaultDefinitions()
            GlobalOptions.Init()
            ' Must be set before AddAllNodes, because each new leaf takes this image index.
            Me._ImageOffset = ImageOffset

            Me._RootNode = New Evvono.Windows.Forms.TreeNode(Me.ToolName, 1)
            AddAllNodes()

            Return True
        End Function

        Protected Overrides Sub PleaseRefresh(ByVal Editor As Interfaces.IEditor)
            ' Refreshing only adds nodes; see AddAllNodes.
            AddAllNodes()
        End Sub

        Private Sub OnEditorTitleChanged(ByVal ed As IEditor)
            ' Removing and re-adding keeps the key equal to the editor's current title.
            Me._Editors.Remove(ed)
            Me._Editors.Add(ed, ed.Title)
        End Sub

        Private Sub OnEditorClosed(ByVal ed As IEditor)
            ' The grid is cleared so it does not keep showing an object from the closed editor.
            PropGrid.SelectedObject = Nothing
            Me._Editors.Remove(ed)
        End Sub

        Private Sub OnNodeDoubleClick( _
                ByVal tv As System.Windows.Forms.TreeView, _
                ByVal Node As Evvono.Windows.Forms.TreeNode, _
                ByVal e As System.EventArgs)

            ' An open editor with this name is activated instead of opening a second one. If
            ' activation throws MissingMemberException, the entry is treated as stale and removed,
            ' and a new editor is created.
            If Me._Editors.Contains(Node.Text) Then
                Try
                    InvokeEditorActivate(Me._Editors.Item(Node.Text))
                    Exit Sub
                Catch ex As MissingMemberException
                    Me._Editors.Remove(Me._Editors.Item(Node.Text))
                End Try
            End If
            Dim NewEditor As Editor = Me.CreateNewEditor
            ' The new editor is registered under its initial title before loading the type named
            ' by the node.
            NewEditor.LoadType(Node.Text)
            InvokeNewEditorCreated(NewEditor)
        End Sub

        Private Sub OnNodeKeyDown( _
                ByVal tv As System.Windows.Forms.TreeView, _
                ByVal node As Evvono.Windows.Forms.TreeNode, _
                ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim Res As DialogResult, Text As String

            If e.KeyCode = Keys.Delete Then
                Text = "Do you want to delete the dialog resource """ & node.Text & """?"
                Res = MessageBox.Show(Text, "Delete dialog resource", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If Res = DialogResult.Yes Then
                    ' Deletion is refused if another definition depends on this one; the first
                    ' dependent found is named in the warning.
                    Dim dep As String = DefinitionDependenciesSorter.FindFirstDependentOf(Instancer.Defs, node.Text)

                    If Not dep Is Nothing Then
                        Evvono.Windows.Forms.MessageBox.Show("The object """ & node.Text & """ can't be removed." & _
                          vbCrLf & "Another object (" & dep & ") depends on it.", "Delete object", _
                          Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning, Nothing, 0)
                        Exit Sub
                    End If
                    ' The definition is removed first. Then any editor open under the same name is
                    ' asked to close, the grid is cleared, and the tree node is removed.
                    Instancer.Defs.Remove(node.Text)

                    Dim OpenEditor As Editor = Me._Editors.Item(node.Text)
                    If Not OpenEditor Is Nothing Then
                        InvokeRequireEditorClose(OpenEditor)
                    End If
                    PropGrid.SelectedObject = Nothing
                    node.Remove()
                End If
            End If
        End Sub

        Private Sub OnNewDialogClick(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens an empty editor that is not tied to any tree node.
            InvokeNewEditorCreated(Me.CreateNewEditor)
        End Sub

    End Class

End Namespace
