' Main editor window. It opens a MOD described by a .gmi XML file and shows the editors that its
' tools create as tabs inside a docking layout. The constructor builds the toolbar, the menus and
' the dockable contents, restores the saved layout, opens a .gmi given on the command line and
' registers file extensions. ModFile is the central shared state: a non-empty path means a MOD is
' open, InitWorkspace reads it to initialise every tool and wire its events, and
' Click_FileCloseMod clears it. Focus and tab changes set _ActiveEditor, and
' _ActiveEditor_CapabilitiesChanged then enables or disables toolbar commands and Edit items by
' fixed position or caption. Closing runs the MOD-close path, keeps the window open while any tab
' survives, and saves the layout.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Controls.Command
Imports Crownwood.DotNetMagic.Docking
Imports Evvono.Interfaces
Imports Evvono.Windows.Forms

Public Class MainFrame

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for the clipboard and common dialogs used
    ''' here, so the entry point is marked STAThread before the form is created and run.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New MainFrame)
    End Sub

    ''' <summary>
    ''' Holds the editor whose tab is selected in the active leaf, or Nothing. It is declared
    ''' WithEvents, so reassigning it moves the CapabilitiesChanged and TitleChanged handlers to the
    ''' newly assigned editor.
    ''' </summary>
    Private WithEvents _ActiveEditor As IEditor
    Private WithEvents _Status As StatusBar
    ''' <summary>
    ''' Set once in the constructor to Toolbars.xml one folder above Application.UserAppDataPath. It
    ''' is read at startup and written on every close.
    ''' </summary>
    Private ReadOnly LayoutPath As String
    Private _MainMenu As MenuControl
    Private _MainToolbar As ToolControl
    Private _WorkspaceBar As Content
    Private _ZoomBar As Content
    ''' <summary>
    ''' Maps each tool dialog's TitlebarName to its docking Content. OnViewToolbar looks entries up
    ''' by menu text, so a title must be unique: a duplicate makes the hashtable Add throw in the
    ''' constructor.
    ''' </summary>
    Private _Toolbars As New ContentDictionary
    ''' <summary>
    ''' Full path of the open .gmi file. An empty string means no MOD is open, and ModOpen and
    ''' ModName both depend on that.
    ''' </summary>
    Private _ModFile As String = ""
    Protected WithEvents _manager As New DockingManager(Me, VisualStyle.IDE)
    Protected WithEvents _TabControl As New TabbedGroups
    Private WithEvents _Workspace As New Workspace
    Private WithEvents _Zoom As New Zoom

    ''' <summary>
    ''' Each name is also the resource key suffix read by MenuStr, and each value is stored on its
    ''' command as EnumValue. Click_Edit passes that EnumValue to DoAction as an Integer, so the
    ''' Edit* numbers here are what editors receive.
    ''' </summary>
    Public Enum MS
        File = 0
        FileClose = 1
        FileNew = 2
        FileSave = 3
        FileNewMod = 4

        FileOpenMod = 5
        FileSaveMod = 6
        FileCloseMod = 7
        FileImportMod = 8
        FileCloseAll = 9
        FileRecent = 10
        FileQuit = 11

        Edit = 12
        EditUndo = 100
        EditRedo = 101
        EditCut = 102
        EditCopy = 103
        EditPaste = 104
        EditClear = 105
        EditSelectAll = 106
        EditFindReplace = 107

        View = 108
        ViewLockPositions = 109
        ViewToolbar = 110
        ViewStatusbar = 111
        ViewWorkspace = 112
        ViewZoom = 113
        Help = 114
        HelpContents = 115
        HelpUsing = 116
        HelpAbout = 117
    End Enum

    ''' <summary>
    ''' Reads the "Strings" resource from this assembly. Every menu caption and status text comes
    ''' from it.
    ''' </summary>
    Private Shared Strings As New System.Resources.ResourceManager("Strings", GetType(MainFrame).Assembly)

    ''' <summary>
    ''' Builds the key "m" plus the enum name, with "S" added for the status text. For example,
    ''' MS.FileSave gives "mFileSave", or "mFileSaveS" for the status text. A missing key throws.
    ''' Captions are also used later as lookup keys in MenuCommands.Item, so two menu entries with
    ''' the same caption would be confused.
    ''' </summary>
    Private Shared Function MenuStr(ByVal menu As MS, Optional ByVal StatusText As Boolean = False) As String
        Dim r As String = Strings.GetString("m" & menu.ToString & CStr(IIf(StatusText, "S", "")))
        If r Is Nothing Then
            Throw New ApplicationException("Warning: the xml resource file doesn't contains the string for menu " & menu.ToString)
        End If
        Return r
    End Function

    ''' <summary>
    ''' String-keyed Content dictionary built on DictionaryBase. It only adds casts around the
    ''' underlying hashtable.
    ''' </summary>
    Private Class ContentDictionary
        Inherits System.Collections.DictionaryBase

        Public Sub Add(ByVal key As String, ByVal value As Crownwood.DotNetMagic.Docking.Content)
            MyBase.Dictionary.Add(key, value)
        End Sub

        Public Sub Remove(ByVal key As String)
            MyBase.Dictionary.Remove(key)
        End Sub

        Default Public Property Item(ByVal Key As String) As Crownwood.DotNetMagic.Docking.Content
            Get
                Return CType(MyBase.Dictionary(Key), Crownwood.DotNetMagic.Docking.Content)
            End Get
            Set(ByVal Value As Crownwood.DotNetMagic.Docking.Content)
                MyBase.Dictionary(Key) = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies the values into a new array on every call. The order follows the hashtable, not
        ''' the order in which entries were added.
        ''' </summary>
        Public ReadOnly Property Values() As Crownwood.DotNetMagic.Docking.Content()
            Get
                Return DirectCast((New System.Collections.ArrayList(MyBase.Dictionary.Values)).ToArray(GetType(Crownwood.DotNetMagic.Docking.Content)), Crownwood.DotNetMagic.Docking.Content())
            End Get
        End Property

    End Class

#Region " Generic "

    ''' <summary>
    ''' The steps below depend on their order: the menus and toolbar exist before tools add View
    ''' entries, every content is registered before the layout file is applied, and the tab control
    ''' exists before the focus handler runs.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        '
        ' Required by the Windows Form Designer
        '
        InitializeComponent()

        ' Creates the folder if needed so that SaveConfigToFile at closing can write Toolbars.xml
        ' there.
        Dim dir As String = Path.GetFullPath(Application.UserAppDataPath & "\..")
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If
        LayoutPath = dir & "\Toolbars.xml"

        'Culture
        Application.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Application.CurrentInputLanguage = InputLanguage.FromCulture(Application.CurrentCulture)

        Me.Text = Application.ProductName

        'Initialize the form
        Me.CenterToScreen()

        'Build my menu
        _MainToolbar = CreateToolbar()
        _MainMenu = CreateMenus()

        'Create Zoom plugin
        _ZoomBar = _manager.Contents.Add(_Zoom, _Zoom.TitlebarName, _Zoom.ToolbarIconImageList, _Zoom.ToolbarIconImageIndex)

        'Create Workspace plugin
        _WorkspaceBar = _manager.Contents.Add(_Workspace, _Workspace.TitlebarName, _Workspace.ToolbarIconImageList, _Workspace.ToolbarIconImageIndex)

        'Setup TabControl
        _TabControl.AllowDrop = False
        ' Keeps a leaf present. The rest of this class reads _TabControl.ActiveLeaf without
        ' checking it for Nothing.
        _TabControl.AtLeastOneLeaf = True
        _TabControl.AutoCompact = True
        ' Ctrl+F4 is also the FileClose menu shortcut, so both paths close the current tab.
        _TabControl.CloseShortcut = Shortcut.CtrlF4
        _TabControl.CompactOptions = CompactFlags.All
        _TabControl.DefaultGroupMinimumHeight = 100
        _TabControl.DefaultGroupMinimumWidth = 100
        _TabControl.DisplayTabMode = DisplayTabModes.ShowAll
        _TabControl.PageCloseWhenEmpty = True
        _TabControl.Dock = DockStyle.Fill
        _TabControl.ProminentLeaf = Nothing
        ' Tab images come from the workspace image list. The indices returned by GetImageOffset
        ' refer to this list.
        _TabControl.ImageList = _Workspace.ImgList
        _TabControl.ResizeBarColor = SystemColors.Control

        Me.Controls.Add(_TabControl)

        'In order to avoid gray outlines
        'This won't redraw anyonymous window but improve a lot the look of it.
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        'Tell the DockingManager where is his 'safe' area of the window
        _manager.InnerControl = _TabControl

        ' must be the last of all
        _Status = New StatusBar
        With _Status
            .SuspendLayout()
            .Controls.Add(_ProgressPanel)

            .Location = New System.Drawing.Point(0, 716)
            .Name = "_Status"
            .Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {_StatusBarPanel})

            .ShowPanels = True
            .Size = New System.Drawing.Size(1016, 24)
            .TabIndex = 0
            .Text = "_Status"
            _Status.ResumeLayout(False)

        End With

        ' WinForms lays out docked controls starting from the last one added. Adding the status
        ' bar after the tab control keeps it outermost at the bottom, and adding the menu after
        ' the toolbar puts the menu above the toolbar.
        Me.Controls.Add(_Status)

        ' Docked windows stay inside the status bar instead of docking below it.
        _manager.OuterControl = _Status

        ' Add a horizontal toolbar to the manager (on the Top border)
        Me.Controls.Add(_MainToolbar)
        Me.Controls.Add(_MainMenu)

        StatusBarTracker.StatusBar = _Status

        ' Starts as Nothing. The first tool dialog is docked left and creates this window, and
        ' every later dialog joins the same window as another tab.
        Dim ToolbarWindow As WindowContent
        _manager.AddContentWithState(_WorkspaceBar, State.DockRight)
        For Each kvp As DictionaryEntry In Tools.Tools
            For Each ToolDlg As ToolbarDlg In CType(kvp.Value, Tool).Toolbars
                _Toolbars.Add(ToolDlg.TitlebarName, _manager.Contents.Add(CType(ToolDlg, Control), ToolDlg.TitlebarName, ToolDlg.ToolbarIconImageList, ToolDlg.ToolbarIconImageIndex))
                If ToolbarWindow Is Nothing Then
                    ToolbarWindow = _manager.AddContentWithState(_Toolbars.Item(ToolDlg.TitlebarName), State.DockLeft)
                Else
                    _manager.AddContentToWindowContent(_Toolbars.Item(ToolDlg.TitlebarName), ToolbarWindow)
                End If
                ' Adds one View entry per tool dialog after the trailing separator. Its caption is
                ' the TitlebarName, which OnViewToolbar uses as the key into _Toolbars.
                mView.MenuCommands.Add(New MenuCommand(ToolDlg.TitlebarName, "Show Toolbar", Shortcut.None, AddressOf Me.OnViewToolbar, ToolDlg.ToolbarIconImageList, ToolDlg.ToolbarIconImageIndex, Nothing))
            Next
        Next

        ' Runs after every content is registered so the saved layout can be applied to them. On
        ' any failure the stream is closed first so the file can be deleted, the user is told, and
        ' End stops the process at once.
        If File.Exists(LayoutPath) Then
            Dim fs As Stream
            Try
                fs = New FileStream(LayoutPath, FileMode.Open)
                _manager.LoadConfigFromStream(fs)
            Catch
                If Not fs Is Nothing Then
                    fs.Close()
                End If
                File.Delete(LayoutPath)
                Evvono.Windows.Forms.MessageBox.Show("An error occured within the Layout config file and the saved position of the toolbars has been lost." _
                                                    & ControlChars.NewLine & "The error has been fixed, but the application has to be restarted." & ControlChars.NewLine & ControlChars.NewLine _
                                                    & "This application will now be closed", "Error in layout file", MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing, 0)
                End
            End Try
        End If

        ' args(0) is the executable itself, so args(1) is the file passed in, for example by the
        ' .gmi open command registered below.
        Dim args() As String = Environment.GetCommandLineArgs
        If args.Length > 1 Then
            If System.IO.File.Exists(args(1)) Then
                ModFile = Path.GetFullPath(args(1))
            End If
            InitWorkspace()
        End If
        ' Called with Nothing arguments to set _ActiveEditor and the enabled states of the toolbar
        ' and menus before the window is first shown.
        _TabControl_FocusedDocumentChanged(Nothing, Nothing)

        ' Registration runs only when HKEY_CLASSES_ROOT has no .gmi key. Each icon is given as
        ' res.dll plus an index after the comma. Only .gmi gets an open command, and it passes the
        ' clicked file as the first argument.
        If Not (New ArrayList(Microsoft.Win32.Registry.ClassesRoot.GetSubKeyNames)).Contains(".gmi") Then
            Const ResFile As String = "res.dll"

            Evvono.Win32.Registry.FileExtensions.Register("gst", "Evvono Stringtable", Nothing, Application.StartupPath & "\" & ResFile & ",9")
            Evvono.Win32.Registry.FileExtensions.Register("gml", "Evvono Markup Language", Nothing, Application.StartupPath & "\" & ResFile & ",8")
            Evvono.Win32.Registry.FileExtensions.Register("gdb", "Evvono Database", Nothing, Application.StartupPath & "\" & ResFile & ",7")
            Evvono.Win32.Registry.FileExtensions.Register("gmi", "Evvono MOD Information", """" & Application.ExecutablePath & """ ""%1""", Application.StartupPath & "\" & ResFile & ",1")
        End If

    End Sub

#End Region

#Region " Menus "

    Private mToolbarsLocked As Boolean

    ''' <summary>
    ''' Creates a command whose caption and status text come from resources, with the enum stored as
    ''' its EnumValue. An omitted Shortcut becomes 0, which is Shortcut.None, and an omitted
    ''' ImageIndex becomes 0.
    ''' </summary>
    Private Shared Function ResMenuCommand(ByVal menu As MS, Optional ByVal Shortcut As System.Windows.Forms.Shortcut = Nothing, Optional ByVal Clickhandler As EventHandler = Nothing, Optional ByVal ImageList As ImageList = Nothing, Optional ByVal ImageIndex As Integer = Nothing) As MenuCommand
        Return New MenuCommand(MenuStr(menu), MenuStr(menu, True), Shortcut, Clickhandler, ImageList, ImageIndex, menu)
    End Function

    ''' <summary>
    ''' Builds the File, Edit, View and Help menus. Popup_File, Popup_View and the capability
    ''' handler later find items by their resource captions.
    ''' </summary>
    Private Function CreateMenus() As MenuControl
        Dim result As New MenuControl
        With result
            .Style = VisualStyle.IDE
            .MultiLine = False
            mFile = New MenuCommand(MenuStr(MS.File), "", Shortcut.None, Nothing, Nothing, 0, Nothing)
            Dim i As Integer
            ' Four hidden recent-file slots share the FileRecent caption and have no click
            ' handler. Slot 4 is a hidden separator.
            For i = 0 To 3
                mFileRecent(i) = ResMenuCommand(MS.FileRecent)
                mFileRecent(i).Visible = False
            Next
            mFileRecent(4) = New MenuCommand("-", Nothing)
            mFileRecent(4).Visible = False

            ' mFileNew has no handler of its own. InitWorkspace fills its submenu with the
            ' NewItems of each tool.
            mFileClose = ResMenuCommand(MS.FileClose, Shortcut.CtrlF4, AddressOf Click_FileClose)
            mFileNew = ResMenuCommand(MS.FileNew)
            mFileSave = ResMenuCommand(MS.FileSave, Shortcut.CtrlS, AddressOf Click_FileSave)

            With mFile.MenuCommands
                .AddRange(New MenuCommand() { _
                  ResMenuCommand(MS.FileNewMod, , AddressOf Click_FileNewMOD), _
                  ResMenuCommand(MS.FileOpenMod, Shortcut.CtrlO, AddressOf Click_FileOpenMod), _
                  ResMenuCommand(MS.FileSaveMod, Shortcut.CtrlShiftS, AddressOf Click_FileSaveMod), _
                  ResMenuCommand(MS.FileCloseMod, , AddressOf Click_FileCloseMod), _
                  New MenuCommand("-", Nothing), _
                  ResMenuCommand(MS.FileImportMod), _
                  New MenuCommand("-", Nothing), _
                  mFileNew, mFileSave, mFileClose, _
                  ResMenuCommand(MS.FileCloseAll, Shortcut.CtrlShiftF4, AddressOf Click_FileCloseAll), _
                  New MenuCommand("-", Nothing), _
                  mFileRecent(0), mFileRecent(1), mFileRecent(2), mFileRecent(3), mFileRecent(4), _
                  ResMenuCommand(MS.FileQuit, Shortcut.AltF4, AddressOf Click_FileExit) _
                  })
            End With

            ' Popup_File runs each time the File menu opens, and it also runs after every
            ' capability change.
            AddHandler mFile.PopupStart, AddressOf Popup_File

            mEdit = New MenuCommand(MenuStr(MS.Edit), "", Shortcut.None, Nothing, Nothing, 0, Nothing)
            With mEdit.MenuCommands
                .AddRange(New MenuCommand() { _
                    ResMenuCommand(MS.EditUndo, Shortcut.CtrlZ, AddressOf Click_Edit, imlMenus, 0), _
                    ResMenuCommand(MS.EditRedo, Shortcut.CtrlY, AddressOf Click_Edit, imlMenus, 1), _
                    New MenuCommand("-", Nothing), _
                    ResMenuCommand(MS.EditCut, Shortcut.CtrlX, AddressOf Click_Edit, imlMenus, 2), _
                    ResMenuCommand(MS.EditCopy, Shortcut.CtrlC, AddressOf Click_Edit, imlMenus, 3), _
                    ResMenuCommand(MS.EditPaste, Shortcut.CtrlV, AddressOf Click_Edit, imlMenus, 4), _
                    New MenuCommand("-", Nothing), _
                    ResMenuCommand(MS.EditClear, Shortcut.Del, AddressOf Click_Edit, imlMenus, 5), _
                    ResMenuCommand(MS.EditSelectAll, Shortcut.CtrlA, AddressOf Click_Edit), _
                    New MenuCommand("-", Nothing), _
                    ResMenuCommand(MS.EditFindReplace, Shortcut.CtrlF, AddressOf Click_EditFind, imlMenus, 6) _
                    })
            End With

            ' View ends with a separator, and the constructor appends the per-tool toolbar entries
            ' after it.
            mView = New MenuCommand(MenuStr(MS.View), "", Shortcut.None, Nothing, Nothing, 0, Nothing)
            With mView.MenuCommands
                .AddRange(New MenuCommand() { _
                     ResMenuCommand(MS.ViewToolbar, , AddressOf Click_ViewToolbar), _
                     ResMenuCommand(MS.ViewStatusbar, , AddressOf Click_ViewStatusbar), _
                     ResMenuCommand(MS.ViewWorkspace, , AddressOf Click_ViewWorkspace), _
                     ResMenuCommand(MS.ViewZoom, , AddressOf Click_ViewZoom), _
                     New MenuCommand("-", Nothing), _
                     ResMenuCommand(MS.ViewLockPositions, , AddressOf Click_ViewLockPositions), _
                     New MenuCommand("-", Nothing) _
                     })
            End With

            AddHandler mView.PopupStart, AddressOf Popup_View

            mHelp = New MenuCommand(MenuStr(MS.Help), "", Shortcut.None, Nothing, Nothing, 0, Nothing)
            With mHelp.MenuCommands
                .AddRange(New MenuCommand() { _
                    ResMenuCommand(MS.HelpContents), _
                    ResMenuCommand(MS.HelpUsing), _
                    ResMenuCommand(MS.HelpAbout, , AddressOf Click_HelpAbout) _
                    })
            End With

            'set up the menu control
            With .MenuCommands
                ' The order File, Edit, View, Help matters. An editor's extra menu is inserted at
                ' Count - 2, which is index 2 with these four items, placing it between Edit and
                ' View.
                .AddRange(New MenuCommand() {mFile, mEdit, mView, mHelp})
            End With
            .Dock = DockStyle.Top
        End With
        Return result
    End Function

    ''' <summary>
    ''' mFile, mEdit, mView and mHelp are the top-level menus. mFileClose, mFileNew and mFileSave
    ''' are kept so their text and enabled state can be changed.
    ''' </summary>
    Private mFile, mEdit, mView, mHelp As MenuCommand
    Private mFileClose, mFileNew, mFileSave As MenuCommand
    ''' <summary>
    ''' A VB upper bound of 4 gives five elements: four recent slots (0-3) plus the separator (4).
    ''' </summary>
    Private mFileRecent(4) As MenuCommand

    ''' <summary>
    ''' Toolbar positions are fixed: 0 New Item, 2 Save, 3 Save MOD, 5 Cut, 6 Copy, 7 Paste, 9 Undo,
    ''' 10 Redo and 12 Clear, with separators at 1, 4, 8 and 11. InitWorkspace and
    ''' _ActiveEditor_CapabilitiesChanged use these numbers, so inserting a command shifts them.
    ''' Every command starts disabled.
    ''' </summary>
    Private Function CreateToolbar() As ToolControl
        Dim result As New ToolControl
        With result
            'these are the commands to put on the toolbar
            With .Commands
                .AddRange(New CommandBase() { _
                    New ToolCommand(result, "New Item", Nothing, _Workspace.ToolbarIconImageList, 0, Nothing), _
                    New SeparatorCommand, _
                    New ToolCommand(result, MenuStr(MS.FileSave, True), AddressOf Click_FileSave, _Workspace.ToolbarIconImageList, 6, MS.FileSave), _
                    New ToolCommand(result, MenuStr(MS.FileSaveMod, True), AddressOf Click_FileSaveMod, _Workspace.ToolbarIconImageList, 7, MS.FileSaveMod), _
                    New SeparatorCommand, _
                    New ToolCommand(result, MenuStr(MS.EditCut, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 8, MS.EditCut), _
                    New ToolCommand(result, MenuStr(MS.EditCopy, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 9, MS.EditCopy), _
                    New ToolCommand(result, MenuStr(MS.EditPaste, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 10, MS.EditPaste), _
                    New SeparatorCommand, _
                    New ToolCommand(result, MenuStr(MS.EditUndo, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 11, MS.EditUndo), _
                    New ToolCommand(result, MenuStr(MS.EditRedo, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 12, MS.EditRedo), _
                    New SeparatorCommand, _
                    New ToolCommand(result, MenuStr(MS.EditClear, True), AddressOf Click_Edit, _Workspace.ToolbarIconImageList, 13, MS.EditClear) _
                    })
            End With
            Dim command As CommandBase
            For Each command In .Commands
                command.Enabled = False
            Next

            .Dock = DockStyle.Top
        End With
        Return result
    End Function

#End Region

#Region " Menu Subs "

    Private Sub Click_FileExit(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks for a .gmi file. If a MOD is already open it is closed first, and if that close is
    ''' cancelled ModOpen stays True and the chosen file is not loaded.
    ''' </summary>
    Private Sub Click_FileOpenMod(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New OpenFileDialog
        With dlg
            .AddExtension = True
            .CheckFileExists = True
            .CheckPathExists = True
            .Filter = "MOD Files|*.gmi"
            .FilterIndex = 0
            .Multiselect = False
            .RestoreDirectory = True
            .ShowReadOnly = False
            .Title = "Load MOD file"
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If ModOpen Then
                    Call Click_FileCloseMod(Me, e)
                End If
                If Not ModOpen Then
                    ModFile = Path.GetFullPath(.FileName)
                    InitWorkspace()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closing a MOD closes every tab, saves the .gmi, calls UnInit on each tool, then clears
    ''' ModFile, the active editor, the workspace tree and both New Item lists. Closing also reaches
    ''' this method with a CancelEventArgs as e. With no MOD open, Click_FileSaveMod returns at once
    ''' and UnInit is skipped.
    ''' </summary>
    Private Sub Click_FileCloseMod(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Click_FileCloseAll(sender, e)
        ' A cancelled close leaves the MOD open, saved as it was and with its tools initialised.
        If _TabControl.ActiveLeaf.TabPages.Count > 0 Then Exit Sub
        Click_FileSaveMod(sender, e)
        If ModOpen Then
            Dim kvp As DictionaryEntry
            For Each kvp In Tools.Tools
                CType(kvp.Value, Tool).UnInit()
            Next
        End If
        'If the user didn't cancel
        If _TabControl.ActiveLeaf.TabPages.Count = 0 Then
            ModFile = ""

            _ActiveEditor = Nothing
            _Workspace.Reset()
            mFileNew.MenuCommands.Clear()
            _MainToolbar.Commands(0).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Repeatedly closes the first page of the active leaf. CloseEditor removes that page, so the
    ''' count drops each time. The loop stops early when the user cancels a save prompt or a save
    ''' fails.
    ''' </summary>
    Private Sub Click_FileCloseAll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        While _TabControl.ActiveLeaf.TabPages.Count > 0
            If Not CloseEditor(CType(_TabControl.ActiveLeaf.TabPages(0).Control, IEditor), False) Then
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' When the active editor has focus, the command goes to its DoAction. Otherwise a keyboard
    ''' accelerator is sent back as keystrokes so the focused control handles it normally. For
    ''' example, Ctrl+C is Keys.Control (&amp;H20000) plus &amp;H43: the Control bit adds "^", and
    ''' &amp;H43 And &amp;HFF gives the character "C", so "^C" is sent. Shortcut.Del is sent as
    ''' "{DELETE}". Clicks from the menu or toolbar do nothing while the editor lacks focus.
    ''' </summary>
    Private Sub Click_Edit(ByVal sender As Object, ByVal e As EventArgs)
        If Not _ActiveEditor Is Nothing Then
            If CType(_ActiveEditor, Control).ContainsFocus Then
                _ActiveEditor.DoAction(CInt(sender.EnumValue))
            ElseIf TypeOf e Is Crownwood.DotNetMagic.Menus.MenuClickEventArgs AndAlso CType(e, Crownwood.DotNetMagic.Menus.MenuClickEventArgs).Source = Crownwood.DotNetMagic.Menus.MenuClickEventArgs.ClickSource.Accelerator Then
                Dim modifiers As String = ""
                If (CInt(CType(sender, MenuCommand).Shortcut) And Keys.Shift) <> 0 Then modifiers &= "+"
                If (CInt(CType(sender, MenuCommand).Shortcut) And Keys.Control) <> 0 Then modifiers &= "^"
                If CType(sender, MenuCommand).Shortcut = Shortcut.Del Then
                    SendKeys.Send(modifiers & "{DELETE}")
                Else
                    SendKeys.Send(modifiers & Chr(CInt(CType(sender, MenuCommand).Shortcut) And &HFF))
                End If
            End If
        End If
    End Sub

    Private Sub Click_EditFind(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    ''' <summary>
    ''' Saves the MOD. First every tab in the active leaf is asked to save, then the existing .gmi
    ''' is copied to .old, overwriting any earlier backup.
    ''' </summary>
    Private Sub Click_FileSaveMod(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not ModOpen Then Exit Sub
        Dim tp As TabPage
        For Each tp In _TabControl.ActiveLeaf.TabPages
            CType(tp.Control, IEditor).DoAction(Tool.Action.Save)
        Next

        If File.Exists(ModFile) Then File.Copy(ModFile, ModFile & ".old", True)

        'Create a MODinfo.gmi file at the FilePath\ModName\ directory
        'Open up a file stream
        Dim xmlw As New XmlTextWriter(ModFile & ".new", System.Text.Encoding.UTF8)
        xmlw.Formatting = Formatting.Indented

        'Start the document
        xmlw.WriteStartDocument()

        'Start the root element
        xmlw.WriteStartElement("MOD")

        Dim kvp As DictionaryEntry
        For Each kvp In Tools.Tools
            Dim tool As Tool = CType(kvp.Value, Tool)
            xmlw.WriteStartElement("TOOL")
            xmlw.WriteAttributeString("ToolName", tool.ToolName)

            tool.WriteXML(xmlw)

            'End tool node
            xmlw.WriteEndElement()
        Next
        'End root node
        xmlw.WriteEndElement()

        xmlw.WriteEndDocument()
        xmlw.Close()

        ' File.Move does not overwrite an existing file, so the old file is deleted first.
        File.Delete(ModFile)
        File.Move(ModFile & ".new", ModFile)
    End Sub

    Private Sub Click_FileClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Popup_File disables this item when there is no active editor.
        CloseEditor(_ActiveEditor)
    End Sub

    Private Sub Click_HelpAbout(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ab As New About
        ab.ShowDialog()
    End Sub

    Private Sub Click_ViewWorkspace(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _WorkspaceBar.Visible Then
            _manager.HideContent(_WorkspaceBar)
        Else
            _manager.ShowContent(_WorkspaceBar)
        End If
    End Sub

    Private Sub Click_ViewZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _ZoomBar.Visible Then
            _manager.HideContent(_ZoomBar)
        Else
            _manager.ShowContent(_ZoomBar)
        End If
    End Sub
    ''' <summary>
    ''' Toggles whether windows can be redocked, and copies the new value to ZoneMinMax and to every
    ''' content's hide and close buttons. _manager_LoadCustomConfig applies the same value from a
    ''' saved layout, and Popup_View shows the item checked while redocking is off.
    ''' </summary>
    Private Sub Click_ViewLockPositions(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me._manager.AllowRedocking = Not Me._manager.AllowRedocking
        Me._manager.ZoneMinMax = Me._manager.AllowRedocking
        Dim content As Content
        For Each content In Me._manager.Contents
            content.HideButton = Me._manager.AllowRedocking
            content.CloseButton = Me._manager.AllowRedocking
        Next content
    End Sub

    Private Sub Click_ViewToolbar(ByVal sender As Object, ByVal e As EventArgs)
        _MainToolbar.Visible = Not _MainToolbar.Visible
    End Sub

    Private Sub OnViewToolbar(ByVal sender As Object, ByVal e As EventArgs)
        ' The clicked entry's Text is the TitlebarName it was registered under in the constructor,
        ' so it finds that tool's content directly.
        Dim Content As Content = _Toolbars.Item(CType(sender, MenuCommand).Text)
        If Content.Visible Then
            Me._manager.HideContent(Content)
        Else
            Me._manager.ShowContent(Content)
        End If
    End Sub

    'Create a MOD
    Private Sub Click_FileNewMOD(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Ask the user for path and name
        Dim FolderDlg As New FolderBrowserDialog
        FolderDlg.Description = "Select a folder where to put the new MOD. A subfolder with the MOD name will be created in it."
        FolderDlg.SelectedPath = Environment.CurrentDirectory
        FolderDlg.ShowNewFolderButton = True

        If FolderDlg.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim NameBox As New InputBox(InputBox.AcceptedCharsFlag.All And Not InputBox.AcceptedCharsFlag.Path)
        If NameBox.ShowDialog("Enter a name for the new MOD.", "New MOD", "New MOD", Nothing) = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
        If ModOpen Then
            Call Click_FileCloseMod(sender, e)
        End If
        If ModOpen Then Exit Sub

        'Start doing things
        'Create the directory structure
        Directory.CreateDirectory(FolderDlg.SelectedPath & "\" & NameBox.Value)

        ModFile = FolderDlg.SelectedPath & "\" & NameBox.Value & "\" & NameBox.Value & ".gmi"

        'Update view and so
        InitWorkspace()

        Call Click_FileSaveMod(sender, e)
    End Sub

    Private Sub Click_ViewStatusbar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _Status.Visible = Not _Status.Visible
    End Sub

    Private Sub Click_FileSave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Saves only when the editor reports unsaved changes. The toolbar Save command is disabled
        ' when there is no active editor.
        If Not _ActiveEditor.Saved Then
            _ActiveEditor.DoAction(Tool.Action.Save)
        End If
    End Sub

    ''' <summary>
    ''' Runs each time View opens. It copies the actual visibility of each bar and the lock state
    ''' into the check marks, and the lock item is checked when redocking is off.
    ''' </summary>
    Private Sub Popup_View(ByVal item As Crownwood.DotNetMagic.Menus.MenuCommand)
        'Find the state of toolwindows and update the menus accordingly
        item.MenuCommands.Item(MenuStr(MS.ViewZoom)).Checked = _ZoomBar.Visible
        item.MenuCommands.Item(MenuStr(MS.ViewWorkspace)).Checked = _WorkspaceBar.Visible
        item.MenuCommands.Item(MenuStr(MS.ViewToolbar)).Checked = _MainToolbar.Visible
        item.MenuCommands.Item(MenuStr(MS.ViewStatusbar)).Checked = _Status.Visible
        item.MenuCommands.Item(MenuStr(MS.ViewLockPositions)).Checked = Not Me._manager.AllowRedocking
    End Sub


    ''' <summary>
    ''' Captions are reloaded from resources on every call because the previous call replaced their
    ''' placeholders. &lt;1&gt; becomes the tool name and &lt;2&gt; the editor title, so a caption
    ''' like Save &lt;1&gt; "&lt;2&gt;" would read Save Dialog "Main". With no editor, &lt;1&gt; and
    ''' the quoted "&lt;2&gt;", quotes included, are removed instead.
    ''' </summary>
    Private Sub Popup_File(ByVal item As Crownwood.DotNetMagic.Menus.MenuCommand)
        mFileSave.Text = MenuStr(MS.FileSave)
        mFileClose.Text = MenuStr(MS.FileClose)
        If Not _ActiveEditor Is Nothing Then
            mFileSave.Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Save)
            mFileSave.Text = mFileSave.Text.Replace("<1>", _ActiveEditor._Tool.ToolName)
            mFileSave.Text = mFileSave.Text.Replace("<2>", _ActiveEditor.Title)

            mFileClose.Enabled = True
            mFileClose.Text = mFileClose.Text.Replace("<1>", _ActiveEditor._Tool.ToolName)
            mFileClose.Text = mFileClose.Text.Replace("<2>", _ActiveEditor.Title)

            _MainMenu.MenuCommands.Item(MenuStr(MS.File)).MenuCommands.Item(MenuStr(MS.FileCloseAll)).Enabled = True
        Else
            mFileSave.Enabled = False
            mFileClose.Enabled = False

            mFileSave.Text = mFileSave.Text.Replace("<1>", "")
            mFileSave.Text = mFileSave.Text.Replace("""<2>""", "")

            mFileClose.Text = mFileClose.Text.Replace("<1>", "")
            mFileClose.Text = mFileClose.Text.Replace("""<2>""", "")

            item.MenuCommands.Item(MenuStr(MS.FileCloseAll)).Enabled = False
        End If
        ' File New, Save MOD and Close MOD are usable only while a MOD is open.
        If ModOpen Then
            item.MenuCommands.Item(MenuStr(MS.FileCloseMod)).Enabled = True
            item.MenuCommands.Item(MenuStr(MS.FileSaveMod)).Enabled = True
            item.MenuCommands.Item(MenuStr(MS.FileNew)).Enabled = True
        Else
            item.MenuCommands.Item(MenuStr(MS.FileCloseMod)).Enabled = False
            item.MenuCommands.Item(MenuStr(MS.FileSaveMod)).Enabled = False
            item.MenuCommands.Item(MenuStr(MS.FileNew)).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs the same path as Close MOD, and cancels the close if any tab survived, for example
    ''' after Cancel in a save prompt. The layout is saved in either case.
    ''' </summary>
    Private Sub MainFrame_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Click_FileCloseMod(sender, e)
        If _TabControl.ActiveLeaf.TabPages.Count = 0 Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
        _manager.SaveConfigToFile(LayoutPath)
    End Sub

    ''' <summary>
    ''' Activating a docking window with a title turns off the Edit items. They come back the next
    ''' time _ActiveEditor_CapabilitiesChanged runs with an active editor.
    ''' </summary>
    Private Sub _manager_WindowActivated(ByVal dm As DockingManager, ByVal wd As Crownwood.DotNetMagic.Docking.Window) Handles _manager.WindowActivated
        If wd.FullTitle.Length > 0 Then
            mEdit.MenuCommands.Item(MenuStr(MS.EditClear)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditCopy)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditCut)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditFindReplace)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditPaste)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditRedo)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditSelectAll)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditUndo)).Enabled = False
        End If
    End Sub

#End Region

#Region " Mod Handling "

    Private ReadOnly Property ModOpen() As Boolean
        Get
            Return (ModFile <> "")
        End Get
    End Property

    'The mod file
    Private Property ModFile() As String
        Get
            Return _ModFile
        End Get
        Set(ByVal Value As String)
            _ModFile = Value
            If ModOpen Then
                Text = ModName & " - " & Application.ProductName
            Else
                Text = Application.ProductName
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ends with a backslash so tools can append file names. It is used only after ModName has been
    ''' checked to be non-empty.
    ''' </summary>
    Private ReadOnly Property ModPath() As String
        Get
            Return Path.GetDirectoryName(ModFile) & "\"
        End Get
    End Property

    Private ReadOnly Property ModName() As String
        Get
            Return Path.GetFileNameWithoutExtension(ModFile)
        End Get
    End Property

    ''' <summary>
    ''' Maps the namespace of a tool's type to an image index. The same value is passed to Tool.Init
    ''' and used for that tool's tab images, so a tool's tree nodes and tabs share the same images.
    ''' Any other namespace gets 0.
    ''' </summary>
    Private Shared Function GetImageOffset(ByVal t As Type) As Integer
        Select Case t.Namespace
            Case "DB"
                Return 14
            Case "DLG"
                Return 15
            Case "STR"
                Return 16
            Case "IMG"
                Return 17
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Loads the MOD named by ModFile. DoEvents lets windows closed just before repaint before the
    ''' wait cursor is shown. The tree and both New Item lists are cleared first so a second load
    ''' does not duplicate them.
    ''' </summary>
    Public Sub InitWorkspace()
        Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        _Workspace.Reset()
        mFileNew.MenuCommands.Clear()
        _MainToolbar.Commands(0).Enabled = True
        CType(_MainToolbar.Commands(0), ToolCommand).MenuCommands.Clear()

        Dim ModInfo As New XmlDocument, ToolInfo As New Hashtable, topNode As XmlNode, chld As XmlNode
        ' If the file is missing or malformed, ToolInfo stays empty or partly filled, and each tool
        ' not found gets Nothing as its node. Element names are compared without regard to case. A
        ' duplicate ToolName makes Hashtable.Add throw, which stops reading the remaining tools.
        Try
            ModInfo.Load(ModFile)
            For Each topNode In ModInfo
                If topNode.Name.ToUpper = "MOD" Then
                    For Each chld In topNode
                        If chld.Name.ToUpper = "TOOL" Then
                            ToolInfo.Add(chld.Attributes("ToolName").InnerText, chld)
                        End If
                    Next
                End If
            Next
        Catch
        End Try

        ' With an empty ModFile no tools are initialised and only the cleared workspace remains.
        If ModName <> "" Then
            Dim ModNode As New Evvono.Windows.Forms.TreeNode(ModName, 0)
            _Workspace.Nodes.Add(ModNode)

            Dim kvp As DictionaryEntry
            For Each kvp In Tools.Tools
                Dim tool As Tool = CType(kvp.Value, Tool)
                ' Each tool receives the MOD folder, its own TOOL node (or Nothing) and its image
                ' offset. If one tool fails, the window goes back to the same state that closing a
                ' MOD leaves and loading stops.
                If Not tool.Init(ModPath, CType(ToolInfo.Item(tool.ToolName), XmlNode), GetImageOffset(tool.GetType())) Then
                    Evvono.Windows.Forms.MessageBox.Show("One tool failed to initialize. MOD cannot be loaded", "Error loading MOD", MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing, 0)
                    ModFile = ""
                    _ActiveEditor = Nothing
                    _Workspace.Reset()
                    mFileNew.MenuCommands.Clear()
                    _MainToolbar.Commands(0).Enabled = False
                    Exit Sub
                End If
                If Not tool.ToolNode Is Nothing Then
                    ModNode.Nodes.Add(tool.ToolNode)
                End If
                ' The same NewItems commands go both into File > New and into the dropdown of
                ' toolbar command 0.
                If Not tool.NewItems Is Nothing Then
                    mFileNew.MenuCommands.AddRange(tool.NewItems)
                End If
                If Not tool.NewItems Is Nothing Then
                    CType(_MainToolbar.Commands(0), ToolCommand).MenuCommands.AddRange(tool.NewItems)
                End If

                ' Removing each handler before adding it means loading several MODs in one session
                ' does not subscribe a tool twice.
                RemoveHandler tool.NewEditorCreated, AddressOf OnNewEditorCreated
                RemoveHandler tool.EditorActivate, AddressOf OnEditorActivate
                RemoveHandler tool.RequireEditorClose, AddressOf OnRequireEditorClose

                RemoveHandler tool.LoadProgress, AddressOf OnToolLoadProgress
                AddHandler tool.LoadProgress, AddressOf OnToolLoadProgress

                AddHandler tool.NewEditorCreated, AddressOf OnNewEditorCreated
                AddHandler tool.EditorActivate, AddressOf OnEditorActivate
                AddHandler tool.RequireEditorClose, AddressOf OnRequireEditorClose
            Next
            ModNode.Expand()
            _Workspace.ShowPlusMinus = True
            _Workspace.ShowRootLines = True
            _Workspace.ShowLines = True
        End If
        _MainToolbar.Refresh()
    End Sub


    ''' <summary>
    ''' Any progress outside 0 to 1 hides the panel. Inside that range the value is scaled and
    ''' rounded with CInt's banker's rounding: 0.374 gives 37 and 0.125 gives 12. The panel is
    ''' repainted and messages pumped only when the percent, visibility or text changed, which
    ''' avoids a repaint on every report during a long load.
    ''' </summary>
    Private Sub OnToolLoadProgress(ByVal Processtext As String, ByVal progress As Single)
        Dim percent As Integer
        Dim refresh As Boolean
        If progress < 0 Or progress > 1 Then
            _ProgressPanel.Visible = False
        Else
            percent = CInt(100 * progress)
            If _ProgressBar.Value <> percent Then
                _ProgressBar.Value = percent
                refresh = True
            End If
            If Not _ProgressPanel.Visible Then
                _ProgressPanel.Visible = True
                refresh = True
            End If
            If _ProgressLabel.Text <> Processtext Then
                _ProgressLabel.Text = Processtext
                refresh = True
            End If
            If refresh Then
                _ProgressPanel.Refresh()
                Application.DoEvents()
            End If
        End If
    End Sub

    Private Sub OnNewEditorCreated(ByVal Tool As Tool, ByVal edt As IEditor)
        AddEditor(edt)
    End Sub

    ''' <summary>
    ''' Brings an existing editor's tab to the front of the leaf that holds it. If its page is in no
    ''' leaf, this throws MissingMemberException.
    ''' </summary>
    Private Sub OnEditorActivate(ByVal Tool As Tool, ByVal edt As IEditor)
        Dim leaf As TabGroupLeaf = _TabControl.LeafForPage(edt.TabPage)
        If Not leaf Is Nothing Then
            _TabControl.ActiveLeaf = _TabControl.LeafForPage(edt.TabPage)
            _TabControl.ActiveLeaf.TabControl.SelectedTab = edt.TabPage
        Else
            Throw New MissingMemberException()
        End If
    End Sub

    Private Sub OnRequireEditorClose(ByVal Tool As Tool, ByVal edt As IEditor)
        ' Closes at a tool's request with force set, so the user is not asked to save.
        CloseEditor(edt, True, True)
    End Sub

    ''' <summary>
    ''' Adds the editor to the active leaf and selects it. The TabPage back-reference stored on the
    ''' editor is what CloseEditor and OnEditorActivate use to find the page later.
    ''' </summary>
    Private Sub AddEditor(ByVal edt As IEditor)
        _TabControl.Visible = True
        Dim tp As New TabPage(edt.Title, CType(edt, Control), GetImageOffset(edt._Tool.GetType()))
        edt.TabPage = tp
        _TabControl.ActiveLeaf.TabPages.Add(tp)
        _TabControl.ActiveLeaf.TabControl.SelectedTab = tp
    End Sub

    ''' <summary>
    ''' Returns False when the user cancels or the save fails, and True otherwise. NotifyClosed runs
    ''' before the page is removed. Remove is False when called from the tab control's own close
    ''' request, because the tab control removes the page itself unless the request is cancelled.
    ''' </summary>
    Private Function CloseEditor(ByVal edt As IEditor, Optional ByVal force As Boolean = False, Optional ByVal Remove As Boolean = True) As Boolean
        If Not (edt.Saved Or force) Then
            Select Case Evvono.Windows.Forms.MessageBox.Show("Do you want to save " & edt._Tool.ToolName & " """ & edt.Title & """ ?", "Save changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, Nothing, 0)
                Case Evvono.Windows.Forms.DialogResult.No 'Do nothing and close.
                Case Evvono.Windows.Forms.DialogResult.Yes
                    If Not edt.DoAction(Tool.Action.Save) Then Return False
                Case Evvono.Windows.Forms.DialogResult.Cancel
                    Return False
            End Select
        End If
        edt.NotifyClosed()
        If Remove Then
            _TabControl.LeafForPage(edt.TabPage).TabPages.Remove(edt.TabPage)
        End If
        Return True
    End Function

    ''' <summary>
    ''' A page change is treated as a focus change so the active editor and commands follow the
    ''' selected tab.
    ''' </summary>
    Private Sub _TabControl_PageChanged(ByVal tg As TabbedGroups, ByVal tp As TabPage) Handles _TabControl.PageChanged
        _TabControl_FocusedDocumentChanged(tg, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Also runs when the workspace tree gains or loses focus. While the tree has focus,
    ''' _ActiveEditor becomes Nothing and editor commands are disabled.
    ''' </summary>
    Private Sub _TabControl_FocusedDocumentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _TabControl.ProminentLeafChanged, _Workspace.LostFocus, _Workspace.GotFocus
        ' The previous editor is told it lost focus and its extra menu is removed, so at most one
        ' editor menu is shown at a time.
        If Not _ActiveEditor Is Nothing Then
            _ActiveEditor.NotifyFocus(False)
            If Not _ActiveEditor.AdditionalMenu Is Nothing Then
                If _MainMenu.MenuCommands.Contains(_ActiveEditor.AdditionalMenu) Then
                    _MainMenu.MenuCommands.Remove(_ActiveEditor.AdditionalMenu)
                End If
            End If

        End If
        ' The selected tab of the active leaf becomes the active editor unless the workspace tree
        ' has focus.
        If Not _TabControl.ActiveLeaf.TabControl.SelectedTab Is Nothing And Not _Workspace.Focused Then
            _ActiveEditor = CType(_TabControl.ActiveLeaf.TabControl.SelectedTab.Control, IEditor)
            _ActiveEditor.NotifyFocus(True)
            Text = ModName & " - " & Application.ProductName & " - " & _ActiveEditor.TabPage.Title
            If Not _ActiveEditor.AdditionalMenu Is Nothing Then
                If Not _MainMenu.MenuCommands.Contains(_ActiveEditor.AdditionalMenu) Then
                    _MainMenu.MenuCommands.Insert(_MainMenu.MenuCommands.Count - 2, _ActiveEditor.AdditionalMenu)
                End If
            End If
        Else
            _ActiveEditor = Nothing
            If ModOpen Then
                Text = ModName & " - " & Application.ProductName
            End If
        End If
        ' Called directly because assigning _ActiveEditor does not raise CapabilitiesChanged.
        _ActiveEditor_CapabilitiesChanged(_ActiveEditor)
    End Sub

    ''' <summary>
    ''' New Item and Save MOD follow ModOpen. Save is enabled only if the editor can save and has
    ''' unsaved changes, and the other commands follow IsCapableOf. Popup_File runs at the end so
    ''' the File items match the new editor before the menu is next opened.
    ''' </summary>
    Private Sub _ActiveEditor_CapabilitiesChanged(ByVal edt As IEditor) Handles _ActiveEditor.CapabilitiesChanged
        _MainToolbar.Commands(0).Enabled = ModOpen
        _MainToolbar.Commands(3).Enabled = ModOpen
        If _ActiveEditor Is Nothing Then
            _MainToolbar.Commands(2).Enabled = False
            _MainToolbar.Commands(5).Enabled = False
            _MainToolbar.Commands(6).Enabled = False
            _MainToolbar.Commands(7).Enabled = False
            _MainToolbar.Commands(9).Enabled = False
            _MainToolbar.Commands(10).Enabled = False
            _MainToolbar.Commands(12).Enabled = False

            mEdit.MenuCommands.Item(MenuStr(MS.EditClear)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditCopy)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditCut)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditFindReplace)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditPaste)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditRedo)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditSelectAll)).Enabled = False
            mEdit.MenuCommands.Item(MenuStr(MS.EditUndo)).Enabled = False
        Else
            _MainToolbar.Commands(2).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Save) And Not _ActiveEditor.Saved
            _MainToolbar.Commands(5).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Cut)
            _MainToolbar.Commands(6).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Copy)
            _MainToolbar.Commands(7).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Paste)
            _MainToolbar.Commands(9).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Undo)
            _MainToolbar.Commands(10).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Redo)
            _MainToolbar.Commands(12).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Delete)

            mEdit.MenuCommands.Item(MenuStr(MS.EditClear)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Delete)
            mEdit.MenuCommands.Item(MenuStr(MS.EditCopy)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Copy)
            mEdit.MenuCommands.Item(MenuStr(MS.EditCut)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Cut)
            mEdit.MenuCommands.Item(MenuStr(MS.EditFindReplace)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.FindReplace)
            mEdit.MenuCommands.Item(MenuStr(MS.EditPaste)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Paste)
            mEdit.MenuCommands.Item(MenuStr(MS.EditRedo)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Redo)
            mEdit.MenuCommands.Item(MenuStr(MS.EditSelectAll)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.SelectAll)
            mEdit.MenuCommands.Item(MenuStr(MS.EditUndo)).Enabled = _ActiveEditor.IsCapableOf(Tool.Action.Undo)
        End If
        Call Popup_File(mFile)
    End Sub

    Private Sub _ActiveEditor_TitleChanged(ByVal Editor As IEditor) Handles _ActiveEditor.TitleChanged
        ' Rebuilds the caption as MOD name, product and tab title whenever the active editor
        ' reports a new title.
        Text = ModName & " - " & Application.ProductName & " - " & _ActiveEditor.TabPage.Text
    End Sub

    Private Sub _TabControl_PageCloseRequest(ByVal tg As TabbedGroups, ByVal e As TGCloseRequestEventArgs) Handles _TabControl.PageCloseRequest
        If Not e.TabPage Is Nothing Then
            ' Remove is False here because the tab control removes the page itself when the
            ' request is not cancelled.
            e.Cancel = Not CloseEditor(CType(e.TabPage.Control, IEditor), False, False)
        End If
    End Sub

    ''' <summary>
    ''' Reads exactly the single element that _manager_SaveCustomConfig writes, and applies the
    ''' value to the same properties as Click_ViewLockPositions. Boolean.Parse accepts the "True" or
    ''' "False" text produced by ToString. Anything else throws; if that reaches the constructor's
    ''' Catch, the layout file is deleted and the application exits.
    ''' </summary>
    Private Sub _manager_LoadCustomConfig(ByVal xmlIn As System.Xml.XmlTextReader) Handles _manager.LoadCustomConfig
        Me._manager.AllowRedocking = Boolean.Parse(xmlIn.ReadElementString("AllowRedocking"))
        Me._manager.ZoneMinMax = Me._manager.AllowRedocking
        Dim content As Content
        For Each content In Me._manager.Contents
            content.HideButton = Me._manager.AllowRedocking
            content.CloseButton = Me._manager.AllowRedocking
        Next content
    End Sub

    Private Sub _manager_SaveCustomConfig(ByVal xmlOut As System.Xml.XmlTextWriter) Handles _manager.SaveCustomConfig
        ' Stores the lock state in the layout file so it is restored at the next start.
        xmlOut.WriteElementString("AllowRedocking", Me._manager.AllowRedocking.ToString())
    End Sub

#End Region

End Class
