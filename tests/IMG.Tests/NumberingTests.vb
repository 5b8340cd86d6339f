''' <summary>
''' The numbering rules the jobs rest on: files added again from the images folder, and files
''' brought in from outside.
''' </summary>
Public Class NumberingTests

    ''' <summary>
    ''' The dropped file already lies in the images folder, so it is renamed where it stands rather
    ''' than copied: its lower-case tag "rc#000043" comes back as "RC#" with a fresh six-digit
    ''' number, and 43 stops resolving to any path.
    ''' </summary>
    <Fact>
    Public Sub AFileFromTheImagesFolderAddedAgainIsRenumberedWhereItIsWhateverTheCaseOfItsTag()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   ' The lower-case "rc#" tag is what makes the tag check case-insensitive; the
                   ' red picture numbered 42 is left alone and gives the list a fixed second
                   ' entry.
                   Dim inside As String = Picture(d, "icons/b.rc#000043.png", 4, 4, Color.Green)
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   ' DragEventArgs carries screen coordinates, so the point 50,50 inside the list
                   ' is converted before the drop.
                   Dim at As Point = List(edt).PointToScreen(New Point(50, 50))
                   Raise(List(edt), "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {inside}), 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                   ' "icons/" sorts before "tree", so the renamed file is the first entry, as the
                   ' full comparison below confirms.
                   Dim renamed As String = Files(d)(0)
                   Assert.Matches("^icons/b\.RC#\d{6}\.png$", renamed)
                   ' The new number must be above 43 and not the old one, so nothing else can
                   ' still claim it.
                   Assert.True(Number(renamed) > 43)
                   Assert.Equal(New String() {renamed, "tree.RC#000042.png"}, Files(d))
                   ' Backslashes are turned into slashes so that the path comparison holds
                   ' whichever separator GetImagePath returns.
                   Assert.EndsWith("/" & renamed, Tool.GetImagePath(Number(renamed)).Replace("\", "/"))
                   Assert.Equal("", Tool.GetImagePath(43))
               End Sub)
    End Sub

    <Fact>
    Public Sub ARefreshGivesADuplicateANewNumberAndBothImagesKeepTheirEntries()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   ' The tool starts before the duplicate exists, so 42 already belongs to
                   ' tree.RC#000042.png when the refresh meets a second file with that number.
                   StartTool(d)
                   Picture(d, "icons/dup.RC#000042.bmp", 4, 4, Color.Green)
                   Tool.GetEditor().NeedRefresh()
                   ' The duplicate sorts first, so its name changing is the sign that the refresh
                   ' has renumbered it.
                   WaitFor(Function() Files(d)(0) <> "icons/dup.RC#000042.bmp")
                   ' The refresh swaps its new set in right after the renaming.
                   Threading.Thread.Sleep(500)
                   Dim n As Integer = Number(Files(d)(0))
                   ' The duplicate keeps its base name, folder and .bmp extension; only its tag
                   ' changes to the new number n.
                   Assert.EndsWith("/icons/dup" & Tag(n) & ".bmp", Tool.GetImagePath(n).Replace("\", "/"))
                   ' The image that held 42 first keeps it.
                   Assert.EndsWith("/tree.RC#000042.png", Tool.GetImagePath(42).Replace("\", "/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub FilesDroppedFromOutsideAreCopiedInWithNewNumbersAndOthersLeftOut()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   ' Beside the images folder, with a name that starts as its own.
                   Dim outside As String = Path.Combine(d.TrimEnd("\"c), "images old")
                   ' There are two pictures and a text file, in drop order: logo.png has no tag,
                   ' and old.RC#000007.bmp brings a number from elsewhere that must not be kept.
                   Dim dropped As String() = {Picture(d, Path.Combine(outside, "logo.png"), 4, 4, Color.Orange),
                                              Picture(d, Path.Combine(outside, "old.RC#000007.bmp"), 4, 4, Color.Gray),
                                              Path.Combine(outside, "notes.txt")}
                   ' notes.txt exists but is not an image, so it must be left out of the folder.
                   IO.File.WriteAllText(dropped(2), "not an image")
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   ' As Mono hands over files dragged from the desktop: all of them as FileDrop, the
                   ' first alone as "FileNameW".
                   Dim data As New DataObject(DataFormats.FileDrop, dropped)
                   ' Both pictures must still come in, so the single FileNameW entry must not
                   ' narrow the drop to logo.png.
                   data.SetData("FileNameW", dropped(0))
                   Dim at As Point = List(edt).PointToScreen(New Point(50, 50))
                   Raise(List(edt), "OnDragDrop", New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                   ' Numbers are handed out in drop order: logo gets the first one and old the
                   ' next, logo + 1.
                   Dim logo As Integer = Number(Files(d)(0))
                   Assert.Equal(New String() {"logo" & Tag(logo) & ".png", "old" & Tag(logo + 1) & ".bmp", "tree.RC#000042.png"}, Files(d))
                   Assert.Equal(Files(d), Listed(edt))
                   ' The originals outside are still there, so the files were copied, not moved.
                   Assert.True(dropped.All(Function(f) IO.File.Exists(f)))
                   Assert.EndsWith("/old" & Tag(logo + 1) & ".bmp", Tool.GetImagePath(logo + 1).Replace("\", "/"))
               End Sub)
    End Sub

End Class
