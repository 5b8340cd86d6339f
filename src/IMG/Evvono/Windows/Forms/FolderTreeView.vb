' Shows the folders under BaseFolder in a TreeView and lets the user browse, create, rename,
' delete and move folders, and move or import images into them. Subfolders load lazily: a node
' with subfolders gets an empty placeholder child, which BeforeExpand replaces with real nodes
' read from disk, and each real node's Tag holds its full path. Deleting, renaming and moving a
' folder end with Refresh, which rebuilds the tree and reselects the previous node by its label
' path through NodeByPath. InDragDrop and CurDragDrop let a drag move the selection as feedback
' without raising SelectedFolderChanged and restore it afterwards, while InCreation holds off
' shell notifications during a create or rename.
Imports System.IO
Imports System.Windows.Forms
Imports Crownwood.DotNetMagic
Imports Crownwood.DotNetMagic.Menus

Namespace Evvono.Windows.Forms
Public Class FolderTreeView

    ''' <summary>
    ''' CurrentFolder is the folder about to be selected and PreviousFolder the one selected now;
    ''' either is an empty string when its node is missing or untagged.
    ''' </summary>
    Public Delegate Sub SelectedFolderChangedEventHandler(ByVal CurrentFolder As String, ByVal PreviousFolder As String)
    Public Event SelectedFolderChanged As SelectedFolderChangedEventHandler
    Public Delegate Sub ChangeDetectedEventHandler()
    ''' <summary>
    ''' Raised at the end of each shell notification that RefreshNotify does not ignore.
    ''' </summary>
    Public Event ChangeDetected As ChangeDetectedEventHandler

    Private Sub FolderView(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Selecting the node goes through BeforeSelect, which raises SelectedFolderChanged for it.
        Folders.SelectedNode = _RightClickNode
    End Sub

    Private Sub FolderDelete(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The root is the base folder itself and cannot be deleted from here.
        If _RightClickNode Is Folders.Nodes(0) Then Exit Sub
        If MessageBox.Show("Do you really want to delete this folder?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        ' Deletes the folder with all its files and subfolders; the following Refresh reselects by
        ' path, so the deepest surviving ancestor of the deleted node ends up selected.
        System.IO.Directory.Delete(_RightClickNode.Tag.ToString, True)
        Refresh()
    End Sub

    Private Sub FolderAddImgs(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ofd As New OpenFileDialog
        ofd.CheckFileExists = True
        ofd.DefaultExt = ".bmp"
        ofd.Multiselect = True
        ofd.Filter = "All Supported Image Formats|*.bmp;*.jpg;*.tga;*.png;*.jpeg|Windows Bitmap (*.bmp)|*.bmp|Joint Photographic Experts Group (*.jpg, *.jpeg)|*.jpg;*.jpeg|Portable Network Graphics (*.png)|*.png|Targa (*.tga)|*.tga"
        ofd.FilterIndex = 0
        ofd.RestoreDirectory = True
        ofd.Title = "Add images"
        If ofd.ShowDialog = DialogResult.OK Then
            For Each f As String In ofd.FileNames
                ' Each chosen file is handed to IMG.Tool.AddAndConvertImage with the right-clicked
                ' folder as its destination.
                IMG.Tool.AddAndConvertImage(f, _RightClickNode.Tag.ToString, Nothing)
            Next
        End If
    End Sub

    Private Sub FolderCreateSub(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Set before the folder is created so that the shell notification for it does not refresh
        ' the tree and drop the node being edited; AfterLabelEdit clears it.
        InCreation = True
        Dim NewName As String = "New Folder"
        While (Directory.Exists(System.IO.Path.Combine(_RightClickNode.Tag.ToString, NewName)))
            ' If "New Folder" exists this tries "New Folder(1)", then "New Folder(1)(1)", until a
            ' free name is found.
            NewName = NewName & "(1)"
        End While
        ' Expanded first, so that listing its subfolders from disk does not drop the new node.
        _RightClickNode.Expand()
        Dim n As System.Windows.Forms.TreeNode = _RightClickNode.Nodes.Add(NewName)
        n.Tag = System.IO.Path.Combine(_RightClickNode.Tag.ToString, NewName)
        Directory.CreateDirectory(n.Tag.ToString)
        n.EnsureVisible()
        ' The label edit leads to AfterLabelEdit, which renames the new directory to whatever the
        ' user types.
        n.BeginEdit()
    End Sub

    Public Sub New()

        ' Cet appel est requis par le Concepteur.
        InitializeComponent()

        RecursiveCheck = True
        ' Every handler here acts on _RightClickNode, set by MouseUp or KeyUp before the menu
        ' opens.
        With CtxMenu.MenuCommands
            .AddRange(New MenuCommand(){ _
                new MenuCommand("View","View selected folder",Shortcut.None,new EventHandler(AddressOf FolderView),Nothing,0,Nothing), _
                new MenuCommand("Delete","Delete selected folder",Shortcut.None,new EventHandler(AddressOf FolderDelete),Nothing,0,Nothing), _
                new MenuCommand("-",Nothing), _
                new MenuCommand("Create Subfolder","Create subfolder",Shortcut.None,new EventHandler(AddressOf FolderCreateSub),Nothing,0,Nothing), _
                new MenuCommand("Add Images...","Add images into selected folder",Shortcut.None,new EventHandler(AddressOf FolderAddImgs),Nothing,0,Nothing) _
            } _
            )
        End With
    End Sub

    ''' <summary>
    ''' Node that context-menu commands and the Delete key act on; it can differ from the selected
    ''' node.
    ''' </summary>
    Private _RightClickNode As System.Windows.Forms.TreeNode

    Private CtxMenu As New PopupMenu

    ''' <summary>
    ''' While True, BeforeSelect raises no SelectedFolderChanged, so temporary selections made
    ''' during a drag do not reload anything.
    ''' </summary>
    Friend InDragDrop As Boolean = False
    ''' <summary>
    ''' Node to return the selection to after a drag: the dragged node, or the node that was
    ''' selected when an outside drag began hovering.
    ''' </summary>
    Private CurDragDrop As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' True from the start of a create or rename until AfterLabelEdit; RefreshNotify does nothing
    ''' while it is set.
    ''' </summary>
    Private InCreation As Boolean

    Public Property BaseFolder() As String
        Get
            Return Folder
        End Get
        Set(ByVal Value As String)
            ' Nothing empties the tree instead of failing.
            If Value Is Nothing Then
                Folder = Nothing
                Folders.Nodes.Clear()
                Exit Property
            End If
            ' A missing directory throws before any state changes.
            If Not System.IO.Directory.Exists(Value) Then Throw New System.IO.IOException("The path doesn't exists")
            Folder = Value
            Refresh()
            ' Selecting the root raises SelectedFolderChanged for it.
            Folders.SelectedNode = Folders.Nodes(0)
            Folders.AllowDrop = True
        End Set
    End Property

    Private Sub RefreshTree()
        Folders.Nodes.Clear()
        Dim tn As System.Windows.Forms.TreeNode
        ' GetFullPath makes a relative base folder absolute, so every Tag built from it is a full
        ' path.
        Dim Root As String = System.IO.Path.GetFullPath(Folder)
        tn = New System.Windows.Forms.TreeNode(GetLastPart(Root))
        tn.Tag = Root
        ' The empty placeholder child makes the expand button appear; expanding replaces it with
        ' the real subfolders.
        If Directory.GetDirectories(tn.Tag.ToString).Length > 0 Then tn.Nodes.Add("")
        Folders.Nodes.Add(tn)
        ' Expanding raises BeforeExpand, which loads the first level from disk.
        tn.Expand()
    End Sub


    ''' <summary>
    ''' Node labels and the names kept when a folder or image is moved both come from this.
    ''' </summary>
    Public Shared Function GetLastPart(ByVal Path As String) As String
        ' A drive root such as "C:\" (length 3) gives "C:". Longer paths give the text after the
        ' last backslash or slash, so "C:\Images\Icons" gives "Icons".
        If Path.Length > 3 Then Return Path.Substring(Path.LastIndexOfAny("\/".ToCharArray) + 1)
        Return Path.Substring(0, 2)
    End Function


    Private Sub Folders_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Folders.BeforeExpand
        ' Children are rebuilt from disk on every expand, which removes the placeholder and picks
        ' up folders added or removed since.
        e.Node.Nodes.Clear()
        For Each path As String In Directory.GetDirectories(e.Node.Tag.ToString)
            Dim n As System.Windows.Forms.TreeNode = e.Node.Nodes.Add(GetLastPart(path))
            n.Tag = path
            Try
                ' A folder whose subfolders cannot be listed gets no placeholder and so shows no
                ' expand button.
                If Directory.GetDirectories(path).Length > 0 Then n.Nodes.Add("")
            Catch
                'Probably no access rights!!!
            End Try
        Next
    End Sub

    Private Sub Folders_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Folders.BeforeLabelEdit
        ' The root node is never renamed: it is the base folder itself.
        e.CancelEdit = e.Node Is Folders.Nodes(0)
        ' A rename also sets InCreation, so the shell notification from the rename does not
        ' refresh the tree during the edit.
        If Not e.CancelEdit Then InCreation = True
    End Sub

    ''' <summary>
    ''' A placeholder node has no Tag, so it yields an empty string like a missing node.
    ''' </summary>
    Private Function GetFolder(ByVal Node As System.Windows.Forms.TreeNode) As String
        If Node Is Nothing Then Return ""
        If Node.Tag Is Nothing Then Return ""
        Return Node.Tag.ToString
    End Function

    Private Sub Folders_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Folders.BeforeSelect
        ' BeforeSelect fires before the selection changes, so SelectedNode still holds the
        ' previous folder here.
        If Not InDragDrop Then RaiseEvent SelectedFolderChanged(GetFolder(e.Node), GetFolder(Folders.SelectedNode))
    End Sub

    Private Sub Folders_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Folders.AfterLabelEdit
        ' Cleared whether the edit is committed or cancelled.
        InCreation = False
        ' Label is Nothing when the edit was cancelled, and then the directory is left alone.
        If Not e.CancelEdit And Not e.Label Is Nothing Then
            Try
                ' The new name stays in the same parent: "C:\Images\New Folder" with label "Icons"
                ' becomes "C:\Images\Icons".
                Directory.Move(e.Node.Tag.ToString, System.IO.Path.Combine(Directory.GetParent(e.Node.Tag.ToString).FullName, e.Label))
                e.Node.EndEdit(False)
                ' The tree is rebuilt from disk so node Tags match the moved directory.
                Refresh()
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                ' On failure, a name with characters no path allows too, the edit is cancelled and
                ' reopened so the user can retry.
                e.CancelEdit = True
                MessageBox.Show("Unable to modify folder name:" & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Node.BeginEdit()
            End Try
        End If
    End Sub


    Private Sub Folders_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles Folders.ItemDrag
        If TypeOf (e.Item) Is System.Windows.Forms.TreeNode AndAlso CType(e.Item, System.Windows.Forms.TreeNode).TreeView Is Folders Then
            ' The dragged node is selected first so it is what CurDragDrop records and what
            ' DragOver starts from.
            If Not Folders.SelectedNode Is e.Item Then Folders.SelectedNode = CType(e.Item, System.Windows.Forms.TreeNode)
            CurDragDrop = Folders.SelectedNode
            ' DoDragDrop returns only after the drop or cancel, so CurDragDrop is cleared once
            ' DragDrop or DragLeave has used it.
            Folders.DoDragDrop(CurDragDrop, DragDropEffects.Move)
            CurDragDrop = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The files dragged from the desktop: Windows offers them as "FileNameW", Mono as FileDrop
    ''' (its "FileNameW" is the first file alone, as a string). Nothing when no files are dragged.
    ''' </summary>
    Friend Shared Function DroppedFiles(ByVal Data As IDataObject) As Array
        If Data.GetDataPresent(DataFormats.FileDrop) Then Return Data.GetData(DataFormats.FileDrop)
        Return Data.GetData("FileNameW")
    End Function

    Private Sub Folders_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Folders.DragOver
        ' Drag coordinates are screen-based and must be converted before GetNodeAt.
        Dim pt As Point = New Point(e.X, e.Y)
        pt = Folders.PointToClient(pt)
        Dim n As System.Windows.Forms.TreeNode = Folders.GetNodeAt(pt)
        Dim sa As Array = DroppedFiles(e.Data)
        ' For a drag that began outside the tree, the folder selected when hovering starts is kept
        ' so it can be reselected later.
        If CurDragDrop Is Nothing Then CurDragDrop = Folders.SelectedNode
        e.Effect = DragDropEffects.None
        If (e.Data.GetDataPresent(GetType(System.Windows.Forms.TreeNode)) Or e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Or Not sa Is Nothing) And Not n Is Nothing Then
            ' Hovering over a collapsed node expands it, so deeper folders can be reached during
            ' the drag.
            If Not n.IsExpanded Then n.Expand()

            If Not sa Is Nothing Then
                e.Effect = DragDropEffects.Copy
                ' One file name that does not match IMG.Tool.AllImages rejects the whole drop.
                For Each s As String In sa
                    If Not IMG.Tool.AllImages.IsMatch(s) Then
                        e.Effect = DragDropEffects.None
                        Exit For
                    End If
                Next
            ElseIf Not n Is CurDragDrop Then
                e.Effect = DragDropEffects.Move
            End If
        End If


        ' The hovered node is selected as visual feedback with the event suppressed; when the drop
        ' is refused the original node is reselected instead.
        InDragDrop = True
        If e.Effect <> DragDropEffects.None Then
            Folders.SelectedNode = n
        Else
            Folders.SelectedNode = CurDragDrop
        End If
        InDragDrop = False
    End Sub

    Private Sub Folders_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Folders.DragDrop
        Dim pt As Point = New Point(e.X, e.Y)
        pt = Folders.PointToClient(pt)
        Dim n As System.Windows.Forms.TreeNode = Folders.GetNodeAt(pt)
        If (e.Data.GetDataPresent(GetType(System.Windows.Forms.TreeNode)) Or e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Or Not DroppedFiles(e.Data) Is Nothing) AndAlso Not n Is Nothing Then
            ' Data kinds are checked in order: tree node, then list view items, then dropped
            ' files.
            If e.Data.GetDataPresent(GetType(System.Windows.Forms.TreeNode)) Then
                ' Falls back to the node carried in the drag data if no node was recorded.
                If CurDragDrop Is Nothing Then CurDragDrop = e.Data.GetData(GetType(System.Windows.Forms.TreeNode))
                If Not n Is CurDragDrop Then
                    Try
                        ' The folder keeps its name under the target: "C:\Images\Icons" dropped on
                        ' "C:\Art" moves to "C:\Art\Icons". Only IOException is caught.
                        Directory.Move(CurDragDrop.Tag.ToString, System.IO.Path.Combine(n.Tag.ToString, GetLastPart(CurDragDrop.Tag.ToString)))
                    Catch ex As IO.IOException
                        MessageBox.Show("A problem occured while moving this folder: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                    ' Runs even after a failed move, rebuilding the tree from disk.
                    Refresh()
                End If
            ElseIf e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
                Dim DraggedItems As ListView.SelectedListViewItemCollection = e.Data.GetData(GetType(ListView.SelectedListViewItemCollection))
                For Each ImageItem As ListViewItem In DraggedItems
                    Try
                        ' Each item's Tag holds a path, which is moved into the target folder
                        ' under its own last part; after a failure the user may stop the rest.
                        Directory.Move(ImageItem.Tag.ToString, System.IO.Path.Combine(n.Tag.ToString, GetLastPart(ImageItem.Tag.ToString)))
                    Catch ex As IO.IOException
                        If MessageBox.Show("A problem occured while moving this image: " & ex.Message & vbCrLf & vbCrLf & "Continue operation?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit For
                    End Try
                Next
                InDragDrop = False
                ' InDragDrop is False here, so returning to the original folder raises
                ' SelectedFolderChanged.
                Folders.SelectedNode = CurDragDrop
            Else
                Dim sa As Array = DroppedFiles(e.Data)
                For Each s As String In sa
                    ' Files that do not match IMG.Tool.AllImages are skipped without a message.
                    If IMG.Tool.AllImages.IsMatch(s) Then IMG.Tool.AddAndConvertImage(s, n.Tag.ToString, Nothing)
                Next
                Folders.SelectedNode = CurDragDrop
            End If
        End If
        ' Cleared so the next drag starts without a remembered node.
        CurDragDrop = Nothing
    End Sub

    Private Sub Folders_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Folders.DragLeave
        InDragDrop = True
        ' Leaving the tree puts back the original selection without raising SelectedFolderChanged.
        If Not CurDragDrop Is Nothing Then Folders.SelectedNode = CurDragDrop
        InDragDrop = False
        CurDragDrop = Nothing
    End Sub

    Private Sub Folders_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Folders.DragEnter
        ' Reset so that the first DragOver records whichever node is selected at that moment.
        CurDragDrop = Nothing
    End Sub

    Private Sub Folders_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Folders.MouseUp
        If e.Button = MouseButtons.Right Then
            Dim n As System.Windows.Forms.TreeNode = Folders.GetNodeAt(New Point(e.X, e.Y))
            ' Right-clicking empty space shows no menu; right-clicking a node does not change the
            ' selection.
            If Not n Is Nothing Then
                _RightClickNode = n
                CtxMenu.TrackPopup(Folders.PointToScreen(New Point(e.X, e.Y)))
            End If
        End If
    End Sub

    Private Sub Folders_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Folders.KeyDown
        If e.KeyCode = Keys.Delete Then
            _RightClickNode = Folders.SelectedNode
            ' Goes through FolderDelete, so the root check and confirmation apply to the key too.
            If Not _RightClickNode Is Nothing Then FolderDelete(Folders, EventArgs.Empty)
        End If
    End Sub

    Private Sub Folders_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Folders.KeyUp
        If e.KeyCode = Keys.Apps Then
            _RightClickNode = Folders.SelectedNode
            ' The menu opens at the selected node's top-left corner, since the Apps key has no
            ' mouse position.
            If Not _RightClickNode Is Nothing Then CtxMenu.TrackPopup(Folders.PointToScreen(Folders.SelectedNode.Bounds.Location))
        End If
    End Sub

    Public Sub SelectNodeByPath(ByVal path As String)
        ' Expanding along the way loads unloaded levels; a path matching nothing beyond the root
        ' selects the root.
        Folders.SelectedNode = NodeByPath(path, True)
        Folders.SelectedNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' The path is in TreeView FullPath form, for example "Images\Icons\Small" (a "/" separates too,
    ''' as in the folder paths of Linux). The first segment,
    ''' the root label, is skipped, and matching is case-insensitive. The deepest matched node is
    ''' returned. Expanding loads children, and without it only already-loaded nodes are searched.
    ''' </summary>
    Private Function NodeByPath(ByVal path As String, ByVal Expand As Boolean) As System.Windows.Forms.TreeNode
        Dim n As TreeNodeCollection = Folders.Nodes(0).Nodes
        ' "Images\Icons\Small" splits into "images", "icons", "small"; index 0, the root label, is
        ' skipped by the loop.
        Dim s As String() = path.ToLower.Split((Folders.PathSeparator & "/").ToCharArray())
        NodeByPath = Folders.Nodes(0)
        For i As Integer = 1 To s.Length - 1
            Dim Found As Boolean = False
            For Each tn As System.Windows.Forms.TreeNode In n
                If tn.Text.ToLower = s(i) Then
                    NodeByPath = tn
                    Found = True
                    n = tn.Nodes
                    If Not Expand Then Exit For
                    ' Expanding raises BeforeExpand, which replaces the placeholder with real
                    ' subfolders before the next segment is matched.
                    tn.Expand()
                    Exit For
                End If
            Next
            ' Stopping at the first unmatched segment returns the deepest match:
            ' "Images\Icons\Gone" gives the Icons node.
            If Not Found Then Exit Function
        Next
    End Function

    Public Overrides Sub RefreshNotify(ByVal e As ShellLib.NotifyEventArgs)
        If InCreation Then Exit Sub
        ' Folder-level changes rebuild the tree; any other notification keeps the tree and
        ' re-announces the current folder, passing it as both arguments.
        Select Case e.infos.Notification
            Case ShellLib.ShellApi.SHCNE.SHCNE_RENAMEFOLDER, ShellLib.ShellApi.SHCNE.SHCNE_MKDIR, ShellLib.ShellApi.SHCNE.SHCNE_RMDIR, ShellLib.ShellApi.SHCNE.SHCNE_UPDATEDIR
                Refresh()
            Case Else
                ' Raised as reselecting the folder would, so the image list reloads (assigning the
                ' selected node again raises nothing on Mono).
                RaiseEvent SelectedFolderChanged(GetFolder(Folders.SelectedNode), GetFolder(Folders.SelectedNode))
        End Select
        RaiseEvent ChangeDetected()
    End Sub

    ''' <summary>
    ''' Keeps the selected node's label path and whether it was expanded, rebuilds the tree from
    ''' disk, then reselects the deepest node still matching that path and expands it again.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        Dim WasExpanded As Boolean
        Dim path As String
        ' With nothing selected, as on the first BaseFolder assignment, path stays Nothing and no
        ' node is selected after the rebuild.
        If Not Folders.SelectedNode Is Nothing Then
            path = Folders.SelectedNode.FullPath
            WasExpanded = Folders.SelectedNode.IsExpanded
        End If
        RefreshTree()
        If Not path Is Nothing Then
            Folders.SelectedNode = NodeByPath(path, True)
            If WasExpanded And Not Folders.SelectedNode Is Nothing Then Folders.SelectedNode.Expand()
        End If
    End Sub
End Class
End Namespace
