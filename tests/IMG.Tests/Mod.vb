''' <summary>
''' A MOD folder of the test's own with images in it, and the Images Resources tool started on it
''' and its editor opened as the program does.
''' </summary>
Public Module [Mod]

    ''' <summary>
    ''' Writes a picture of the size and colour under the MOD's images folder (or at a full path), in
    ''' the format its extension names; ".tga" is an uncompressed 24-bit TARGA file.
    ''' </summary>
    Public Function Picture(ByVal Basedir As String, ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal colour As Color) As String
        Dim file As String = If(Path.IsPathRooted(name), name, Path.Combine(Path.Combine(Basedir.TrimEnd("\"c), "images"), name))
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        If Path.GetExtension(file) = ".tga" Then
            Using fs As FileStream = IO.File.Create(file)
                fs.Write(New Byte() {0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0, CByte(width), 0, CByte(height), 0, 24, 0}, 0, 18)
                For i As Integer = 1 To width * height
                    fs.Write(New Byte() {colour.B, colour.G, colour.R}, 0, 3)
                Next
            End Using
        Else
            Using b As New Bitmap(width, height)
                Using g As Graphics = Graphics.FromImage(b)
                    g.Clear(colour)
                End Using
                Dim formats As New Dictionary(Of String, Imaging.ImageFormat) From {{".bmp", Imaging.ImageFormat.Bmp}, {".png", Imaging.ImageFormat.Png}, {".jpg", Imaging.ImageFormat.Jpeg}}
                b.Save(file, formats(Path.GetExtension(file)))
            End Using
        End If
        Return file
    End Function

    ''' <summary>
    ''' The names of the files under the MOD's images folder, relative to it, with "/" between folders.
    ''' </summary>
    Public Function Files(ByVal Basedir As String) As String()
        Dim root As String = Path.Combine(Basedir.TrimEnd("\"c), "images")
        Return Directory.GetFiles(root, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(root.Length + 1)).OrderBy(Function(f) f).ToArray()
    End Function

    Public Function StartTool(ByVal Basedir As String) As Tool
        Dim t As New Tool
        Assert.True(t.Init(Basedir, Nothing, 16))
        Return t
    End Function

    ''' <summary>
    ''' Double-clicks the tool's Workspace node and shows the editor it hands out in a window.
    ''' </summary>
    Public Function OpenEditor(ByVal t As Tool) As Editor
        Return CType(ShowEditor(t, Sub() t.ToolNode.InvokeDoubleClick(Nothing, EventArgs.Empty), 900), Editor)
    End Function

    ''' <summary>
    ''' Closes the editors' windows as the program closes their tabs, and lets the refreshes their
    ''' change notices started finish.
    ''' </summary>
    Public Sub CloseEditors()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            For Each edt As Editor In All(Of Editor)(f)
                edt.NotifyClosed()
            Next
            f.Dispose()
        Next
        Threading.Thread.Sleep(500)
        Pump()
    End Sub

    Public Function Tree(ByVal edt As Editor) As TreeView
        Return All(Of TreeView)(All(Of Evvono.Windows.Forms.FolderTreeView)(edt).Single()).Single()
    End Function

    Public Function List(ByVal edt As Editor) As ListView
        Return All(Of ListView)(All(Of Evvono.Windows.Forms.ImageView)(edt).Single()).Single()
    End Function

    ''' <summary>
    ''' The labels of the tree's nodes, depth first, each indented by two spaces a level.
    ''' </summary>
    Public Function Labels(ByVal nodes As TreeNodeCollection, Optional ByVal indent As String = "") As List(Of String)
        Dim found As New List(Of String)
        For Each n As TreeNode In nodes
            found.Add(indent & n.Text)
            found.AddRange(Labels(n.Nodes, indent & "  "))
        Next
        Return found
    End Function

    ''' <summary>
    ''' The file names the image list shows, by ID.
    ''' </summary>
    Public Function Listed(ByVal edt As Editor) As String()
        Return List(edt).Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(5).Text).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' The list's item for the file name.
    ''' </summary>
    Public Function Item(ByVal edt As Editor, ByVal name As String) As ListViewItem
        Return List(edt).Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(5).Text = name)
    End Function

    ''' <summary>
    ''' The editor's toolbar button with the status text.
    ''' </summary>
    Public Function Button(ByVal edt As Editor, ByVal status As String) As Evvono.Windows.Forms.ToolCommand
        Return All(Of Crownwood.DotNetMagic.Controls.ToolControl)(edt).Single().Commands.Cast(Of Object)().OfType(Of Evvono.Windows.Forms.ToolCommand)().Single(Function(c) c.StatusText = status)
    End Function

    ''' <summary>
    ''' The node showing text, anywhere in the tree.
    ''' </summary>
    Public Function Node(ByVal tv As TreeView, ByVal text As String) As TreeNode
        Dim found As TreeNode = Nothing
        Dim look As Action(Of TreeNodeCollection) = Sub(nodes)
                                                        For Each n As TreeNode In nodes
                                                            If n.Text = text Then found = n
                                                            look(n.Nodes)
                                                        Next
                                                    End Sub
        look(tv.Nodes)
        Return found
    End Function

    Public Function Center(ByVal n As TreeNode) As Point
        Return New Point(n.Bounds.X + n.Bounds.Width \ 2, n.Bounds.Y + n.Bounds.Height \ 2)
    End Function

    Public Function Tag(ByVal n As Integer) As String
        Return ".RC#" & n.ToString("000000")
    End Function

    Public Function Number(ByVal file As String) As Integer
        Return CInt(Text.RegularExpressions.Regex.Match(file, "RC#(\d{6})").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Types the full path into the file dialog's name box and presses Open.
    ''' </summary>
    Public Sub ChooseFile(ByVal dialog As Form, ByVal file As String)
        All(Of ComboBox)(dialog).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        All(Of Button)(dialog).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
    End Sub

    ''' <summary>
    ''' Drags the source node onto the target node: the tree gets the drag's enter, over and drop
    ''' events as a mouse drag brings them, or the events named.
    ''' </summary>
    Public Sub DragFolder(ByVal tv As TreeView, ByVal source As TreeNode, ByVal target As TreeNode, ByVal ParamArray events As String())
        tv.SelectedNode = source
        Dim at As Point = tv.PointToScreen(Center(target))
        Dim data As New DataObject(source)
        For Each e As String In If(events.Length > 0, events, New String() {"OnDragEnter", "OnDragOver", "OnDragDrop"})
            Raise(tv, e, New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Move, DragDropEffects.Move))
        Next
        Pump()
    End Sub

End Module
