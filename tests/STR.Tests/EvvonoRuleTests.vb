''' <summary>
''' The rules of the shared library's pieces (006) that the String Table editor's By ID grid
''' goes through.
''' </summary>
Public Class EvvonoRuleTests

    <Fact>
    Public Sub BracketsAndAmpersandsTypedInATextStayInItAndMoveNoRow()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table()(1, "english") = "One"
                   Dim edt As Editor = OpenEditor(t)
                   Dim ids As ListBox = UI.Find(Of ListBox)(edt, "_ListByID")
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByID")
                   Dim box As TextBox = CType(grid.TableStyles(0).GridColumnStyles(2), DataGridTextBoxColumn).TextBox
                   ' The characters ( and & have the codes of the Down and Up keys.
                   UI.SendText(box, "(1) Uno & 2")
                   UI.SendKey(box, Keys.Enter)
                   Assert.Equal("(1) Uno & 2", Table()(1, "english"))
                   Assert.Equal(New String() {"000001", "000002"}, ids.Items.Cast(Of String)().ToArray())
                   CloseEditor(edt)
               End Sub)
    End Sub

End Class
