Imports System.IO
Imports System.Xml
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports GLEditor

''' <summary>
''' Each test drives a shown MainFrame through its menus, main toolbar, Workspace tree and modal
''' dialogs, then checks the window's state and the files it writes: MOD files and the docking
''' layout file.
''' </summary>
Public Class MainFrameTests

    ''' <summary>
    ''' The tools of the registry, in its order.
    ''' </summary>
    Private Shared ReadOnly ToolNames() As String = {"String Table", "Images Resources", "Database Table", "Dialog Resource"}

    Private Shared ReadOnly Property LayoutFile() As String
        Get
            ' UserAppDataPath ends in a folder for the version, so its parent is shared by every
            ' version; the process test at the end builds the same layout path under its own
            ' config home.
            Return Path.Combine(Directory.GetParent(Application.UserAppDataPath).FullName, "Toolbars.xml")
        End Get
    End Property

    ''' <summary>
    ''' A shown main window; with no layout left by another test unless keepLayout.
    ''' </summary>
    Private Shared Function StartFrame(Optional ByVal keepLayout As Boolean = False) As MainFrame
        ' File.Delete does nothing when the file is missing, so the first run needs no check.
        If Not keepLayout Then File.Delete(LayoutFile)
        Dim frame As New MainFrame
        frame.Show()
        UI.Pump()
        Return frame
    End Function

    Private Shared Sub OpenMod(ByVal frame As MainFrame, ByVal gmi As String)
        UI.Answers(Nothing, Sub(dialog)
                                  ' The combo box with DropDown style is the editable one that
                                  ' takes a typed path.
                                  UI.Find(Of ComboBox)(dialog, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = gmi
                                  UI.Find(Of Button)(dialog, "Open").PerformClick()
                              End Sub)
        ' The lambda is handed over before the menu click that shows the Open dialog.
        UI.ClickMenu(frame, "File", "Open MOD...")
    End Sub

    Private Shared Function MainToolbar(ByVal frame As MainFrame) As ToolControl
        ' The main toolbar is the first ToolControl among the window's direct children.
        Return frame.Controls.OfType(Of ToolControl)().First()
    End Function

    Private Shared Function Workspace(ByVal frame As MainFrame) As Workspace
        Return UI.Find(Of Workspace)(frame)
    End Function

    <Fact>
    Public Sub StartShowsTheMenusTheDisabledToolbarAndTheWorkspaceDockedRight()
        UI.Start(Sub()
                   Dim frame As MainFrame = StartFrame()
                   ' Mnemonic ampersands are removed so that the plain captions are compared.
                   Assert.Equal(New String() {"File", "Edit", "View", "Help"}, UI.Find(Of MenuStrip)(frame).Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text.Replace("&", "")).ToArray())
                   ' With no MOD open, every command of the main toolbar starts disabled.
                   Assert.All(MainToolbar(frame).Commands.Cast(Of Crownwood.DotNetMagic.Controls.Command.CommandBase)(), Sub(c) Assert.False(c.Enabled))
                   Dim ws As Workspace = Workspace(frame)
                   Assert.True(ws.Visible)
                   Dim zone As Control = ws.Parent
                   ' The workspace sits inside docking containers, and the walk up stops at the
                   ' Zone whose Dock gives the side.
                   While Not TypeOf zone Is Zone
                       zone = zone.Parent
                   End While
                   Assert.Equal(DockStyle.Right, zone.Dock)
                   ' The Dialog tool's toolbars share one window, docked left.
                   Assert.Equal(DockStyle.Left, UI.Find(Of WindowContent)(frame, Function(w) w.Text = "Dialogs").ParentZone.Dock)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub NewModAsksForAFolderAndANameThenWritesTheModFile()
        UI.Start(Sub()
                   ' The trailing backslash is removed so the folder combines cleanly into paths.
                   Dim dir As String = UI.NewFolder().TrimEnd("\"c)
                   ' The current directory is set to the new folder, and the MOD file is then
                   ' expected under Alpha\Alpha.gmi in it.
                   Environment.CurrentDirectory = dir
                   Dim frame As MainFrame = StartFrame()
                   UI.Answers(Nothing, Sub(folders)
                                             ' The name dialog comes up after OK in the folder
                                             ' dialog, so its lambda is handed over inside the
                                             ' folder's lambda, before OK is pressed.
                                             UI.Answers(Nothing, Sub(name)
                                                                       UI.Find(Of TextBox)(name).Text = "Alpha"
                                                                       UI.Find(Of Button)(name, "Ok").PerformClick()
                                                                   End Sub)
                                             UI.Find(Of Button)(folders, "OK").PerformClick()
                                         End Sub)
                   UI.ClickMenu(frame, "File", "New MOD...")

                   Dim gmi As New XmlDocument
                   gmi.Load(Path.Combine(dir, "Alpha", "Alpha.gmi"))
                   Assert.Equal("MOD", gmi.DocumentElement.Name)
                   ' One TOOL element is written per registry tool, in registry order, each
                   ' identified by its ToolName attribute.
                   Assert.Equal(ToolNames, gmi.DocumentElement.SelectNodes("TOOL").Cast(Of XmlElement)().Select(Function(t) t.GetAttribute("ToolName")).ToArray())
                   Assert.Equal("Alpha", Workspace(frame).Nodes(0).Text)
                   Assert.Equal(ToolNames.Length, Workspace(frame).Nodes(0).Nodes.Count)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenModShowsTheModAndSaveModKeepsThePreviousFile()
        UI.Start(Sub()
                   Dim dir As String = UI.NewFolder().TrimEnd("\"c)
                   Dim gmi As String = Path.Combine(dir, "Beta.gmi")
                   ' A minimal MOD file with no tools is enough to open.
                   File.WriteAllText(gmi, "<?xml version=""1.0""?><MOD></MOD>")
                   Dim frame As MainFrame = StartFrame()
                   OpenMod(frame, gmi)
                   Assert.Equal("Beta", Workspace(frame).Nodes(0).Text)
                   ' The window title begins with the MOD's name.
                   Assert.StartsWith("Beta - ", frame.Text)

                   UI.ClickMenu(frame, "File", "Save MOD")
                   ' Save MOD keeps the earlier file in a copy with ".old" appended and writes the
                   ' tools into the file itself.
                   Assert.Equal("<?xml version=""1.0""?><MOD></MOD>", File.ReadAllText(gmi & ".old"))
                   Dim saved As New XmlDocument
                   saved.Load(gmi)
                   Assert.Equal(ToolNames.Length, saved.DocumentElement.SelectNodes("TOOL").Count)

                   UI.ClickMenu(frame, "File", "Close MOD")
                   Assert.Equal(0, Workspace(frame).Nodes.Count)
                   ' Close MOD empties the Workspace and disables Save MOD.
                   Assert.False(UI.MenuItem(frame, "File", "Save MOD").Enabled)
                   frame.Close()
               End Sub)
    End Sub

    ''' <summary>
    ''' Double-clicks the tool's node in the Workspace and gives the editor that opens in a tab.
    ''' </summary>
    Private Shared Function OpenEditor(ByVal frame As MainFrame, ByVal tool As String) As Control
        Dim ws As Workspace = Workspace(frame)
        Dim node As TreeNode = ws.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = tool)
        ' OnNodeMouseDoubleClick is protected, so it is invoked directly with a left-button click
        ' count of 2 on the node.
        GetType(Workspace).GetMethod("OnNodeMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ws, New Object() {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0)})
        UI.Pump()
        ' The editor that opened is the control of the selected tab in the active leaf of the
        ' tabbed groups.
        Return UI.Find(Of TabbedGroups)(frame).ActiveLeaf.TabControl.SelectedTab.Control
    End Function

    ''' <summary>
    ''' Presses a button of the main toolbar with the mouse.
    ''' </summary>
    Private Shared Sub PressToolbar(ByVal frame As MainFrame, ByVal index As Integer)
        Dim bar As ToolControl = MainToolbar(frame)
        bar.Refresh()
        ' The stand-in lays the commands out left to right when it paints.
        Dim target As Object = bar.Commands(index)
        ' The Command property of CommandState isn't public, so it is read through reflection.
        Dim command As Reflection.PropertyInfo = GetType(CommandState).GetProperty("Command", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Every x along the toolbar's middle row is probed until the state whose command is the
        ' wanted one is found.
        Dim last As CommandState = Enumerable.Range(0, bar.Width).Select(Function(x) bar.CommandStateFromPoint(New Point(x, bar.Height \ 2))).First(Function(c) c IsNot Nothing AndAlso command.GetValue(c) Is target)
        Dim at As Rectangle = last.DrawRect
        ' The click lands at the centre of that command's drawn rectangle.
        Dim center As New MouseEventArgs(MouseButtons.Left, 1, at.X + at.Width \ 2, at.Y + at.Height \ 2, 0)
        ' Move, down and up are raised in that order, as a real click delivers them.
        For Each handler As String In New String() {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            GetType(ToolControl).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, New Object() {center})
        Next
        UI.Pump()
    End Sub

    <Fact>
    Public Sub EditMenuAndToolbarReachTheActiveEditor()
        UI.Start(Sub()
                   Dim dir As String = UI.NewFolder().TrimEnd("\"c)
                   ' Two 4 x 4 PNG files give the Images Resources editor two items to list.
                   Directory.CreateDirectory(Path.Combine(dir, "images"))
                   For Each name As String In New String() {"a.png", "b.png"}
                       Using bmp As New Bitmap(4, 4)
                           bmp.Save(Path.Combine(dir, "images", name), Imaging.ImageFormat.Png)
                       End Using
                   Next
                   File.WriteAllText(Path.Combine(dir, "Gamma.gmi"), "<MOD/>")
                   Dim frame As MainFrame = StartFrame()
                   OpenMod(frame, Path.Combine(dir, "Gamma.gmi"))
                   Dim images As ListView = UI.Find(Of ListView)(OpenEditor(frame, "Images Resources"))
                   ' The list is focused so that the Edit menu works on it.
                   images.Focus()
                   UI.Pump()
                   ' Clear is disabled until something is selected; Select All then selects both
                   ' images and enables it.
                   Assert.False(UI.MenuItem(frame, "Edit", "Clear").Enabled)
                   UI.ClickMenu(frame, "Edit", "Select All")
                   Assert.Equal(2, images.SelectedItems.Count)
                   Assert.True(UI.MenuItem(frame, "Edit", "Clear").Enabled)

                   Dim asked As String = Nothing
                   UI.Answers(Nothing, Sub(box)
                                             asked = box.Text
                                             UI.Find(Of Button)(box, "No").PerformClick()
                                         End Sub)
                   ' The toolbar button at index 12 must bring up a message, and answering No
                   ' leaves both image files on disk.
                   PressToolbar(frame, 12)
                   Assert.NotNull(asked)
                   Assert.Equal(2, Directory.GetFiles(Path.Combine(dir, "images")).Length)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub CancelAtTheSavePromptKeepsTheModItsEditorAndTheWindow()
        UI.Start(Sub()
                   Dim gmi As String = Path.Combine(UI.NewFolder().TrimEnd("\"c), "Delta.gmi")
                   File.WriteAllText(gmi, "<MOD/>")
                   Dim frame As MainFrame = StartFrame()
                   OpenMod(frame, gmi)
                   ' New, then Dialog Resource, opens one editor tab in the active leaf.
                   UI.ClickMenu(frame, "File", "New", "Dialog Resource")
                   Dim pages As TabGroupLeaf = UI.Find(Of TabbedGroups)(frame).ActiveLeaf
                   Assert.Equal(1, pages.TabPages.Count)

                   Dim asked As New List(Of String)
                   Dim editor As Control = pages.TabControl.SelectedTab.Control
                   UI.Answer("Cancel", asked)
                   ' The close button at the right end of the tabs.
                   GetType(LeafTabControl).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pages.TabControl, New Object() {New MouseEventArgs(MouseButtons.Left, 1, pages.TabControl.ClientSize.Width - 12, 12, 0)})
                   UI.Pump()
                   ' Cancel at the prompt keeps the same editor in the selected tab.
                   Assert.Same(editor, pages.TabControl.SelectedTab.Control)
                   UI.Answer("Cancel", asked)
                   UI.ClickMenu(frame, "File", "Close MOD")
                   UI.Answer("Cancel", asked)
                   frame.Close()
                   UI.Pump()
                   ' Each of the three closings, of the tab, the MOD and the window, asked once to
                   ' save changes and was cancelled.
                   Assert.Equal(New String() {"Save changes", "Save changes", "Save changes"}, asked.ToArray())
                   Assert.False(frame.IsDisposed)
                   Assert.Equal(1, pages.TabPages.Count)
                   Assert.Equal("Delta", Workspace(frame).Nodes(0).Text)
                   Assert.True(UI.MenuItem(frame, "File", "Save MOD").Enabled)

                   ' Answering No closes without saving, removing the tab and the MOD's node.
                   UI.Answer("No", asked)
                   UI.ClickMenu(frame, "File", "Close MOD")
                   Assert.Equal(0, pages.TabPages.Count)
                   Assert.Equal(0, Workspace(frame).Nodes.Count)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub AMalformedModFileLoadsAsAnEmptyMod()
        UI.Start(Sub()
                   Dim gmi As String = Path.Combine(UI.NewFolder().TrimEnd("\"c), "Broken.gmi")
                   ' The file breaks off inside an attribute, so it is not well-formed XML.
                   File.WriteAllText(gmi, "<MOD><TOOL ToolName=")
                   Dim frame As MainFrame = StartFrame()
                   OpenMod(frame, gmi)
                   Assert.Equal("Broken", Workspace(frame).Nodes(0).Text)
                   ' The broken file still gives a MOD named after the file, with one node for
                   ' each tool.
                   Assert.Equal(ToolNames.Length, Workspace(frame).Nodes(0).Nodes.Count)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ViewShowsAndHidesTheWindowsAndTheLockIsRestoredAtTheNextStart()
        UI.Start(Sub()
                   Dim frame As MainFrame = StartFrame()
                   Assert.True(UI.MenuItem(frame, "View", "Workspace").Checked)
                   UI.ClickMenu(frame, "View", "Workspace")
                   Assert.False(Workspace(frame).Visible)
                   Assert.False(UI.MenuItem(frame, "View", "Workspace").Checked)
                   Assert.False(UI.MenuItem(frame, "View", "Zoom").Checked)
                   UI.ClickMenu(frame, "View", "Zoom")
                   Assert.True(UI.Find(Of Zoom)(frame).Visible)
                   UI.ClickMenu(frame, "View", "Toolbar")
                   Assert.False(MainToolbar(frame).Visible)
                   ' The position lock is turned on last, and closing the window writes the layout
                   ' that the second start reads.
                   UI.ClickMenu(frame, "View", "Lock positions")
                   frame.Close()
               End Sub)
        UI.Start(Sub()
                   Dim layout As New XmlDocument
                   ' The layout file written on closing is read before the second start so its
                   ' saved sizes can be compared.
                   layout.Load(LayoutFile)
                   Dim frame As MainFrame = StartFrame(keepLayout:=True)
                   Assert.True(UI.MenuItem(frame, "View", "Lock positions").Checked)
                   Assert.True(UI.MenuItem(frame, "View", "Zoom").Checked)
                   Dim zoom As Control = UI.Find(Of Zoom)(frame)
                   While Not TypeOf zoom Is Zone
                       zoom = zoom.Parent
                   End While
                   ' The Zoom window's zone keeps the width stored for the right edge's Zone in
                   ' the layout file.
                   Assert.Equal(layout.SelectSingleNode("//Zone[@Edge='Right']/@Size").Value, zoom.Width.ToString())
                   ' The Workspace hidden in the first run stays hidden after the restart.
                   Assert.False(UI.MenuItem(frame, "View", "Workspace").Checked)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheProductAndVersion()
        UI.Start(Sub()
                   Dim frame As MainFrame = StartFrame()
                   Dim shown As Form = Nothing
                   UI.Answers(Nothing, Sub(dialog)
                                             shown = dialog
                                             dialog.Close()
                                         End Sub)
                   UI.ClickMenu(frame, "Help", "About...")
                   Assert.IsType(Of About)(shown)
                   ' The version is shown with its first three parts: major, minor and build.
                   Assert.Equal("GLEditor version " & GetType(MainFrame).Assembly.GetName().Version.ToString(3), UI.Find(Of Label)(shown).Text)
                   frame.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ADamagedLayoutFileIsDeletedAtStart()
        ' The program ends after its message, so it runs as a process of its own.
        Dim home As String = UI.NewFolder().TrimEnd("\"c)
        ' Mono keeps application data under XDG_CONFIG_HOME, so the layout path is built where the
        ' program will look for it.
        Dim layout As String = Path.Combine(home, "GLEditor", "GLEditor", "Toolbars.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(layout))
        File.WriteAllText(layout, "<DockingConfig><Zone Edge=")
        ' UseShellExecute must be False for EnvironmentVariables to reach the started process.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GLEditor.exe") & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("XDG_CONFIG_HOME") = home
        Using program As Process = Process.Start(start)
            Dim waited As Integer = 0
            ' The file is polled every 100 ms for up to 30 seconds until it is gone.
            While File.Exists(layout) And waited < 30000
                Threading.Thread.Sleep(100)
                waited += 100
            End While
            Assert.False(File.Exists(layout))
            ' A program still running is killed, so the test leaves no process behind.
            If Not program.HasExited Then program.Kill()
        End Using
    End Sub

End Class
