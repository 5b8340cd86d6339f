''' <summary>
''' The numbering rules the jobs rest on: a number taken twice, and files brought in from outside.
''' </summary>
Public Class NumberingTests

    <Fact>
    Public Sub DuplicatesAreRenumberedInTheirOwnFolderWhateverTheCaseOfTheirTag()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   Picture(d, "icons/b.rc#000042.png", 4, 4, Color.Green)
                   Picture(d, "icons/c.RC#000042.jpg", 4, 4, Color.Blue)
                   StartTool(d)
                   Dim renamed As String() = Files(d).Take(2).ToArray()
                   Assert.Matches("^icons/b\.RC#\d{6}\.png$", renamed(0))
                   Assert.Matches("^icons/c\.RC#\d{6}\.jpg$", renamed(1))
                   Dim numbers As Integer() = renamed.Select(Function(f) Number(f)).OrderBy(Function(n) n).ToArray()
                   Assert.True(numbers(0) > 42)
                   Assert.Equal(numbers(0) + 1, numbers(1))
                   Assert.Equal("tree.RC#000042.png", Files(d)(2))
                   Assert.EndsWith("/tree.RC#000042.png", Tool.GetImagePath(42).Replace("\", "/"))
                   Assert.EndsWith("/" & renamed(0), Tool.GetImagePath(Number(renamed(0))).Replace("\", "/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub FilesDroppedFromOutsideAreCopiedInWithNewNumbersAndOthersLeftOut()
        UI.Run(Sub()
                   Dim d As String = NewFolder()
                   Picture(d, "tree.RC#000042.png", 4, 4, Color.Red)
                   Dim outside As String = NewFolder().TrimEnd("\"c)
                   Dim dropped As String() = {Picture(d, Path.Combine(outside, "logo.png"), 4, 4, Color.Orange),
                                              Picture(d, Path.Combine(outside, "old.RC#000007.bmp"), 4, 4, Color.Gray),
                                              Path.Combine(outside, "notes.txt")}
                   IO.File.WriteAllText(dropped(2), "not an image")
                   Dim edt As Editor = OpenEditor(StartTool(d))
                   ' As Mono hands over files dragged from the desktop: all of them as FileDrop, the
                   ' first alone as "FileNameW".
                   Dim data As New DataObject(DataFormats.FileDrop, dropped)
                   data.SetData("FileNameW", dropped(0))
                   Dim at As Point = List(edt).PointToScreen(New Point(50, 50))
                   Raise(List(edt), "OnDragDrop", New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                   Dim logo As Integer = Number(Files(d)(0))
                   Assert.Equal(New String() {"logo" & Tag(logo) & ".png", "old" & Tag(logo + 1) & ".bmp", "tree.RC#000042.png"}, Files(d))
                   Assert.Equal(Files(d), Listed(edt))
                   Assert.True(dropped.All(Function(f) IO.File.Exists(f)))
                   Assert.EndsWith("/old" & Tag(logo + 1) & ".bmp", Tool.GetImagePath(logo + 1).Replace("\", "/"))
               End Sub)
    End Sub

End Class
