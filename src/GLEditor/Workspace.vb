Imports Evvono.Interfaces

''' <summary>
''' The MOD tree. Its image list holds the tree images (0 the MOD, 1 a tool's own node, 14-17 the
''' Database, Dialog, String Table and Images tools) and the main toolbar's images (0 New Item, 6
''' Save, 7 Save MOD, 8-10 Cut, Copy, Paste, 11-12 Undo, Redo, 13 Clear): blank placeholders. The
''' tree passes double-clicks, keys and mouse buttons on to the Evvono TreeNode concerned.
''' </summary>
Public Class Workspace
    Inherits TreeView
    Implements ToolbarDlg

    Public ReadOnly ImgList As New ImageList

    Public Sub New()
        ImgList.ColorDepth = ColorDepth.Depth32Bit
        For i As Integer = 0 To 17
            ImgList.Images.Add(New Bitmap(16, 16))
        Next
        ImageList = ImgList
    End Sub

    ''' <summary>
    ''' Empties the tree before a MOD is shown or after it is closed.
    ''' </summary>
    Public Sub Reset()
        Nodes.Clear()
    End Sub

    Public ReadOnly Property TitlebarName() As String Implements ToolbarDlg.TitlebarName
        Get
            Return "Workspace"
        End Get
    End Property

    Public ReadOnly Property ToolbarIconImageList() As ImageList Implements ToolbarDlg.ToolbarIconImageList
        Get
            Return ImgList
        End Get
    End Property

    Public ReadOnly Property ToolbarIconImageIndex() As Integer Implements ToolbarDlg.ToolbarIconImageIndex
        Get
            Return 0
        End Get
    End Property

    Protected Overrides Sub OnNodeMouseDoubleClick(ByVal e As TreeNodeMouseClickEventArgs)
        MyBase.OnNodeMouseDoubleClick(e)
        If TypeOf e.Node Is Evvono.Windows.Forms.TreeNode Then CType(e.Node, Evvono.Windows.Forms.TreeNode).InvokeDoubleClick(Me, e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If TypeOf SelectedNode Is Evvono.Windows.Forms.TreeNode Then CType(SelectedNode, Evvono.Windows.Forms.TreeNode).InvokeKeyDown(Me, e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If TypeOf GetNodeAt(e.X, e.Y) Is Evvono.Windows.Forms.TreeNode Then CType(GetNodeAt(e.X, e.Y), Evvono.Windows.Forms.TreeNode).InvokeMouseDown(Me, e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If TypeOf GetNodeAt(e.X, e.Y) Is Evvono.Windows.Forms.TreeNode Then CType(GetNodeAt(e.X, e.Y), Evvono.Windows.Forms.TreeNode).InvokeMouseUp(Me, e)
    End Sub

End Class
