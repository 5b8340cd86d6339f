' An image browser that docks a folder tree and a preview pane around an image list, with a
' toolbar for view mode, thumbnail size, preview resizing and flat mode. Choosing a folder in the
' tree sets Images.Folder, and selecting in the list updates the preview and the actions reported
' through IsCapableOf. An instance other than Tool.TheEditor works as a drop-down picker.
' InitWithTheEditor copies the main editor's settings into it, SelectedImage moves its tree and
' list to an image ID, and picking an image or pressing Escape closes the drop-down through
' WinService, which must be assigned first.
Imports System.IO
Imports System.Reflection.Assembly
Imports Evvono.Windows.Forms
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Controls.Command
Imports Crownwood.DotNetMagic.Menus
Imports Crownwood.DotNetMagic.Docking
Imports Evvono.Interfaces

Namespace IMG
Public Class Editor
    Inherits Evvono.Interfaces.Editor

    Private WithEvents Sizes As ToolCommand
    Private WithEvents Views As ToolCommand
    Private Toolbar As ToolControl = New ToolControl
    Friend PreviewZone As New ImagePreview
    Private InnerManager As New DockingManager(Me, Crownwood.DotNetMagic.Common.VisualStyle.Office2003)

    Public Sub New(ByVal Tool As Evvono.Interfaces.Tool)
        MyBase.New(Tool)

        _Title = _Tool.ToolName
        InitializeComponent()
        FolderView.BaseFolder = IMG.Tool.Basedir

        Toolbar.Height = 16
        ' Sizes and Views get a handler that does nothing, so clicking the button itself has no
        ' effect and all their work happens in their drop-down menu items.
        Sizes = New ToolCommand(Toolbar, "", AddressOf DefaultClickHandler, ToolbarImgs, 0, Nothing)
        Views = New ToolCommand(Toolbar, "", AddressOf DefaultClickHandler, ToolbarImgs, 1, Nothing)
        ' The order of these items matters: ViewHandler and Views_PopupStart map indexes 0, 1 and
        ' 2 to LargeIcon, List and Details.
        Views.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() {New Evvono.Windows.Forms.MenuCommand("Thumbnails", "", Shortcut.None, AddressOf ViewHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("List", "", Shortcut.None, AddressOf ViewHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("Details", "", Shortcut.None, AddressOf ViewHandler, Nothing, 0, Nothing)})
        ' SizeHandler reads the size from the leading number of each caption, so the captions must
        ' keep starting with the pixel size.
        Sizes.MenuCommands.AddRange(New Evvono.Windows.Forms.MenuCommand() {New Evvono.Windows.Forms.MenuCommand("16 x 16", "", Shortcut.None, AddressOf SizeHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("32 x 32", "", Shortcut.None, AddressOf SizeHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("64 x 64", "", Shortcut.None, AddressOf SizeHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("128 x 128", "", Shortcut.None, AddressOf SizeHandler, Nothing, 0, Nothing), _
                                                       New Evvono.Windows.Forms.MenuCommand("256 x 256", "", Shortcut.None, AddressOf SizeHandler, Nothing, 0, Nothing)})
        ' Positions matter: 0 is Views, 1 the separator, 2 Sizes, 3 Resize preview and 4 Flat
        ' mode, and indexes 3 and 4 are used below and in InitWithTheEditor.
        Toolbar.Commands.AddRange(New CommandBase() {Views, _
                                                     New SeparatorCommand(), _
                                                     Sizes, _
                                                     New ToolCommand(Toolbar, "Resize preview", AddressOf ResizePreview, ToolbarImgs, 2, Nothing), _
                                                     New ToolCommand(Toolbar, "Flat mode", AddressOf ToggleFlatMode, ToolbarImgs, 3, Nothing)})

        DirectCast(Toolbar.Commands(3), ButtonCommand).ButtonStyle = ButtonStyle.Toggle
        DirectCast(Toolbar.Commands(4), ButtonCommand).ButtonStyle = ButtonStyle.Toggle
        PreviewZone.ErrorStatus = "[No image selected]"
        Toolbar.Dock = DockStyle.Top
        Controls.Add(Toolbar)
        ' Docked windows go between the toolbar (outer) and the image list (inner), so the toolbar
        ' keeps the top edge and the list fills what is left.
        InnerManager.InnerControl = Images
        InnerManager.OuterControl = Toolbar
        Dim FoldersWnd As Content = InnerManager.Contents.Add(FolderView, "Categories")
        Dim PreviewWnd As Content = InnerManager.Contents.Add(PreviewZone, "Preview")
        ' Turning off the hide and close buttons keeps both panes from being removed, because
        ' nothing here adds them back.
        FoldersWnd.HideButton = False
        PreviewWnd.HideButton = False
        FoldersWnd.CloseButton = False
        PreviewWnd.CloseButton = False
        Dim FoldersZone As WindowContent = InnerManager.AddContentWithState(FoldersWnd, State.DockLeft)
        ' Placing the preview at position 1 of the folder tree's zone stacks it below the tree in
        ' the same left column, not in a new zone.
        InnerManager.AddContentToZone(PreviewWnd, FoldersZone.ParentZone, 1)
    End Sub


    ''' <summary>
    ''' Each setting is assigned only when it differs, which avoids resetting the list when a picker
    ''' already matches the main editor.
    ''' </summary>
    Friend Sub InitWithTheEditor()
        If Images.ThumbnailSize <> DirectCast(Tool.TheEditor, IMG.Editor).Images.ThumbnailSize Then Images.ThumbnailSize = DirectCast(Tool.TheEditor, IMG.Editor).Images.ThumbnailSize
        If Images.View <> DirectCast(Tool.TheEditor, IMG.Editor).Images.View Then Images.View = DirectCast(Tool.TheEditor, IMG.Editor).Images.View
        ' A toggle button whose setting differs is pressed as a click would, so its Pushed state
        ' flips and its handler applies it.
        If DirectCast(Tool.TheEditor, IMG.Editor).Images.Recursive <> Images.Recursive Then DirectCast(Toolbar.Commands(4), ButtonCommand).Pressed()
        If DirectCast(Tool.TheEditor, IMG.Editor).PreviewZone.ResizeImage <> PreviewZone.ResizeImage Then DirectCast(Toolbar.Commands(3), ButtonCommand).Pressed()
    End Sub


#Region "Events Handlers"

    Private Sub DefaultClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        '-- Perform nothing --
    End Sub

    Private Sub ResizePreview(ByVal sender As Object, ByVal e As EventArgs)
        PreviewZone.ResizeImage = DirectCast(sender, Evvono.Windows.Forms.ToolCommand).Pushed
    End Sub

    Private Sub ToggleFlatMode(ByVal sender As Object, ByVal e As EventArgs)
        FolderView.Enabled = Not DirectCast(sender, Evvono.Windows.Forms.ToolCommand).Pushed
        Images.Recursive = DirectCast(sender, Evvono.Windows.Forms.ToolCommand).Pushed
    End Sub


    ''' <summary>
    ''' SmallIcon has no menu entry, so it is turned into LargeIcon before the check marks are set.
    ''' That way one item is always checked.
    ''' </summary>
    Private Sub Views_PopupStart(ByVal sender As Object, ByVal e As EventArgs) Handles Views.PopupStart
        If Images.View = View.SmallIcon Then Images.View = View.LargeIcon
        Views.MenuCommands(0).Checked = False
        Views.MenuCommands(1).Checked = False
        Views.MenuCommands(2).Checked = False
        Select Case Images.View
            Case View.Details : Views.MenuCommands(2).Checked = True
            Case View.LargeIcon : Views.MenuCommands(0).Checked = True
            Case View.List : Views.MenuCommands(1).Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' A ThumbnailSize outside the five listed values leaves every item unchecked.
    ''' </summary>
    Private Sub Sizes_PopupStart(ByVal sender As Object, ByVal e As EventArgs) Handles Sizes.PopupStart
        Sizes.MenuCommands(0).Checked = False
        Sizes.MenuCommands(1).Checked = False
        Sizes.MenuCommands(2).Checked = False
        Sizes.MenuCommands(3).Checked = False
        Sizes.MenuCommands(4).Checked = False
        Select Case Images.ThumbnailSize
            Case 16 : Sizes.MenuCommands(0).Checked = True
            Case 32 : Sizes.MenuCommands(1).Checked = True
            Case 64 : Sizes.MenuCommands(2).Checked = True
            Case 128 : Sizes.MenuCommands(3).Checked = True
            Case 256 : Sizes.MenuCommands(4).Checked = True
        End Select
    End Sub


    ''' <summary>
    ''' IndexOf gives -1 for a sender that is not in this menu, and then no Case matches and the
    ''' view is left as it is.
    ''' </summary>
    Private Sub ViewHandler(ByVal sender As Object, ByVal e As EventArgs)
        Select Case Views.MenuCommands.IndexOf(DirectCast(sender, Evvono.Windows.Forms.MenuCommand))
            Case 0
                Images.View = View.LargeIcon
            Case 1
                Images.View = View.List
            Case 2
                Images.View = View.Details
        End Select
    End Sub

    Private Sub SizeHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Val reads only the leading digits, so "128 x 128" gives 128.
        Images.ThumbnailSize = CInt(Val(DirectCast(sender, Evvono.Windows.Forms.MenuCommand).Text))
    End Sub


    Private Sub FolderView_SelectedFolderChanged(ByVal CurrentFolder As String, ByVal PreviousFolder As String) Handles FolderView.SelectedFolderChanged
        Images.Folder = CurrentFolder
        ' Changing folder clears what was selected, and Delete's availability depends on the
        ' selection, so the host is told to ask IsCapableOf again.
        InvokeCapabilitiesChanged()
    End Sub


    Private Sub Images_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Images.SelectionChanged
        If Images.SelectedItems.Count > 1 Then
            PreviewZone.ErrorStatus = "[Multiple selection]"
        ElseIf Images.SelectedItems.Count > 0 Then
            ' The path of the image to preview is taken from the Tag of the single selected item.
            PreviewZone.Image = Images.SelectedItems(0).Tag.ToString
        Else
            PreviewZone.ErrorStatus = "[No image selected]"
        End If
        InvokeCapabilitiesChanged()
    End Sub

#End Region


#Region "Implementation of Evvono.Interfaces.Editor abstract functionalities"

    ''' <summary>
    ''' Only Delete and SelectAll do anything, which matches the two actions IsCapableOf reports.
    ''' </summary>
    Public Overrides Function DoAction(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
        Select Case Action
            Case Tool.Action.Delete : Images.RemoveSelected()
            Case Tool.Action.SelectAll : Images.SelectAll()
        End Select
    End Function

    Public Overrides Function IsCapableOf(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
        Select Case Action
            ' Delete is offered only while at least one item is selected.
            Case Tool.Action.Delete : Return Images.SelectedItems.Count > 0
            Case Tool.Action.SelectAll : Return True
            Case Else : Return False
        End Select
    End Function

    Public Overrides Sub NotifyFocus(ByVal HaveFocus As Boolean)
        '-- Do nothing --
    End Sub

    Public Overrides ReadOnly Property Saved() As Boolean
        Get
            ' Nothing here keeps unsaved state, so the editor always reports itself as saved.
            Return True
        End Get
    End Property

#End Region


#Region "Implementation of Evvono.Interfaces.Editor virtual functionalities"

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        ' F5 reloads the folder tree first and then asks for a refresh of the editor itself.
        If m.WParam.ToInt32 = Keys.F5 And m.Msg = Evvono.Win32.Msg.WM_KEYDOWN Then
            FolderView.Refresh()
            NeedRefresh()
        End If
        If m.WParam.ToInt32 = Keys.Escape AndAlso Not Me Is Tool.TheEditor Then
            '-- Case it was called from an interface --
            _WinService.CloseDropDown()
        End If
        ' The key still goes on to the base class, so handling it here does not stop normal key
        ' processing.
        Return MyBase.ProcessKeyPreview(m)
    End Function

#End Region


#Region "Interface with IMG.Interfaces.ImgSelector"

    Private _SelectedImage As Integer
    ''' <summary>
    ''' The ID is stored before the lookup, so it stays set even when the path is empty or selecting
    ''' it fails.
    ''' </summary>
    Public Property SelectedImage() As Integer
        Get
            Return _SelectedImage
        End Get
        Set(ByVal value As Integer)
            _SelectedImage = value
            Dim ImagePath As String = Tool.GetImagePath(value)
            If ImagePath.Length = 0 Then Return
            Try
                ' The tree path starts at the last six characters of Basedir. For example, with a
                ' 20-character Basedir the substring starts at index 14 of the image's folder.
                FolderView.SelectNodeByPath(Path.GetDirectoryName(ImagePath).Substring(Tool.Basedir.Length - 6))
                Images.SelectImageByID(value)
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' In the main editor this does nothing. In a picker the field is written directly, skipping
    ''' the setter's reselection, and then the drop-down closes.
    ''' </summary>
    Private Sub Images_ImageSelected(ByVal sender As Object, ByVal ImageID As Integer) Handles Images.ImageSelected
        If Not Me Is Tool.TheEditor Then
            _SelectedImage = ImageID
            _WinService.CloseDropDown()
        End If
    End Sub
    Private _WinService As System.Windows.Forms.Design.IWindowsFormsEditorService
    ''' <summary>
    ''' This is set by whoever shows a picker instance in a drop-down. Picking an image and the
    ''' Escape key both use it.
    ''' </summary>
    Public WriteOnly Property WinService() As System.Windows.Forms.Design.IWindowsFormsEditorService
        Set(ByVal value As System.Windows.Forms.Design.IWindowsFormsEditorService)
            _WinService = value
        End Set
    End Property

#End Region

    Private Sub FolderView_ChangeDetected() Handles FolderView.ChangeDetected
        ' Changes that the folder tree detects trigger the same editor refresh that F5 requests.
        NeedRefresh()
    End Sub
End Class
End Namespace
