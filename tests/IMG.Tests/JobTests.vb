Imports Evvono.ComponentModel.Design

''' <summary>
''' One test a job of the Images Resources tool, through IMG.Tool and Editor as the program starts
''' them, on an images folder each test makes.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Tool start renumbering: "tree" keeps its ID 42 and the duplicate 42 gets a new one. Files
    ''' sorts by ordinal name, so the duplicate under icons comes first, and its number is the base
    ''' n that every other expected name is built from.
    ''' </summary>
    <Fact>
    Public Sub OpeningTheModKeepsACorrectNumberAndGivesADuplicateAndAPlainFileTheNextNumbers()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   Picture(d, "photo.jpg", 4, 4, Color.Blue)
                   Picture(d, "icons/dup.RC#000042.bmp", 4, 4, Color.Green)
                   Picture(d, "icons/tex.tga", 4, 4, Color.Purple)
                   StartTool(d)
                   ' The duplicate is renumbered first, then the plain files, folder by folder, each
                   ' with the next number (44 in a program that opened no other MOD before).
                   Dim n As Integer = Number(Files(d)(0))
                   ' The check is a lower bound, not an exact 44, because the number the program
                   ' hands out next can already be higher when this start is not the first.
                   Assert.True(n >= 44)
                   ' A trace with n = 44: dup becomes 44, the plain photo in the images root
                   ' becomes 45, and icons/tex becomes 46. The root's plain file is therefore
                   ' numbered before the one in icons, although Files lists icons first.
                   Assert.Equal(New String() {"icons/dup" & Tag(n) & ".bmp", "icons/tex" & Tag(n + 2) & ".tga", "photo" & Tag(n + 1) & ".jpg", "tree.RC#000042.png"}, Files(d))
                   ' Backslashes are turned into "/" so the suffix check holds whichever separator
                   ' the returned path uses. The kept ID 42 still resolves to its file.
                   Assert.EndsWith("/tree.RC#000042.png", Tool.GetImagePath(42).Replace("\", "/"))
                   ' A freshly assigned ID resolves at once to the renamed file.
                   Assert.EndsWith("/icons/tex" & Tag(n + 2) & ".tga", Tool.GetImagePath(n + 2).Replace("\", "/"))
               End Sub)
    End Sub

    ''' <summary>
    ''' The editor opens with the images root selected in the tree. The list shows only that
    ''' folder's images, so the picture in icons is not listed until its node is chosen.
    ''' </summary>
    <Fact>
    Public Sub DoubleClickShowsTheFolderTreeTheImageListAndThePreview()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 40, 30, Color.Red)
                   Picture(d, "icons/tex.RC#000043.tga", 32, 16, Color.Purple)
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   ' Labels indents each level by two spaces. This expected value means a tree
                   ' with the root "images" and one child "icons".
                   Assert.Equal(New String() {"images", "  icons"}, Labels(Tree(edt).Nodes).ToArray())
                   Dim item As ListViewItem = List(edt).Items.Cast(Of ListViewItem)().Single()
                   ' Column order here is the padded ID, extension, pixel format, size, folder and
                   ' file name. The Listed, Item and selection loops rely on index 5 being the
                   ' file name.
                   Assert.Equal(New String() {" 000042", "png", "32b RGBA", "40 × 30", "images", "tree.RC#000042.png"}, item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray())
                   ' The preview holds several labels. Only the visible one is read, and it
                   ' carries the nothing-selected text.
                   Assert.Equal("[No image selected]", All(Of Label)(All(Of Evvono.Windows.Forms.ImagePreview)(edt).Single()).Single(Function(l) l.Visible).Text)
                   ' Choosing the icons node swaps the list to that folder's files.
                   Tree(edt).SelectedNode = Tree(edt).Nodes(0).Nodes(0)
                   Assert.Equal(New String() {"tex.RC#000043.tga"}, Listed(edt))
               End Sub)
    End Sub

    ''' <summary>
    ''' Each folder command acts on disk at once. The steps share one tree, so later steps depend on
    ''' the folder names left by earlier ones.
    ''' </summary>
    <Fact>
    Public Sub FolderMenuCreatesRenamesDeletesAndAddsImagesAndAFolderDragsOntoAnother()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   ' A trailing backslash is trimmed from the folder path before combining, as the
                   ' Mod helpers also do.
                   Dim images As String = Path.Combine(d.TrimEnd("\"c), "images")
                   ' icons gets a subfolder so that it shows as a collapsed node with children.
                   Directory.CreateDirectory(Path.Combine(images, "icons", "small"))
                   ' A rooted name makes Picture write outside the MOD, in a second new folder.
                   Dim outside As String = Picture(d, Path.Combine(NewFolder().TrimEnd("\"c), "logo.png"), 8, 8, Color.Orange)
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   Dim folders As Evvono.Windows.Forms.FolderTreeView = All(Of Evvono.Windows.Forms.FolderTreeView)(edt).Single()
                   Dim tv As TreeView = Tree(edt)
                   ' The new folder exists on disk under the fixed name "New Folder" before any
                   ' rename.
                   UI.ContextMenu(folders, tv, Center(tv.Nodes(0)), "Create Subfolder")
                   Assert.True(Directory.Exists(Path.Combine(images, "New Folder")))
                   ' The tree's rename box is the only visible TextBox in it. Setting its text and
                   ' ending the edit without cancel renames the folder on disk.
                   All(Of TextBox)(tv).Single(Function(b) b.Visible).Text = "sprites"
                   Node(tv, "New Folder").EndEdit(False)
                   Pump()
                   ' Only two folders remain. This shows the rename moved "New Folder" rather than
                   ' leaving a copy.
                   Assert.Equal(New String() {"icons", "sprites"}, Directory.GetDirectories(images).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
                   ' A collapsed folder with subfolders gets its New Folder too, in the rename box.
                   UI.ContextMenu(folders, tv, Center(Node(tv, "icons")), "Create Subfolder")
                   Assert.True(Directory.Exists(Path.Combine(images, "icons", "New Folder")))
                   Assert.Same(Node(tv, "icons"), Node(tv, "New Folder").Parent)
                   All(Of TextBox)(tv).Single(Function(b) b.Visible).Text = "large"
                   Node(tv, "New Folder").EndEdit(False)
                   Pump()
                   Assert.True(Directory.Exists(Path.Combine(images, "icons", "large")))
                   Dim titles As New List(Of String)
                   ' Answer returns a timer that answers message boxes with "No" and records their
                   ' titles. It is stopped once the step is over so it cannot answer a later
                   ' dialog.
                   Dim guard As System.Windows.Forms.Timer = Answer("No", titles)
                   UI.ContextMenu(folders, tv, Center(tv.Nodes(0)), "Delete")
                   guard.Stop()
                   ' Delete on the root produced no dialog at all.
                   Assert.Empty(titles)
                   Answer("Yes", titles)
                   UI.ContextMenu(folders, tv, Center(Node(tv, "sprites")), "Delete")
                   ' Deleting a subfolder asks exactly one confirmation, titled "Delete".
                   Assert.Equal(New String() {"Delete"}, titles.ToArray())
                   Assert.False(Directory.Exists(Path.Combine(images, "sprites")))
                   ' The open-file dialog gets the outside picture's full path typed in.
                   Answers(Nothing, Sub(f) ChooseFile(f, outside))
                   UI.ContextMenu(folders, tv, Center(Node(tv, "icons")), "Add Images...")
                   ' The added image lands in the icons folder with a fresh six-digit tag. Single
                   ' also shows that no other file exists under images.
                   Assert.Matches("^icons/logo\.RC#\d{6}\.png$", Files(d).Single())
                   ' The source picture stays where it was, so the image is copied rather than
                   ' moved.
                   Assert.True(IO.File.Exists(outside))
                   ' The root is the images folder itself: no rename box opens on it, and notices go on.
                   tv.Nodes(0).BeginEdit()
                   ' Asking the root to begin editing leaves it not editing.
                   Assert.False(tv.Nodes(0).IsEditing)
                   Directory.CreateDirectory(Path.Combine(images, "dialogs"))
                   ' The folder was made outside the editor, so its node only appears once the
                   ' change notice has been handled. WaitFor polls for that.
                   WaitFor(Function() Labels(tv.Nodes).Contains("  dialogs"))
                   DragFolder(tv, Node(tv, "dialogs"), Node(tv, "icons"))
                   ' The dropped folder now sits inside the target folder on disk.
                   Assert.True(Directory.Exists(Path.Combine(Path.Combine(images, "icons"), "dialogs")))
               End Sub)
    End Sub

    <Fact>
    Public Sub TheSelectedFolderDraggedAcrossItsRenameBoxOntoAnotherMoves()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Dim images As String = Path.Combine(d.TrimEnd("\"c), "images")
                   Directory.CreateDirectory(Path.Combine(images, "icons"))
                   Directory.CreateDirectory(Path.Combine(images, "sprites"))
                   Dim tv As TreeView = Tree(OpenEditor(StartTool(d)))
                   ' Mono begins renaming the selected folder at the press: the drag leaves the tree over the
                   ' rename box and enters it again, and the drop follows with no DragOver between.
                   tv.SelectedNode = Node(tv, "icons")
                   ' The rename is begun by hand to match the press before the drag.
                   Node(tv, "icons").BeginEdit()
                   ' This event order has no DragOver between the second enter and the drop, yet
                   ' the drop must still move the folder.
                   DragFolder(tv, Node(tv, "icons"), Node(tv, "sprites"), "OnDragEnter", "OnDragOver", "OnDragLeave", "OnDragEnter", "OnDragDrop")
                   Assert.True(Directory.Exists(Path.Combine(images, "sprites", "icons")))
               End Sub)
    End Sub

    <Fact>
    Public Sub ImageListShowsTheSelectedTgaInThePreviewListsSubfoldersFlatAndConvertsAndDeletesThroughItsMenu()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 40, 30, Color.Red)
                   Picture(d, "tex.RC#000043.tga", 30, 10, Color.Purple)
                   Picture(d, "icons/icon.RC#000044.bmp", 16, 16, Color.Cyan)
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   Dim view As Evvono.Windows.Forms.ImageView = All(Of Evvono.Windows.Forms.ImageView)(edt).Single()
                   Item(edt, "tex.RC#000043.tga").Selected = True
                   Pump()
                   ' The preview's single PictureBox shows the decoded TGA at its own size.
                   Dim shown As PictureBox = All(Of PictureBox)(All(Of Evvono.Windows.Forms.ImagePreview)(edt).Single()).Single()
                   Assert.True(shown.Visible)
                   Assert.Equal(New Size(30, 10), shown.Image.Size)
                   ' Picture writes TGA pixels as blue, green, red. Reading Purple back at (15,
                   ' 5), the middle of a 30 × 10 image, means the channels were decoded in that
                   ' order.
                   Assert.Equal(Color.Purple.ToArgb(), CType(shown.Image, Bitmap).GetPixel(15, 5).ToArgb())
                   Button(edt, "Resize preview").Pressed()
                   ' A resized preview is square.
                   Assert.Equal(shown.Width, shown.Height)
                   Dim flat As Evvono.Windows.Forms.ToolCommand = Button(edt, "Flat mode")
                   flat.Pressed()
                   ' Flat mode lists the images of every folder, subfolders included. The tree is
                   ' disabled while it is on.
                   Assert.Equal(New String() {"icon.RC#000044.bmp", "tex.RC#000043.tga", "tree.RC#000042.png"}, Listed(edt))
                   Assert.False(All(Of Evvono.Windows.Forms.FolderTreeView)(edt).Single().Enabled)
                   ' The second press turns flat mode off. The list goes back to the root's
                   ' images, as Listed below shows.
                   flat.Pressed()
                   Dim titles As New List(Of String)
                   UI.ContextMenu(view, List(edt), Item(edt, "tex.RC#000043.tga").Position, "Convert To", "PNG")
                   ' Converting replaces the TGA with a PNG under the same tag, and no TGA is
                   ' left.
                   Assert.Equal(New String() {"icons/icon.RC#000044.bmp", "tex.RC#000043.png", "tree.RC#000042.png"}, Files(d))
                   Assert.Equal(New String() {"tex.RC#000043.png", "tree.RC#000042.png"}, Listed(edt))
                   For Each i As ListViewItem In List(edt).Items
                       ' Each item is selected exactly when it is the tree image, so the delete
                       ' that follows acts on that item alone.
                       i.Selected = i.SubItems(5).Text = "tree.RC#000042.png"
                   Next
                   Answer("Yes", titles)
                   UI.ContextMenu(view, List(edt), Item(edt, "tree.RC#000042.png").Position, "Delete")
                   Assert.Equal(New String() {"Delete"}, titles.ToArray())
                   Assert.Equal(New String() {"icons/icon.RC#000044.bmp", "tex.RC#000043.png"}, Files(d))
                   Assert.Equal(New String() {"tex.RC#000043.png"}, Listed(edt))
                   ' A picture converted to its own format is written anew: the file ends at the JPEG's end marker.
                   Dim photo As String = Path.Combine(Path.Combine(d.TrimEnd("\"c), "images"), "photo.RC#000045.jpg")
                   Using b As New Bitmap(64, 64)
                       For x As Integer = 0 To 63
                           For y As Integer = 0 To 63
                               b.SetPixel(x, y, Color.FromArgb(x * 4, y * 4, (x * y) Mod 256))
                           Next
                       Next
                       Dim best As New Imaging.EncoderParameters(1)
                       best.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, 100L)
                       b.Save(photo, Imaging.ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = Imaging.ImageFormat.Jpeg.Guid), best)
                   End Using
                   ' A file saved from outside is listed once its change notice arrives.
                   WaitFor(Function() Listed(edt).Contains("photo.RC#000045.jpg"))
                   For Each i As ListViewItem In List(edt).Items
                       ' Only the JPEG is selected, so the conversion touches it alone.
                       i.Selected = i.SubItems(5).Text = "photo.RC#000045.jpg"
                   Next
                   UI.ContextMenu(view, List(edt), Item(edt, "photo.RC#000045.jpg").Position, "Convert To", "JPG")
                   Dim bytes As Byte() = IO.File.ReadAllBytes(photo)
                   ' The search tries every index that still has a next byte and takes the lowest
                   ' FF D9 pair. It must sit at Length − 2, so the first such pair is the last two
                   ' bytes.
                   Assert.Equal(bytes.Length - 2, Enumerable.Range(0, bytes.Length - 1).First(Function(i) bytes(i) = &HFF AndAlso bytes(i + 1) = &HD9))
               End Sub)
    End Sub

    <Fact>
    Public Sub AFileAndAFolderAnotherProgramAddsShowInTheListAndTheTree()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   ' A file that already carries a tag is listed under its own name.
                   Picture(d, "ready.RC#000300.png", 4, 4, Color.Blue)
                   WaitFor(Function() Listed(edt).Length = 2)
                   Assert.Equal(New String() {"ready.RC#000300.png", "tree.RC#000042.png"}, Listed(edt))
                   Picture(d, "outside.png", 4, 4, Color.Blue)
                   ' A file with no tag is renamed with one on arrival. The wait covers both the
                   ' listing and the rename.
                   WaitFor(Function() Listed(edt).Length = 3 AndAlso Listed(edt).Any(Function(n) n.StartsWith("outside.RC#")))
                   ' The new number is not fixed, so the renamed file is compared as "outside".
                   Assert.Equal(New String() {"outside", "ready.RC#000300.png", "tree.RC#000042.png"}, Listed(edt).Select(Function(n) If(n.StartsWith("outside.RC#"), "outside", n)).ToArray())
                   ' "outside" sorts before "ready" and "tree", so the renamed file is the first
                   ' of Files.
                   Assert.Matches("^outside\.RC#\d{6}\.png$", Files(d)(0))
                   Directory.CreateDirectory(Path.Combine(Path.Combine(d.TrimEnd("\"c), "images"), "made"))
                   WaitFor(Function() Labels(Tree(edt).Nodes).Contains("  made"))
                   Assert.Equal(New String() {"images", "  made"}, Labels(Tree(edt).Nodes).ToArray())
                   ' F5 rebuilds the tree, also after a change no notice told of (they are muted while a
                   ' folder is being renamed).
                   Tree(edt).Nodes(0).Nodes(0).BeginEdit()
                   Directory.CreateDirectory(Path.Combine(Path.Combine(d.TrimEnd("\"c), "images"), "later"))
                   Pump()
                   Tree(edt).Nodes(0).Nodes(0).EndEdit(True)
                   ' Cancelling the rename still leaves "later" out of the tree. Its notice came
                   ' while notices were muted.
                   Assert.Equal(New String() {"images", "  made"}, Labels(Tree(edt).Nodes).ToArray())
                   SendKey(List(edt), Keys.F5)
                   ' The sibling order after the rebuild is not checked, so the labels are sorted.
                   ' Leading spaces put "  later" and "  made" before "images".
                   Assert.Equal(New String() {"  later", "  made", "images"}, Labels(Tree(edt).Nodes).OrderBy(Function(l) l).ToArray())
               End Sub)
    End Sub

    ''' <summary>
    ''' EditValue shows the picker, and the host's Pick runs inside it. The tests read the value
    ''' EditValue returns for double-click, Escape and the Select menu command.
    ''' </summary>
    <Fact>
    Public Sub PickerOpensOnTheImageReturnsTheDoubleClickedOneAndEscapeKeepsTheValue()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 40, 30, Color.Red)
                   Picture(d, "icons/tex.RC#000043.tga", 30, 10, Color.Purple)
                   Dim main As Editor = OpenEditor(StartTool(d))
                   ' The one host serves as both the context and the service provider of
                   ' EditValue.
                   Dim host As New PickerHost
                   Dim seen As String = Nothing
                   host.Pick = Sub(picker)
                                   ' The list's ID text has a leading space, so it is trimmed. The
                                   ' result shows which folder and items were selected when the
                                   ' picker opened.
                                   seen = Tree(picker).SelectedNode.Text & " " & String.Join(",", List(picker).SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text.Trim()))
                                   Tree(picker).SelectedNode = Tree(picker).Nodes(0)
                                   Item(picker, "tree.RC#000042.png").Selected = True
                                   Raise(List(picker), "OnDoubleClick", EventArgs.Empty)
                               End Sub
                   ' The value passed in is 43, and double-clicking image 42 returns 42.
                   Assert.Equal(42, New ImageResourceEditor().EditValue(host, host, 43))
                   ' The picker opened on the icons folder with image 43 selected.
                   Assert.Equal("icons 000043", seen)
                   host.Pick = Sub(picker)
                                   Item(picker, "tree.RC#000042.png").Selected = False
                                   SendKey(List(picker), Keys.Escape)
                               End Sub
                   ' Escape returns the value passed in, even after the selection has changed.
                   Assert.Equal(42, New ImageResourceEditor().EditValue(host, host, 42))
                   host.Pick = Sub(picker)
                                   Tree(picker).SelectedNode = Tree(picker).Nodes(0)
                                   Item(picker, "tree.RC#000042.png").Selected = True
                                   ' The Select command of the image list's menu returns the
                                   ' selected image the way a double-click does.
                                   UI.ContextMenu(All(Of Evvono.Windows.Forms.ImageView)(picker).Single(), List(picker), Item(picker, "tree.RC#000042.png").Position, "Select")
                               End Sub
                   Assert.Equal(42, New ImageResourceEditor().EditValue(host, host, 43))
                   ' The picker opens as the main editor is set: flat, and resizing its preview.
                   Button(main, "Flat mode").Pressed()
                   Button(main, "Resize preview").Pressed()
                   host.Pick = Sub(picker)
                                   ' This records the picker's listed files, its flat button state
                                   ' and its preview resizing, as set in the main editor before it
                                   ' opened.
                                   seen = String.Join(",", Listed(picker)) & " " & Button(picker, "Flat mode").Pushed & " " & All(Of Evvono.Windows.Forms.ImagePreview)(picker).Single().ResizeImage
                                   SendKey(List(picker), Keys.Escape)
                               End Sub
                   Assert.Equal(42, New ImageResourceEditor().EditValue(host, host, 42))
                   Assert.Equal("tex.RC#000043.tga,tree.RC#000042.png True True", seen)
                   Dim converter As New ImageResourceTypeConverter
                   ' An ID converts to "RC#" with six digits, and 0 converts to "(none)".
                   Assert.Equal("RC#000042", converter.ConvertTo(Nothing, Nothing, 42, GetType(String)))
                   Assert.Equal("(none)", converter.ConvertTo(Nothing, Nothing, 0, GetType(String)))
                   ' Parsing accepts a lower-case prefix, and "(none)" parses back to 0.
                   Assert.Equal(42, converter.ConvertFrom(Nothing, Nothing, "rc#000042"))
                   Assert.Equal(0, converter.ConvertFrom(Nothing, Nothing, "(none)"))
                   Dim prop As Integer
                   Assert.Equal(New Size(30, 10), Tool.GetImage(prop, 43).Size)
                   ' GetImage loads image 43 and leaves prop equal to 43.
                   Assert.Equal(43, prop)
                   ' An ID with no file gives an empty path.
                   Assert.Equal("", Tool.GetImagePath(7))
               End Sub)
    End Sub

End Class
