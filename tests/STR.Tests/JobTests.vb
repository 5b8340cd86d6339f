Imports System.IO
Imports System.Xml

''' <summary>
''' One test a job of the String Table tool, through STR.Tool and STR.Editor as the program starts them.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' The first double-click creates the editor, a second one while it is open only activates it,
    ''' and once it is closed a new one is created.
    ''' </summary>
    <Fact>
    Public Sub DoubleClickOpensTheEditorThenBringsItForwardAndOpensItAgainOnceClosed()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Dim events As New List(Of String)
                   ' The handlers are attached before the first OpenEditor, so every event from
                   ' then on is recorded in order.
                   AddHandler t.NewEditorCreated, Sub(tl, e) events.Add("created")
                   AddHandler t.EditorActivate, Sub(tl, e) events.Add("activate")
                   Dim edt As Editor = OpenEditor(t)
                   ' The editor is still open here, so this double-click should add "activate" and
                   ' not "created".
                   t.ToolNode.InvokeDoubleClick(Nothing, EventArgs.Empty)
                   CloseEditor(edt)
                   ' This reopen after the close is the third event and must be another "created".
                   CloseEditor(OpenEditor(t))
                   Assert.Equal(New String() {"created", "activate", "created"}, events.ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub LanguagesTabAddsRenamesAndRemovesLanguagesAndRefusesADuplicate()
        UI.Run(Sub()
                   Dim edt As Editor = OpenEditor(StartTool(NewFolder()))
                   ShowTab(edt, "_TabPageLanguages")
                   Dim name As TextBox = UI.Find(Of TextBox)(edt, "_TextLanguageName")
                   Dim list As ListBox = UI.Find(Of ListBox)(edt, "_ListLanguages")
                   Dim titles As New List(Of String)
                   ' "ENGLISH" repeats "English" apart from case, and it is only before this
                   ' fourth add that an answer is readied and message titles are collected.
                   For Each language As String In New String() {"English", "French", "German", "ENGLISH"}
                       If language = "ENGLISH" Then UI.Answer("OK", titles)
                       name.Text = language
                       UI.Find(Of Button)(edt, "_BtnLanguageAdd").PerformClick()
                   Next
                   ' Exactly one message was shown, titled Add Language, so the first three adds
                   ' raised none.
                   Assert.Equal(New String() {"Add Language"}, titles.ToArray())
                   ' Languages are listed in lower case, so they are selected by their lower-case
                   ' names.
                   list.SelectedItem = "german"
                   name.Text = "Spanish"
                   UI.Find(Of Button)(edt, "_BtnLanguageRename").PerformClick()
                   list.SelectedItem = "french"
                   ' Removing a language asks for confirmation, which is answered Yes here.
                   UI.Answer("Yes", titles)
                   UI.Find(Of Button)(edt, "_BtnLanguageRemove").PerformClick()
                   ' German was renamed in place to spanish, french was removed, and the duplicate
                   ' was refused, which leaves english then spanish in both the list and the
                   ' table.
                   Assert.Equal(New String() {"english", "spanish"}, list.Items.Cast(Of String)().ToArray())
                   Assert.Equal(New String() {"english", "spanish"}, Table().Languages.Cast(Of String)().ToArray())
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub ByIdTabAddsAnIdTakesATextPerLanguageAndDeletesTheId()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table().AddLanguage("french")
                   Dim edt As Editor = OpenEditor(t)
                   ShowTab(edt, "_TabPageLanguages")
                   ' The By ID tab is reached through a tab switch; the same pair later shows it
                   ' again after languages were removed.
                   ShowTab(edt, "_TabPageByID")
                   Dim ids As ListBox = UI.Find(Of ListBox)(edt, "_ListByID")
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByID")
                   ' On an empty table the first added ID is 000001, and it is selected at once.
                   UI.Find(Of Button)(edt, "_BtnAddID").PerformClick()
                   Assert.Equal("000001", ids.SelectedItem)
                   ' The new ID's text is edited at once.
                   Assert.Equal(2, grid.CurrentCell.ColumnNumber)
                   ' The view has one row per language, english first, as the table checks below
                   ' confirm.
                   Dim rows As DataView = CType(grid.DataSource, DataView)
                   rows(0)("String") = "Hello"
                   ' EndEdit commits the row; the table only sees the text once the row is
                   ' committed.
                   rows(0).EndEdit()
                   rows(1)("String") = "Bonjour"
                   rows(1).EndEdit()
                   Assert.Equal("Hello", Table()(1, "english"))
                   Assert.Equal("Bonjour", Table()(1, "french"))
                   ' Removing the ID removes it from both languages, which leaves no IDs at all.
                   UI.Find(Of Button)(edt, "_BtnRemoveID").PerformClick()
                   Assert.Empty(Table().IDs)
                   ' The list is never left empty: a fresh ID is offered.
                   Assert.Equal(New String() {"000002"}, ids.Items.Cast(Of String)().ToArray())
                   ' With every language removed an ID with text stays listed, and picking it shows no row.
                   Table()(2, "english") = "Hello"
                   Table().RemoveLanguage("english")
                   Table().RemoveLanguage("french")
                   ShowTab(edt, "_TabPageLanguages")
                   ShowTab(edt, "_TabPageByID")
                   ' The ID with text is still listed and selected even though no language is
                   ' left.
                   Assert.Equal(0, ids.SelectedIndex)
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub ByLanguageTabAddsARowAndClearDeletesTheSelectedRowsInEveryLanguage()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table().AddLanguage("french")
                   ' ID 7 has text only in french; the test never changes the current language, so
                   ' this tab starts out listing the english rows.
                   Table()(7, "french") = "Sept"
                   Dim edt As Editor = OpenEditor(t)
                   ShowTab(edt, "_TabPageByLanguage")
                   Dim grid As DataGrid = UI.Find(Of DataGrid)(edt, "_DataGridByLanguage")
                   Dim rows As DataView = CType(grid.DataSource, DataView)
                   ' The new row gets ID 8, one above the highest ID, 7.
                   Dim row As DataRowView = rows.AddNew()
                   row("String") = "Eight"
                   row.EndEdit()
                   Assert.Equal("Eight", Table()(8, "english"))
                   ' Row 0 is ID 7, listed with empty english text ahead of ID 8, so this selects
                   ' 7 and not the new row.
                   grid.Select(0)
                   ' Deleting ID 7 also takes away its french "Sept", which leaves only 8 and one
                   ' row in the view.
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Delete)
                   Assert.Equal(New Integer() {8}, Table().IDs.Cast(Of Integer)().ToArray())
                   Assert.Equal("", Table()(7, "french"))
                   Assert.Equal(1, rows.Count)
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub DefaultLanguageMenuListsTheLanguagesChecksTheCurrentOneAndSwitchesIt()
        UI.Run(Sub()
                   Dim t As Tool = StartTool(NewFolder())
                   Dim edt As Editor = OpenEditor(t)
                   ShowTab(edt, "_TabPageLanguages")
                   For Each language As String In New String() {"English", "French"}
                       UI.Find(Of TextBox)(edt, "_TextLanguageName").Text = language
                       UI.Find(Of Button)(edt, "_BtnLanguageAdd").PerformClick()
                   Next
                   Dim changed As Integer = 0
                   ' The counter must end at one, for the single switch to french.
                   AddHandler t.DefaultLanguageChanged, Sub(s, e) changed += 1
                   ' A host-style menu bar receives the editor's extra menu; the MenuStrip found
                   ' inside the bar carries that menu as its first item.
                   Dim bar As New Crownwood.DotNetMagic.Menus.MenuControl With {.Dock = DockStyle.Top}
                   edt.FindForm().Controls.Add(bar)
                   bar.MenuCommands.Add(edt.AdditionalMenu)
                   Dim menu As ToolStripMenuItem = CType(UI.Find(Of MenuStrip)(bar, "").Items(0), ToolStripMenuItem)
                   ' Opening the drop-down fills it: one item per language, with english, the
                   ' first added, checked.
                   menu.ShowDropDown()
                   Dim items() As ToolStripMenuItem = menu.DropDownItems.Cast(Of ToolStripMenuItem)().ToArray()
                   Assert.Equal(New String() {"english", "french"}, items.Select(Function(i) i.Text).ToArray())
                   Assert.Equal(New Boolean() {True, False}, items.Select(Function(i) i.Checked).ToArray())
                   ' The menu is closed and reopened so that the check marks are read again after
                   ' the switch.
                   items(1).PerformClick()
                   menu.HideDropDown()
                   menu.ShowDropDown()
                   Assert.True(CType(menu.DropDownItems(1), ToolStripMenuItem).Checked)
                   Assert.Equal("french", Table().CurrentLanguage)
                   Assert.Equal(1, changed)
                   menu.HideDropDown()
                   ' Pending messages from the closed drop-down are handled before the editor
                   ' closes.
                   UI.Pump()
                   CloseEditor(edt)
               End Sub)
    End Sub

    <Fact>
    Public Sub SavingWritesTheStringTableThatReopeningTheModReadsBack()
        UI.Run(Sub()
                   Dim dir As String = NewFolder()
                   Dim t As Tool = StartTool(dir)
                   Table().AddLanguage("english")
                   Table().AddLanguage("french")
                   ' The characters <, > and & must survive being written out and read back.
                   Table()(3, "english") = "Three <3> & more"
                   Table()(5, "french") = "Cinq"
                   ' Given as "French"; it reads back as "french", since language names are
                   ' matched without regard to case.
                   Table().CurrentLanguage = "French"
                   ' UnInit must succeed; it is what writes the table out, and the second start
                   ' reads it back from the same folder.
                   Assert.True(t.UnInit())
                   ' The tool's settings are written inside a TOOL element, and that element is
                   ' handed to the second start as its node.
                   Dim gmi As New StringWriter
                   Using w As New XmlTextWriter(gmi)
                       w.WriteStartElement("TOOL")
                       t.WriteXML(w)
                       w.WriteEndElement()
                   End Using
                   Dim node As New XmlDocument
                   node.LoadXml(gmi.ToString())

                   StartTool(dir, node.DocumentElement)
                   Assert.Equal(New String() {"english", "french"}, Table().Languages.Cast(Of String)().ToArray())
                   Assert.Equal(New Integer() {3, 5}, Table().IDs.Cast(Of Integer)().ToArray())
                   Assert.Equal("Three <3> & more", Table()(3, "english"))
                   ' ID 3 was never given a french text, so it reads as empty.
                   Assert.Equal("", Table()(3, "french"))
                   Assert.Equal("Cinq", Table()(5, "french"))
                   Assert.Equal("french", Table().CurrentLanguage)
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpersOfTheOtherToolsReadFormatListAndStoreStrings()
        UI.Run(Sub()
                   StartTool(NewFolder())
                   Table().AddLanguage("english")
                   Table()(42, "english") = "text"
                   ' An ID is found from a leading "#000042: " tag, from a trailing " [#000042]"
                   ' tag, or, with no tag, from text that is already stored.
                   Assert.Equal(42, Tool.GetID("#000042: text"))
                   Assert.Equal(42, Tool.GetID("text [#000042]"))
                   Assert.Equal(42, Tool.GetID("text"))
                   ' Unknown text is stored under the next ID, 43.
                   Dim id As Integer = Tool.GetID("other")
                   Assert.Equal(43, id)
                   Assert.Equal("other", Tool.String(id))
                   Assert.Equal("", Tool.String(0))
                   Assert.Equal("000042", Tool.FormatID(42))
                   Assert.Equal(" [#000042]", Tool.FormatID(42, Tool.IDFormat.EndOfString))
                   ' The BeginOfString tag in front of the text leads GetID back to the same ID.
                   Assert.Equal(42, Tool.GetID(Tool.FormatID(42, Tool.IDFormat.BeginOfString) & Tool.String(42)))

                   Dim listed(9) As String
                   Dim fetched As Integer
                   Tool.ListSource.Reset()
                   ' The test expects 1 here because fewer than the ten items asked for were
                   ' there; fetched ends at two.
                   Assert.Equal(1, Tool.ListSource.Next(10, listed, fetched))
                   ' Items are listed in ID order as text followed by its EndOfString tag.
                   Assert.Equal(New String() {"text [#000042]", "other [#000043]"}, listed.Take(fetched).ToArray())

                   Dim box As New TextBox
                   ' Reading box.Handle creates the window, so there is a handle to bind.
                   Tool.BindAutoComplete(box.Handle)
                   Assert.Equal(AutoCompleteMode.SuggestAppend, box.AutoCompleteMode)
                   Assert.Equal(New String() {"text [#000042]", "other [#000043]"}, box.AutoCompleteCustomSource.Cast(Of String)().ToArray())
                   box.Dispose()
               End Sub)
    End Sub

End Class
