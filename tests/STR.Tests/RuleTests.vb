''' <summary>
''' The rules GetID and the string table keep, which the other tools and the editor rely on, and
''' those of the editor's By ID tab and Paste.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' When the tagged ID already has other text, GetID asks before replacing it; No keeps "text",
    ''' Yes stores the new text, and either way it returns 42.
    ''' </summary>
    <Fact>
    Public Sub GetIdOnAnIdWithOtherTextAsksToReplaceAndGivesTheIdEitherWay()
        UI.Run(Sub()
                   StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table()(42, "english") = "text"
                   Dim titles As New List(Of String)
                   UI.Answer("No", titles)
                   Assert.Equal(42, Tool.GetID("other [#000042]"))
                   Assert.Equal("text", Tool.String(42))
                   UI.Answer("Yes", titles)
                   ' Only the leading "#000042: " is stripped, so the colon inside "other: more"
                   ' stays in the stored text.
                   Assert.Equal(42, Tool.GetID("#000042: other: more"))
                   Assert.Equal("other: more", Tool.String(42))
                   Assert.Equal(New String() {"Replace string", "Replace string"}, titles.ToArray())
                   ' Empty text gives 0 and adds no ID.
                   Assert.Equal(0, Tool.GetID(""))
                   Assert.Equal(New Integer() {42}, Table().IDs.Cast(Of Integer)().ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub NextIdIsAlwaysNewAndUnknownIdsOrLanguagesGiveEmptyText()
        Dim t As New StringTable
        t.AddLanguage("English")
        t(42, "english") = "text"
        t(7, "english") = "seven"
        ' One above the highest ID, 42, regardless of the lower 7; each further call gives the
        ' next number, 44.
        Assert.Equal(43, t.NextID)
        Assert.Equal(44, t.NextID)
        ' ID 0 and the unknown language klingon are both ignored, so the IDs stay 7 and 42.
        t(0, "english") = "none"
        t(50, "klingon") = "none"
        Assert.Equal(New Integer() {7, 42}, t.IDs.Cast(Of Integer)().ToArray())
        Assert.Equal("", t(99, "english"))
        Assert.Equal("", t(42, "klingon"))
        Assert.Equal("", t(0, "english"))
        Assert.Equal("", t.StringTable("klingon").Item(42))
        t.AddLanguage("French")
        ' A newly added language holds no text for the IDs that already exist.
        Assert.Equal("", t.StringTable("french").Item(7))
    End Sub

    <Fact>
    Public Sub RemoveIdTakesTheIdFromEveryLanguageAndRenamingKeepsTheCurrentLanguage()
        Dim t As New StringTable
        t.AddLanguage("english")
        t.AddLanguage("french")
        t(1, "english") = "one"
        t(1, "french") = "un"
        t(2, "french") = "deux"
        ' "FRENCH" matches "french", so the rename carries the current language along to
        ' "francais".
        t.CurrentLanguage = "FRENCH"
        t.RenameLanguage("french", "francais")
        Assert.Equal("francais", t.CurrentLanguage)
        Assert.Equal(New String() {"english", "francais"}, t.Languages.Cast(Of String)().ToArray())
        Assert.Equal("un", t(1, "francais"))
        ' RemoveID takes ID 1 out of every language, not only the current one.
        t.RemoveID(1)
        Assert.Equal(New Integer() {2}, t.IDs.Cast(Of Integer)().ToArray())
        Assert.Equal("", t(1, "english"))
        Assert.False(t.StringTable("francais").Contains(1))
        Assert.False(t.StringTable("english").Contains(1))
    End Sub

    <Fact>
    Public Sub EnterInTheTextOfTheLastIdKeepsTheTextAndAddsAnId()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table()(1, "english") = "One"
                   Dim edt As Editor = OpenEditor(t)
                   Dim ids As ListBox = UI.Find(Of ListBox)(edt, "_ListByID")
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByID")
                   Dim box As TextBox = CType(grid.TableStyles(0).GridColumnStyles(2), DataGridTextBoxColumn).TextBox
                   ' The characters ( and & have the codes of the Down and Up keys: they stay in the text.
                   UI.SendText(box, "(1) Uno & 2")
                   ' Enter in the text of the last ID keeps the typed text, adds ID 000002 and
                   ' selects it.
                   UI.SendKey(box, Keys.Enter)
                   Assert.Equal("(1) Uno & 2", Table()(1, "english"))
                   Assert.Equal(New String() {"000001", "000002"}, ids.Items.Cast(Of String)().ToArray())
                   Assert.Equal("000002", ids.SelectedItem)
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub ByIdTabListsTheIdsAsChangedElsewhereAndRedrawsTheRowsOfTheIdPicked()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table().AddLanguage("french")
                   Table()(1, "english") = "One"
                   Table()(2, "english") = "Two"
                   Dim edt As Editor = OpenEditor(t)
                   ' ID 1 is deleted on the By Language tab, and another tool adds a text.
                   ShowTab(edt, "_TabPageByLanguage")
                   UI.Find(Of DataGrid)(edt, "_DataGridByLanguage").Select(0)
                   ' Row 0 of the english view is ID 1, so ID 1 is deleted from every language.
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Delete)
                   ' Another tool's new text takes ID 3, one above the remaining highest ID, 2.
                   Assert.Equal(3, Tool.GetID("Three"))
                   ShowTab(edt, "_TabPageByID")
                   Dim ids As ListBox = UI.Find(Of ListBox)(edt, "_ListByID")
                   ' The By ID list shows the changes made elsewhere: ID 1 is gone and ID 3 has
                   ' been added.
                   Assert.Equal(New String() {"000002", "000003"}, ids.Items.Cast(Of String)().ToArray())
                   ' A click in the list takes the focus there, then picks the ID.
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByID")
                   ids.Focus()
                   UI.Pump()
                   Dim redrawn As New List(Of Rectangle)
                   AddHandler grid.Invalidated, Sub(s, e) redrawn.Add(e.InvalidRect)
                   ids.SelectedIndex = 1
                   UI.Pump()
                   ' Both rows, english then french, show ID 3 in column 0; only english has text.
                   Assert.Equal(New Object() {3, "Three", 3, ""}, New Object() {grid(0, 0), grid(0, 2), grid(1, 0), grid(1, 2)})
                   ' The text cell of each of the two rows must lie inside some invalidated
                   ' rectangle, so both rows are redrawn.
                   Assert.True(Enumerable.Range(0, 2).All(Function(row) redrawn.Any(Function(r) r.Contains(grid.GetCellBounds(row, 2)))))
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub PasteIsOfferedAsSoonAsCopyPutsTheTextOnTheClipboard()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table()(1, "english") = "One"
                   Dim edt As Editor = OpenEditor(t)
                   Clipboard.Clear()
                   ' With the clipboard cleared there is nothing to paste.
                   Assert.False(edt.IsCapableOf(Evvono.Interfaces.Tool.Action.Paste))
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByID")
                   Dim box As TextBox = CType(grid.TableStyles(0).GridColumnStyles(2), DataGridTextBoxColumn).TextBox
                   UI.FocusWindow(edt.FindForm())
                   box.Focus()
                   box.SelectAll()
                   ' The host asks at once, as its Edit menu and toolbar do.
                   Dim pasteOffered As Boolean = False
                   ' The capability is read inside the handler, so Copy itself has to raise
                   ' CapabilitiesChanged with Paste turned on.
                   AddHandler edt.CapabilitiesChanged, Sub(e) pasteOffered = e.IsCapableOf(Evvono.Interfaces.Tool.Action.Paste)
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Copy)
                   Assert.True(pasteOffered)
                   Assert.Equal("One", Clipboard.GetText())
                   CloseEditor(edt)
               End Sub)
    End Sub

End Class
