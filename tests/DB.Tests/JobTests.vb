Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms.Design
Imports Action = Evvono.Interfaces.Tool.Action

''' <summary>
''' One test a job of the Database Table tool, through DB.Tool, DB.Editor and GAuthoring as the
''' program joins them, on databases the tests create.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Three starts of the tool are checked against the files they leave. A new empty folder gets
    ''' database.gdb and no tables. A table written straight through GAuthoring is listed by a later
    ''' start. A configuration naming another DBFile makes that file in the same folder instead.
    ''' </summary>
    <Fact>
    Public Sub OpeningAModCreatesItsDatabaseAndListsItsTables()
        UI.Run(Sub()
                   Dim dir As String = NewFolder()
                   Dim t As DB.Tool = StartTools(dir)
                   Assert.True(File.Exists(dir & "database.gdb"))
                   Assert.Empty(Names(t))
                   ' The tool is ended before GAuthoring opens the same file, and __dtor ends that
                   ' handle before StartTools reads the file again, so the two never hold the
                   ' database together.
                   t.UnInit()
                   Dim db As New GAuthoring(dir & "database.gdb")
                   db.Save(Items(), New DataIndex() {})
                   db.__dtor()
                   Assert.Equal(New String() {"ITEMS"}, Names(StartTools(dir)))
                   ' The second argument is the tool's XML configuration; only its DBFile element
                   ' changes here, and the test expects that name to be created beside
                   ' database.gdb.
                   StartTools(dir, "<TOOL><DBFile>other.gdb</DBFile></TOOL>")
                   Assert.True(File.Exists(dir & "other.gdb"))
               End Sub)
    End Sub

    ''' <summary>
    ''' The prompt is answered eight times in turn. "2Items" gets "Error in table name". "items"
    ''' (the ITEMS table already present) and 32 A's each get a plain "Error". Each error box's OK
    ''' brings the prompt back, so titles alternate until "Weapons" opens the schema editor.
    ''' </summary>
    <Fact>
    Public Sub NewTablePromptRefusesBadNamesThenTheSchemaEditorAddsAColumnOfEachType()
        UI.Run(Sub()
                   Dim t As DB.Tool = StartTools(ItemsMod())
                   Dim tree As New TreeView With {.ImageList = New ImageList}
                   tree.Nodes.Add(t.ToolNode)
                   Dim types() As String = {"Char[]", "Int16", "Int32", "Single", "Double", "DateTime", "String", "Decimal", "UInt32"}
                   Dim titles As New List(Of String)
                   Answers(titles, Typed("2Items"), Press("OK"), Typed("items"), Press("OK"), Typed(New String("A"c, 32)), Press("OK"), Typed("Weapons"),
                          Sub(f)
                              ' The type is chosen among the names the property grid lists.
                              For i As Integer = 0 To types.Length - 1
                                  ' Each pass adds one column, named C0 to C8 in the order of
                                  ' types, so C0 is the Char[] column and C6 the String one.
                                  Dim c As SimplifiedDataColumn = CType(Added(f), SimplifiedDataColumn)
                                  c.ColumnName = "C" & i
                                  c.DataType = CType(TypeDescriptor.GetProperties(c)("DataType").Converter.ConvertFrom(types(i)), Type)
                                  If c.DataType Is GetType(Char()) Then c.Length = 4
                                  c.AllowNull = c.DataType IsNot GetType(Char())
                              Next
                              UI.Find(Of Button)(f, "BtnOk").PerformClick()
                          End Sub)
                   ' The editor is taken from the tool as it hands it out while the first New item
                   ' runs, since the click itself returns nothing.
                   Dim edt As DB.Editor = Capture(t, Sub() Click(t.NewItems(0)))
                   Assert.Equal(New String() {"New table", "Error in table name", "New table", "Error", "New table", "Error", "New table", "Table ""Weapons"" schema editor"}, titles.ToArray())
                   Assert.Equal(types.Length, GridOf(edt).TableStyles(0).GridColumnStyles.Count)
                   ' The new name is stored upper-cased: "Weapons" comes back as WEAPONS beside
                   ' ITEMS.
                   Assert.True(edt.DoAction(Action.Save))
                   Assert.Equal(New String() {"ITEMS", "WEAPONS"}, Names(t))
                   CloseEditor(edt)
                   ' Closing then opening again makes the editor read WEAPONS from the database
                   ' rather than keep the table built in memory.
                   Dim back As DataTable = TableOf(OpenTable(t, "WEAPONS"))
                   Assert.Equal(types, back.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType.Name).ToArray())
                   Assert.Equal(4, back.Columns("C0").ExtendedProperties("Length"))
                   Assert.False(back.Columns("C0").AllowDBNull)
                   ' The String column was given no length in the schema editor, yet comes back
                   ' with a MaxLength of 10.
                   Assert.Equal(10, back.Columns("C6").MaxLength)
               End Sub)
    End Sub

    <Fact>
    Public Sub RowsTypedAndSavedComeBackWhenTheModIsOpenedAgain()
        UI.Run(Sub()
                   Dim dir As String = ItemsMod()
                   Dim t As DB.Tool = StartTools(dir)
                   Dim edt As DB.Editor = OpenTable(t, "ITEMS")
                   Dim grid As DataGrid = GridOf(edt)
                   Dim table As DataTable = TableOf(edt)
                   ' CODE is a CHAR column: its cell shows and takes text.
                   grid.CurrentCell = New DataGridCell(0, 0)
                   ' Column style 0 is CODE; its Char[] value SWRD is shown as a four-letter
                   ' string in the style's text box.
                   Dim code As DataGridTextBoxColumn = CType(grid.TableStyles(0).GridColumnStyles(0), DataGridTextBoxColumn)
                   Assert.Equal("SWRD", code.TextBox.Text)
                   code.TextBox.Text = "MACE"
                   ' A new row, typed cell after cell; Save takes the cell being typed too.
                   For Each cell As Object() In New Object()() {New Object() {0, "BOW "}, New Object() {1, "3"}, New Object() {2, "Bow"}}
                       grid.CurrentCell = New DataGridCell(2, CInt(cell(0)))
                       CType(grid.TableStyles(0).GridColumnStyles(CInt(cell(0))), DataGridTextBoxColumn).TextBox.Text = CStr(cell(1))
                   Next
                   ' Saved turns False on typed edits and back to True only after a successful
                   ' Save.
                   Assert.False(edt.Saved)
                   Assert.True(edt.DoAction(Action.Save))
                   Assert.True(edt.Saved)
                   Dim back As DataTable = Reopened(dir, t, edt)
                   ' Types and every row's values must match the table the grid committed to
                   ' before saving, so nothing is altered on the way through the database.
                   Assert.Equal(table.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType), back.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType))
                   Assert.Equal(table.Rows.Cast(Of DataRow)().Select(Function(r) r.ItemArray), back.Rows.Cast(Of DataRow)().Select(Function(r) r.ItemArray))
                   Assert.Equal(New Object() {"MACE".ToCharArray(), "BOW ".ToCharArray()}, New Object() {back.Rows(0)("CODE"), back.Rows(2)("CODE")})
                   Assert.Equal("Bow", back.Rows(2)("NAME"))
               End Sub)
    End Sub

    <Fact>
    Public Sub SchemaEditorAddsAndRemovesColumnsAndSaveKeepsTheDataOfTheOthers()
        UI.Run(Sub()
                   Dim dir As String = ItemsMod()
                   Dim t As DB.Tool = StartTools(dir)
                   Dim edt As DB.Editor = OpenTable(t, "ITEMS")
                   Dim titles As New List(Of String)
                   Answers(titles, Sub(f)
                                      Dim list As ListBox = UI.Find(Of ListBox)(f, "MembersList")
                                      list.SelectedIndex = 2
                                      UI.Find(Of Button)(f, "BtnRemove").PerformClick()
                                      Dim c As SimplifiedDataColumn = CType(Added(f), SimplifiedDataColumn)
                                      c.ColumnName = "LEVEL"
                                      c.DataType = GetType(Short)
                                      UI.Find(Of Button)(f, "BtnOk").PerformClick()
                                  End Sub)
                   Click(edt.AdditionalMenu, "Edit Table schema...")
                   Assert.Equal(New String() {"CODE", "ID", "PRICE", "TEXTID", "LEVEL"}, GridOf(edt).TableStyles(0).GridColumnStyles.Cast(Of DataGridColumnStyle)().Select(Function(c) c.MappingName).ToArray())
                   TableOf(edt).Rows(0)("LEVEL") = 9
                   Assert.True(edt.DoAction(Action.Save))
                   Dim back As DataTable = Reopened(dir, t, edt)
                   Assert.Null(back.Columns("NAME"))
                   Assert.Equal(4, back.Columns("CODE").ExtendedProperties("Length"))
                   ' The kept columns keep row 0's values (SWRD, 1, 12.75, 42) through removing
                   ' one column and adding another.
                   Assert.Equal(New Object() {"SWRD".ToCharArray(), 1, 12.75D, 42UI, CShort(9)}, back.Rows(0).ItemArray)
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearSelectAllCtrlDelAndAValueTooLongForItsColumn()
        UI.Run(Sub()
                   Dim edt As DB.Editor = OpenTable(StartTools(ItemsMod()), "ITEMS")
                   Dim grid As DataGrid = GridOf(edt)
                   Dim table As DataTable = TableOf(edt)
                   ' Ctrl+Del empties the cell of the row shown, here after a sort on ID.
                   table.DefaultView.Sort = "ID DESC"
                   grid.CurrentCell = New DataGridCell(1, 2)
                   CtrlKey(edt, Keys.Delete)
                   Assert.Equal(DBNull.Value, table.Rows(0)("NAME"))
                   table.DefaultView.Sort = ""
                   Dim titles As New List(Of String)
                   ' HAMMER has six characters in the four-character CODE column. Save returns
                   ' False, its error box is answered with OK, and the grid selects row 1, the row
                   ' at fault.
                   table.Rows(1)("CODE") = "HAMMER".ToCharArray()
                   Answers(titles, Press("OK"))
                   Assert.False(edt.DoAction(Action.Save))
                   Assert.Equal(New String() {"Error while saving database"}, titles.ToArray())
                   Assert.True(grid.IsSelected(1))
                   ' Select All from the new-row line takes the rows, and Delete leaves that line be.
                   grid.CurrentCell = New DataGridCell(table.Rows.Count, 0)
                   edt.DoAction(Action.SelectAll)
                   Assert.True(edt.IsCapableOf(Action.Delete))
                   Answers(titles, Press("Yes"))
                   edt.DoAction(Action.Delete)
                   ' Index 1, since titles(0) still holds the save error of this test.
                   Assert.Equal("Confirm Delete", titles(1))
                   Assert.Equal(0, table.Rows.Count)
                   ' Only the new-row line is left: there is nothing to empty.
                   CtrlKey(edt, Keys.Back)
                   Assert.Equal(0, table.Rows.Count)
               End Sub)
    End Sub

    ''' <summary>
    ''' The drop-down of the index editor's Columns, checking the columns named.
    ''' </summary>
    Private Class DropDown
        Implements IServiceProvider, IWindowsFormsEditorService

        ''' <summary>
        ''' Filled by DropDownControl with the column names the editor's list offers, in the list's
        ''' order.
        ''' </summary>
        Public Offered() As String
        Private ReadOnly _Check() As String

        Public Sub New(ByVal ParamArray check() As String)
            _Check = check
        End Sub

        ''' <summary>
        ''' Every service asked for is answered with this object, so the type editor finds its
        ''' IWindowsFormsEditorService here.
        ''' </summary>
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Me
        End Function

        ''' <summary>
        ''' Instead of showing the control, it reads the ColumnList items and ticks each name given
        ''' to the constructor; each such name must be among the items, since IndexOf gives -1
        ''' otherwise.
        ''' </summary>
        Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Dim list As CheckedListBox = UI.Find(Of CheckedListBox)(control, "ColumnList")
            Offered = list.Items.Cast(Of String)().ToArray()
            For Each name As String In _Check
                list.SetItemChecked(list.Items.IndexOf(name), True)
            Next
        End Sub

        ''' <summary>
        ''' Nothing was shown, so there is nothing to close.
        ''' </summary>
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub

        ''' <summary>
        ''' No dialog is shown; None is returned for any form asked.
        ''' </summary>
        Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return DialogResult.None
        End Function
    End Class

    <Fact>
    Public Sub AUniqueIndexOnChosenColumnsRefusesDuplicatesAndLeavesTheTable()
        UI.Run(Sub()
                   Dim dir As String = ItemsMod()
                   Dim t As DB.Tool = StartTools(dir)
                   Dim edt As DB.Editor = OpenTable(t, "ITEMS")
                   Dim dropDown As New DropDown("ID")
                   Dim shown As String = Nothing
                   Dim titles As New List(Of String)
                   Answers(titles, Sub(f)
                                      Dim index As DataIndex = CType(Added(f), DataIndex)
                                      Dim columns As PropertyDescriptor = TypeDescriptor.GetProperties(index)("Columns")
                                      ' EditValue gets no context and the DropDown as provider, so
                                      ' the tick of ID is made without a window opening.
                                      index.Columns = CType(CType(columns.GetEditor(GetType(UITypeEditor)), UITypeEditor).EditValue(Nothing, dropDown, index.Columns), String())
                                      shown = columns.Converter.ConvertToString(index.Columns)
                                      index.Unique = True
                                      UI.Find(Of Button)(f, "BtnOk").PerformClick()
                                  End Sub, Press("OK"))
                   Click(edt.AdditionalMenu, "Edit Indices...")
                   Assert.Equal(New String() {"CODE", "ID", "NAME", "PRICE", "TEXTID"}, dropDown.Offered)
                   Assert.Equal("ID", shown)
                   Assert.Equal("Warning: Limitation of the editor", titles(1))
                   Assert.True(edt.DoAction(Action.Save))
                   ' Row 1 now repeats row 0's ID of 1, which the unique index on ID must refuse.
                   TableOf(edt).Rows(1)("ID") = 1
                   Answers(titles, Press("OK"))
                   Assert.False(edt.DoAction(Action.Save))
                   Assert.Equal("Error while saving database", titles(2))
                   CloseEditor(edt)
                   t.UnInit()
                   Dim db As New GAuthoring(dir & "database.gdb")
                   ' Read straight from the file after the tool ends, IDs are still 1 and 2. So
                   ' the refused save left the stored table as the previous save wrote it, and the
                   ' index kept its one column and Unique flag.
                   Assert.Equal(New Object() {1, 2}, db.Table("ITEMS").Rows.Cast(Of DataRow)().Select(Function(r) r("ID")).ToArray())
                   Assert.Equal(New String() {"ID"}, db.Indices("ITEMS")(0).Columns)
                   Assert.True(db.Indices("ITEMS")(0).Unique)
                   db.__dtor()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportAndImportCsvRoundTripTheRows()
        UI.Run(Sub()
                   Dim edt As DB.Editor = OpenTable(StartTools(ItemsMod()), "ITEMS")
                   Dim table As DataTable = TableOf(edt)
                   ' A text holding quotes and an empty text come back as they were.
                   table.Rows(0)("NAME") = "The ""Sword"""
                   ' Values go in column order CODE, ID, NAME, PRICE, TEXTID. NAME is the empty
                   ' text and the last two are nulls, which must come back as nulls, not as empty
                   ' text.
                   table.Rows.Add("BOW ".ToCharArray(), 3, "", DBNull.Value, DBNull.Value)
                   Dim file As String = NewFolder() & "items.csv"
                   Dim titles As New List(Of String)
                   ' The same step answers both file dialogs. It writes the path into the focused
                   ' field and presses the dialog's accept button.
                   Dim pick As System.Action(Of Form) = Sub(f)
                                                     f.ActiveControl.Text = file
                                                     CType(f.AcceptButton, Button).PerformClick()
                                                 End Sub
                   Answers(titles, pick)
                   Click(edt.AdditionalMenu, "Export CSV...")
                   ' The ItemArrays are copied out before Clear, since the rows themselves go with
                   ' it.
                   Dim rows As Object()() = table.Rows.Cast(Of DataRow)().Select(Function(r) r.ItemArray).ToArray()
                   table.Rows.Clear()
                   Answers(titles, pick)
                   Click(edt.AdditionalMenu, "Import CSV...")
                   Assert.Equal(New String() {"Export to CSV File", "Import from CSV File"}, titles.ToArray())
                   Assert.Equal(rows, table.Rows.Cast(Of DataRow)().Select(Function(r) r.ItemArray).ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub DelOnATableNodeClosesItsEditorAndDropsTheTable()
        UI.Run(Sub()
                   Dim dir As String = ItemsMod()
                   Dim t As DB.Tool = StartTools(dir)
                   Dim edt As DB.Editor = OpenTable(t, "ITEMS")
                   Dim closed As Evvono.Interfaces.IEditor = Nothing
                   ' The tool asks for the editor to be closed through this event rather than
                   ' closing it itself; the handler keeps the editor it names.
                   AddHandler t.RequireEditorClose, Sub(tl, e) closed = e
                   Dim titles As New List(Of String)
                   Answers(titles, Press("Yes"))
                   Node(t, "ITEMS").InvokeKeyDown(Nothing, New KeyEventArgs(Keys.Delete))
                   Assert.Equal(New String() {"Delete table"}, titles.ToArray())
                   Assert.Same(edt, closed)
                   Assert.Empty(Names(t))
                   t.UnInit()
                   Assert.Empty(Names(StartTools(dir)))
               End Sub)
    End Sub

    <Fact>
    Public Sub AStringTableEntryColumnShowsAndTakesTextsOfTheStringTable()
        UI.Run(Sub()
                   Dim dir As String = ItemsMod()
                   ' English texts with IDs 7 and 42. Row 0's TEXTID holds 42 (see the previous
                   ' test's row values).
                   IO.File.WriteAllText(dir & "strings.gst", "<STRINGTABLE><LANGUAGE Name=""english""><STRING ID=""7"">Longbow</STRING><STRING ID=""42"">Excalibur</STRING></LANGUAGE></STRINGTABLE>")
                   Dim edt As DB.Editor = OpenTable(StartTools(dir), "ITEMS")
                   Dim grid As DataGrid = GridOf(edt)
                   grid.CurrentCell = New DataGridCell(0, 4)
                   Dim box As TextBox = grid.Controls.OfType(Of DataGridTextBox)().First(Function(b) b.Visible)
                   ' The entry is shown as its ID padded to six digits, a colon, then its text: 42
                   ' gives "#000042: Excalibur". The suggestions use the other form, text then
                   ' bracketed ID.
                   Assert.Equal("#000042: Excalibur", box.Text)
                   Assert.Contains("Longbow [#000007]", box.AutoCompleteCustomSource.Cast(Of String)())
                   UI.SendText(box, "#000007: Longbow")
                   ' EndEdit commits the typed "#000007: Longbow" as the UInteger 7.
                   grid.EndEdit(grid.TableStyles(0).GridColumnStyles(4), 0, False)
                   Assert.Equal(7UI, TableOf(edt).Rows(0)("TEXTID"))
                   ' A cell passed through without typing keeps its entry.
                   grid.CurrentCell = New DataGridCell(1, 4)
                   grid.CurrentCell = New DataGridCell(1, 0)
                   Assert.Equal(DBNull.Value, TableOf(edt).Rows(1)("TEXTID"))
               End Sub)
    End Sub

    <Fact>
    Public Sub StringTableEntriesTypedInNewRowsAreKept()
        UI.Run(Sub()
                   Dim dir As String = NewFolder()
                   IO.File.WriteAllText(dir & "strings.gst", "<STRINGTABLE><LANGUAGE Name=""english""/></STRINGTABLE>")
                   Dim words As New DataTable("WORDS")
                   words.Columns.Add("NAME", GetType(String)).MaxLength = 20
                   words.Columns.Add("TEXTID", GetType(UInteger))
                   ' The folder is new, so GAuthoring.Create makes the file where JobTests' first
                   ' test opens an existing one with New.
                   Dim db As GAuthoring = GAuthoring.Create(dir & "database.gdb")
                   db.Save(words, New DataIndex() {})
                   db.__dtor()
                   Dim edt As DB.Editor = OpenTable(StartTools(dir), "WORDS")
                   Dim grid As DataGrid = GridOf(edt)
                   ' A click in the entry of the first row, typed and left with Tab; a click in the
                   ' second row's, typed, then Down; the third row's typed, then Down.
                   For Each typed As Object() In New Object()() {New Object() {0, "Sword", Keys.Tab}, New Object() {1, "Axe", Keys.Down}, New Object() {Nothing, "Bow", Keys.Down}}
                       If typed(0) IsNot Nothing Then grid.CurrentCell = New DataGridCell(CInt(typed(0)), 1)
                       ' The edit box is the one holding focus, so each typed text goes into the
                       ' cell left current by the click or key before.
                       Dim box As TextBox = grid.Controls.OfType(Of DataGridTextBox)().First(Function(b) b.Focused)
                       UI.SendText(box, CStr(typed(1)))
                       UI.SendKey(box, CType(typed(2), Keys))
                   Next
                   ' Each stored TEXTID must lead through STR.Tool.String back to the text typed,
                   ' so the string table, empty at first, gained the three entries.
                   Assert.Equal(New String() {"Sword", "Axe", "Bow"}, TableOf(edt).Rows.Cast(Of DataRow)().Select(Function(r) STR.Tool.String(CInt(r("TEXTID")))).ToArray())
               End Sub)
    End Sub

    ''' <summary>
    ''' Paste is offered only while the clipboard holds text: Clear makes it False and SetText makes
    ''' it True.
    ''' </summary>
    <Fact>
    Public Sub PasteIsOfferedWhenTheClipboardHoldsText()
        UI.Run(Sub()
                   Dim edt As DB.Editor = OpenTable(StartTools(ItemsMod()), "ITEMS")
                   Clipboard.Clear()
                   Assert.False(edt.IsCapableOf(Action.Paste))
                   Clipboard.SetText("Sword")
                   Assert.True(edt.IsCapableOf(Action.Paste))
               End Sub)
    End Sub

End Class
