' Edits a string table of texts keyed by an integer ID and a language, on three tabs: By ID shows
' one ID with a row per language, By Language shows one language with a row per ID, and Languages
' adds, renames and removes languages. _StringTableData is the only store; it is loaded in the
' constructor and saved by the Save action and by a two-minute timer. The two DataTables only
' display it: code fills them from the store, and their RowChanged handlers write edited cells
' back. Every code path that fills, clears or rewrites the tables sets _InTransition first, so
' those handlers skip placeholder values. Each tab switch rebuilds that tab's lists and rows, and
' the extra menu offers one entry per language for picking the default language.
Option Strict On
Option Explicit On 

Imports Evvono.Windows.Forms.MenuCommand
Imports Evvono.Windows.Forms
Imports Evvono
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Threading
Imports Crownwood.DotNetMagic.Menus


Public Class Editor
	Inherits Evvono.Interfaces.Editor

	''' <summary>
	''' The one data store shared by all tabs and the menu. Each DataTable below is rebuilt from it,
	''' and edits reach it only through the RowChanged handlers.
	''' </summary>
	Friend _StringTableData As StringTable = New StringTable
	''' <summary>
	''' True while code fills or rewrites table rows. Each row-change handler exits early when it is
	''' set, so programmatic values such as the placeholder ID 0 are never written into the string
	''' table.
	''' </summary>
	Private _InTransition As Boolean
	''' <summary>
	''' Mirrors whether rows are selected in the By Language grid. It decides whether Delete, Copy
	''' and Cut are offered in IsCapableOf.
	''' </summary>
	Private _SomethingSelected As Boolean


       ''' <summary>
       ''' The store is loaded before RefreshMenu runs, because the menu is built from the loaded
       ''' languages.
       ''' </summary>
       Public Sub New(ByVal _Tool As Tool)
           MyBase.New(_Tool)
           _Title = _Tool.ToolName
           InitializeComponent()
           _StringTableData.Load(_Tool.Basedir)
           RefreshMenu()

       End Sub

       ''' <summary>
       ''' Holds one child command per language, rebuilt by RefreshMenu. Its PopupStart handler
       ''' ticks the entry that matches the current default.
       ''' </summary>
       Friend WithEvents _AdditionalMenu As New Evvono.Windows.Forms.MenuCommand("Default language", Nothing)


       ''' <summary>
       ''' One row per language, in the order of _StringTableData.Languages. The list handler fills
       ''' row i with language i's text, so row order must match that enumeration order.
       ''' </summary>
       Private WithEvents _TableByID As New DataTable("PlaceHolder ID Name")
       ''' <summary>
       ''' One row per ID for the language chosen in _ListByLanguage. This view also accepts new
       ''' rows, which become new IDs.
       ''' </summary>
       Private WithEvents _TableByLanguage As New DataTable("PlaceHolder Lang Name")
       Private WithEvents _TimerSave As New System.Windows.Forms.Timer


       Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

           Dim DVID As DataView = New DataView
           Dim DVLang As DataView = New DataView

           ' 120000 ms is two minutes. Each tick saves the whole store, whether or not anything
           ' changed.
           _TimerSave.Interval = 120000
           _TimerSave.Start()

           'Create the markup structure of the tables
           _TableByID.Columns.Add(New DataColumn("ID", GetType(Integer)))
           _TableByID.Columns.Add(New DataColumn("Language", GetType(String)))
           _TableByID.Columns.Add(New DataColumn("String", GetType(String)))

           _TableByLanguage.Columns.Add(New DataColumn("ID", GetType(Integer)))
           _TableByLanguage.Columns.Add(New DataColumn("Language", GetType(String)))
           _TableByLanguage.Columns.Add(New DataColumn("String", GetType(String)))

           'Make views
           DVID.Table = _TableByID
           ' By ID rows stand for languages, so the grid must not add or delete them. By Language
           ' rows stand for IDs, which may be added or deleted there.
           DVID.AllowNew = False
           DVID.AllowDelete = False

           DVLang.Table = _TableByLanguage
           DVLang.AllowNew = True
           DVLang.AllowDelete = True

           'Fill the _TableByID with the languages and fields
           Dim row As DataRow
           ' Rows.Add raises RowChanged. Without the flag, each seeded row would store an empty
           ' string under ID 0 for its language.
           _InTransition = True
           For Each language As String In _StringTableData.Languages

               row = _TableByID.NewRow
               ' Placeholder values. The list selection below replaces the ID and the text with
               ' real ones.
               row(0) = 0
               row(1) = language
               row(2) = ""
               _TableByID.Rows.Add(row)

           Next
           ' With no languages there are no rows to edit, so the tab is disabled.
           _TabPageByID.Enabled = _StringTableData.Languages.Count > 0
           _InTransition = False

           'Make the GridStyles
           Dim StyleID As DataGridTableStyle
           Dim StyleLang As DataGridTableStyle

           Dim ColIDID As Evvono.Windows.Forms.DataGridTextBoxColumn
           Dim ColIDLang As Evvono.Windows.Forms.DataGridTextBoxColumn
           Dim ColIDString As Evvono.Windows.Forms.DataGridTextBoxColumn

           Dim ColLangID As Evvono.Windows.Forms.DataGridTextBoxColumn
           Dim ColLangLang As Evvono.Windows.Forms.DataGridTextBoxColumn
           Dim ColLangString As Evvono.Windows.Forms.DataGridTextBoxColumn

           StyleID = New DataGridTableStyle
           StyleLang = New DataGridTableStyle

           ColIDID = New Evvono.Windows.Forms.DataGridTextBoxColumn
           ColIDLang = New Evvono.Windows.Forms.DataGridTextBoxColumn
           ColIDString = New Evvono.Windows.Forms.DataGridTextBoxColumn
           ColLangID = New Evvono.Windows.Forms.DataGridTextBoxColumn
           ColLangLang = New Evvono.Windows.Forms.DataGridTextBoxColumn
           ColLangString = New Evvono.Windows.Forms.DataGridTextBoxColumn

           ColIDID.MappingName = _TableByID.Columns(0).ColumnName
           ColIDID.HeaderText = _TableByID.Columns(0).ColumnName
           ' The ID and Language columns take 45 + 60 = 105 pixels, and the String column gets the
           ' grid width minus 145. For a 600-pixel grid that is 455, leaving 40 pixels. The Resize
           ' handlers reapply the same formula.
           ColIDID.Width = 45
           ColIDID.ReadOnly = True

           ColIDLang.MappingName = _TableByID.Columns(1).ColumnName
           ColIDLang.HeaderText = _TableByID.Columns(1).ColumnName
           ColIDLang.Width = 60
           ColIDLang.ReadOnly = True

           ColIDString.MappingName = _TableByID.Columns(2).ColumnName
           ColIDString.HeaderText = _TableByID.Columns(2).ColumnName
           ColIDString.Width = _DataGridByID.Width - 145
           ColIDString.NullText = ""

           ColLangID.MappingName = _TableByLanguage.Columns(0).ColumnName
           ColLangID.HeaderText = _TableByLanguage.Columns(0).ColumnName
           ColLangID.Width = 45
           ColLangID.ReadOnly = True
           ColLangID.NullText = ""

           ColLangLang.MappingName = _TableByLanguage.Columns(1).ColumnName
           ColLangLang.HeaderText = _TableByLanguage.Columns(1).ColumnName
           ColLangLang.Width = 60
           ColLangLang.ReadOnly = True
           ColLangLang.NullText = ""

           ColLangString.MappingName = _TableByLanguage.Columns(2).ColumnName
           ColLangString.HeaderText = _TableByLanguage.Columns(2).ColumnName
           ColLangString.Width = _DataGridByLanguage.Width - 145
           ColLangString.NullText = ""

           ' The grid applies a table style only when its MappingName equals the bound table's
           ' name, so each style takes the name of its own table.
           StyleID.MappingName = _TableByID.TableName
           StyleID.GridColumnStyles.Add(ColIDID)
           StyleID.GridColumnStyles.Add(ColIDLang)
           StyleID.GridColumnStyles.Add(ColIDString)

           StyleLang.MappingName = _TableByLanguage.TableName
           StyleLang.GridColumnStyles.Add(ColLangID)
           StyleLang.GridColumnStyles.Add(ColLangLang)
           StyleLang.GridColumnStyles.Add(ColLangString)

           'assign styles, datatables and views to the grids.
           _DataGridByID.TableStyles.Add(StyleID)
           _DataGridByID.DataSource = DVID


           _DataGridByLanguage.TableStyles.Add(StyleLang)
           _DataGridByLanguage.DataSource = DVLang


           ' This fills the ID list only when the By ID tab is the selected one.
           RefreshListBox()

           ' Setting the index raises SelectedIndexChanged, which loads the first ID's texts into
           ' the rows.
           If _ListByID.Items.Count > 0 Then _ListByID.SelectedIndex = 0

           'Set the focus to the first editable cell
           _DataGridByID.Focus()
           ' Column 2 is the only editable column in this view. Mono's grid throws on a cell of
           ' an empty grid (no languages yet).
           If _TableByID.Rows.Count > 0 Then _DataGridByID.CurrentCell = New DataGridCell(0, 2)

       End Sub

       ''' <summary>
       ''' Moving down past the last ID creates a new one. With three IDs and index 2 selected,
       ''' NextID is appended at index 3 and selected. Nothing is written to the store here.
       ''' </summary>
       Private Sub OnNavigateDown_DataGridByID(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DataGridByID.NavigateDown

           If _ListByID.SelectedIndex < _ListByID.Items.Count - 1 Then

               'We have a next line, so select the item on the next line
               _ListByID.SelectedIndex += 1

           Else

               'The user wants a next entry
               _ListByID.SelectedIndex = _ListByID.Items.Add(Tool.FormatID(_StringTableData.NextID, Tool.IDFormat.IDOnly))

           End If

       End Sub

       ''' <summary>
       ''' Moving up stops at the first ID; there is no wrap-around.
       ''' </summary>
       Private Sub OnNavigateUp_DataGridByID(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DataGridByID.NavigateUp

           If _ListByID.SelectedIndex > 0 Then _ListByID.SelectedIndex -= 1

       End Sub

       ''' <summary>
       ''' Called after each language add, rename or remove so the menu lists the current languages.
       ''' Every command routes to SelectDefaultLanguage.
       ''' </summary>
       Private Sub RefreshMenu()
           _AdditionalMenu.MenuCommands.Clear()
           For Each Lang As String In Me._StringTableData.Languages

               _AdditionalMenu.MenuCommands.Add(New Evvono.Windows.Forms.MenuCommand(Lang, "Set default language", System.Windows.Forms.Shortcut.None, AddressOf SelectDefaultLanguage, Nothing, 0, Nothing))

           Next
       End Sub
       ''' <summary>
       ''' Loads the selected ID's text for each language into the By ID rows. The pending edit is
       ''' committed first, and editing then resumes on the same row.
       ''' </summary>
       Private Sub OnSelectedIndexChanged_ListByID(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListByID.SelectedIndexChanged
           _BtnRemoveID.Enabled = (_ListByID.SelectedIndex >= 0)
           ' Without languages there is no row to fill.
           If _TableByID.Rows.Count = 0 Then Exit Sub

           'Fill the datatable with the new values
           Dim STRID As Integer
           Dim RowIndex As Integer
           Dim Lang As String
           ' When no item is selected, SelectedItem is Nothing and CType gives 0.
           STRID = CType(_ListByID.SelectedItem, Integer)
           RowIndex = _DataGridByID.CurrentRowIndex

           'End the edit on the current datagrid cell
           _DataGridByID.EndEdit(_DataGridByID.TableStyles(0).GridColumnStyles(2), RowIndex, False)

           'And also the edit on the current row
           CType(_DataGridByID.DataSource, DataView).Item(RowIndex).EndEdit()

           'Now for the real filling :)
           _InTransition = True

           ' Row i is overwritten with language i's data, which relies on the rows having been
           ' built in the same language order.
           Dim i As Integer
           i = 0
           For Each Lang In _StringTableData.Languages

               _TableByID.Rows(i).Item(0) = STRID
               _TableByID.Rows(i).Item(2) = _StringTableData(STRID, Lang)
               i = i + 1
           Next

           ' Edits made from here on are user edits and are written back.
           _InTransition = False
           ' Mono's grid hears of rows changed in its table only while it edits one: the refilled
           ' rows are redrawn here.
           _DataGridByID.Invalidate()

           'Force edit of the current row/col
           _DataGridByID.Focus()
           ' Editing restarts on the same row, so the same language stays active when moving
           ' between IDs.
           _DataGridByID.CurrentCell = New DataGridCell(RowIndex, 2)
           _DataGridByID.BeginEdit(_DataGridByID.TableStyles(0).GridColumnStyles(2), RowIndex)
           CType(_DataGridByID.DataSource, DataView).Item(RowIndex).BeginEdit()

       End Sub

       ''' <summary>
       ''' Writes each committed user edit into the store. A row with ID 12, language "en" and text
       ''' "Hello" sets _StringTableData(12, "en") to "Hello".
       ''' </summary>
       Private Sub OnRowChanged_TableByID(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles _TableByID.RowChanged
           If _InTransition Then Exit Sub

           _StringTableData(CType(e.Row(0), Integer), e.Row(1).ToString) = e.Row(2).ToString
       End Sub

       Private Sub OnResize_DataGridByID(ByVal sender As Object, ByVal e As EventArgs) Handles _DataGridByID.Resize
           ' Uses the same width-minus-145 formula as the load code. The check skips resizes that
           ' happen before the style is added.
           If _DataGridByID.TableStyles.Count > 0 Then _DataGridByID.TableStyles(0).GridColumnStyles(2).Width = _DataGridByID.Width - 145
       End Sub

       ''' <summary>
       ''' Removes the selected ID from the store and from the list, then selects the item before
       ''' it.
       ''' </summary>
       Private Sub OnClick_BtnRemoveID(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BtnRemoveID.Click
           Dim Ident As Integer
           Dim LastIndex As Integer

           Ident = CType(_ListByID.SelectedItem, Integer)
           LastIndex = _ListByID.SelectedIndex

           If Ident >= 0 Then
               'Remove the current id from the datatable

               _StringTableData.RemoveID(Ident)


               _ListByID.Items.RemoveAt(_ListByID.SelectedIndex)
               ' Removing index 0 sets the index to -1. The branch below then moves the selection
               ' to index 0 if any items remain.
               _ListByID.SelectedIndex = LastIndex - 1
           End If

           ' The list always keeps at least one ID, so the grid has something to edit.
           If _ListByID.Items.Count = 0 Then
               'List is empty, add a new ID
               _ListByID.Items.Add(Tool.FormatID(_StringTableData.NextID, Tool.IDFormat.IDOnly))
               _ListByID.SelectedIndex = 0
           ElseIf _ListByID.SelectedIndex < 0 Then
               _ListByID.SelectedIndex = 0
           End If
       End Sub

       ''' <summary>
       ''' The new ID appears only in the list; selecting it makes its rows editable at once.
       ''' </summary>
       Private Sub OnClick_BtnAddID(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BtnAddID.Click

           'Create a new entry in the table and select it so that it
           'can be edited right away
           _ListByID.SelectedIndex = _ListByID.Items.Add(Tool.FormatID(_StringTableData.NextID, Tool.IDFormat.IDOnly))
       End Sub

       ''' <summary>
       ''' Rebuilds the newly shown tab from the store, because other tabs or tools may have changed
       ''' it. Afterwards the host is told that capabilities may have changed.
       ''' </summary>
       Private Sub OnSelectedIndexChanged_MainTab(ByVal sender As Object, ByVal e As EventArgs) Handles _MainTab.SelectedIndexChanged
           Dim r As DataRow
           Dim Lang As String
           Dim Language As String
           Dim LanguageItem As String

           If _MainTab.SelectedTab Is _TabPageByID Then
               _InTransition = True

               ' The rows are rebuilt on every switch to this tab, because languages may have
               ' been added, renamed or removed on the Languages tab.
               ' Unbound meanwhile: Mono's grid, bound to a table that goes empty and gets rows
               ' again, keeps a current cell it can no longer move.
               Dim DVID As DataView = CType(_DataGridByID.DataSource, DataView)
               _DataGridByID.DataSource = Nothing
               _TableByID.Clear()

               For Each Lang In _StringTableData.Languages

                   r = _TableByID.NewRow
                   r(0) = 0
                   r(1) = Lang
                   r(2) = ""

                   ' An exception from adding a row is swallowed, and that language gets no row.
                   Try
                       _TableByID.Rows.Add(r)
                   Catch
                   End Try
               Next
               ' The same view object is rebound, so its AllowNew and AllowDelete settings stay as
               ' they were.
               _DataGridByID.DataSource = DVID
               _InTransition = False

               ' IDs may have been added or removed meanwhile, on the By Language tab or by the
               ' other tools.
               RefreshListBox()
               ' Setting -1 first means setting 0 raises SelectedIndexChanged even when the index
               ' was already 0, which forces the rows to be refilled.
               _ListByID.SelectedIndex = -1
               If _ListByID.Items.Count > 0 Then _ListByID.SelectedIndex = 0
               _TabPageByID.Enabled = _StringTableData.Languages.Count > 0

           ElseIf _MainTab.SelectedTab Is _TabPageByLanguage Then
               _ListByLanguage.Items.Clear()
               For Each Language In _StringTableData.Languages
                   _ListByLanguage.Items.Add(Language)
               Next
               ' Selecting the first language raises the list handler that fills _TableByLanguage.
               If _ListByLanguage.Items.Count > 0 Then _ListByLanguage.SelectedIndex = 0
               _TabPageByLanguage.Enabled = _StringTableData.Languages.Count > 0
               ' With no languages no selection event fires, so stale rows are cleared here.
               If _StringTableData.Languages.Count = 0 Then _TableByLanguage.Rows.Clear()

           ElseIf _MainTab.SelectedTab Is _TabPageLanguages Then
               _ListLanguages.Items.Clear()
               For Each LanguageItem In _StringTableData.Languages
                   _ListLanguages.Items.Add(LanguageItem)
               Next

           End If

           ' Delete and SelectAll depend on which tab is shown.
           InvokeCapabilitiesChanged()

       End Sub

       ''' <summary>
       ''' Copies the chosen language into the text box so it can be renamed.
       ''' </summary>
       Private Sub OnSelectedIndexChanged_ListLanguages(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListLanguages.SelectedIndexChanged

           'List item was selected, place text in text box
           If _ListLanguages.SelectedIndex >= 0 Then _TextLanguageName.Text = _ListLanguages.SelectedItem.ToString Else _TextLanguageName.Text = ""

       End Sub

       ''' <summary>
       ''' The duplicate test compares the lowercased input with the stored names. The store
       ''' receives the text as typed, while the list shows it lowercased.
       ''' </summary>
       Private Sub OnClick_BtnLanguageAdd(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BtnLanguageAdd.Click

           If _TextLanguageName.Text = "" Then
               ' Empty Box
               Evvono.Windows.Forms.MessageBox.Show("Please enter a language name", "Add Language", _
                               Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, 0)
               _TextLanguageName.Focus()
           ElseIf New ArrayList(_StringTableData.Languages).Contains(_TextLanguageName.Text.ToLower) Then
               ' Already exists
               Evvono.Windows.Forms.MessageBox.Show("This language already exists", "Add Language", _
                               Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, 0)
               _TextLanguageName.Focus()
           Else
               _StringTableData.AddLanguage(_TextLanguageName.Text)
               ' Add new language and append new item to listbox
               _ListLanguages.SelectedIndex = _ListLanguages.Items.Add(_TextLanguageName.Text.ToLower)
           End If
           ' This also runs when the input was rejected; it simply rebuilds the same menu.
           RefreshMenu()
       End Sub

       ''' <summary>
       ''' The new name is checked against all languages, including the selected one, so a rename
       ''' that only changes case is rejected as a duplicate.
       ''' </summary>
       Private Sub OnClick_BtnLanguageRename(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BtnLanguageRename.Click

           If _ListLanguages.SelectedIndex < 0 Then Exit Sub

           If _TextLanguageName.Text = "" Then

               Evvono.Windows.Forms.MessageBox.Show("Please enter a language name", "Rename Language", _
                               Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, 0)
               _TextLanguageName.Focus()
           ElseIf New ArrayList(_StringTableData.Languages).Contains(_TextLanguageName.Text.ToLower) Then
               'Already exists
               Evvono.Windows.Forms.MessageBox.Show("This language already exists", "Rename Language", _
                               Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, 0)
               _TextLanguageName.Focus()
           Else
               _StringTableData.RenameLanguage(_ListLanguages.SelectedItem.ToString, _
                                               _TextLanguageName.Text.ToLower)
               ' The list item is replaced in place, so its position and selection stay the same.
               _ListLanguages.Items(_ListLanguages.SelectedIndex) = _TextLanguageName.Text.ToLower
           End If
           RefreshMenu()
       End Sub

       ''' <summary>
       ''' Removes the selected language after a Yes/No prompt. The selection then moves to the
       ''' previous language, or to the first one.
       ''' </summary>
       Private Sub OnClick_BtnLanguageRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BtnLanguageRemove.Click
           Dim CurrentItem As Integer
           CurrentItem = _ListLanguages.SelectedIndex

           If CurrentItem >= 0 Then

               If Evvono.Windows.Forms.MessageBox.Show("Are you sure you want to remove the selected language?", "Remove Language", _
                                   Evvono.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxIcon.Question, Nothing, 0) = Evvono.Windows.Forms.DialogResult.No Then Exit Sub

               'Remove from lang table if the language exists in there
               _StringTableData.RemoveLanguage(_ListLanguages.SelectedItem.ToString)


               _ListLanguages.Items.RemoveAt(CurrentItem)
               ' Removing index 0 of three sets the index to -1, and the next line moves it to 0.
               ' With an empty list it stays at -1.
               _ListLanguages.SelectedIndex = CurrentItem - 1
               If _ListLanguages.SelectedIndex < 0 And _ListLanguages.Items.Count > 0 Then _ListLanguages.SelectedIndex = 0

               RefreshMenu()
           End If
       End Sub

       ''' <summary>
       ''' Rebuilds the By Language rows for the selected language. With no selection the rows stay
       ''' cleared and new rows are refused.
       ''' </summary>
       Private Sub OnSelectedIndexChanged_ListByLanguage(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListByLanguage.SelectedIndexChanged
           _TableByLanguage.Rows.Clear()
           If _ListByLanguage.SelectedIndex >= 0 Then
               _InTransition = True
               Dim Lang As String
               Dim r As DataRow
               Lang = _ListByLanguage.SelectedItem.ToString


               ' The grid and the table are put in bulk-load mode so that many rows can be added
               ' without a redraw or change processing after each one.
               _DataGridByLanguage.BeginInit()
               _DataGridByLanguage.SuspendLayout()

               _TableByLanguage.BeginLoadData()

               _TableByLanguage.BeginInit()

               For Each ID As Integer In _StringTableData.IDs

                   r = _TableByLanguage.NewRow
                   r(0) = ID
                   r(1) = Lang
                   ' The row shows this language's text for the ID; the indexer is read for every
                   ' ID in the store.
                   r(2) = _StringTableData(ID, Lang)

                   _TableByLanguage.Rows.Add(r)
               Next

               _TableByLanguage.EndInit()
               _TableByLanguage.EndLoadData()
               _DataGridByLanguage.ResumeLayout()
               _DataGridByLanguage.EndInit()

               _InTransition = False


               ' New rows are allowed only while a language is selected, because a new row takes
               ' its language from that selection.
               CType(_DataGridByLanguage.DataSource, DataView).AllowNew = True
           Else
               CType(_DataGridByLanguage.DataSource, DataView).AllowNew = False
           End If
       End Sub

       ''' <summary>
       ''' Passes from RowChanging to RowChanged whether the changing row was still Detached, which
       ''' means the user has just committed the grid's new-row line.
       ''' </summary>
       Private _NextRowChangedAdded As Boolean = False

       Private Sub OnRowChanging_TableByLanguage(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles _TableByLanguage.RowChanging
           If _InTransition Then Exit Sub

           ' A Detached row is not yet in the table, so this change is its first addition.
           _NextRowChangedAdded = (e.Row.RowState = DataRowState.Detached)
       End Sub

       ''' <summary>
       ''' For a newly added row, assigns the next free ID and the selected language before the text
       ''' is stored. The flag is set meanwhile so that the RowChanged events raised by these
       ''' assignments are ignored.
       ''' </summary>
       Private Sub OnRowChanged_TableByLanguage(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles _TableByLanguage.RowChanged
           If _InTransition Then Exit Sub


           _InTransition = True

           If _NextRowChangedAdded Then
               e.Row.AcceptChanges()
               e.Row.EndEdit()

               ' Typing "Bye" on the new line while "de" is selected gives the row ID NextID and
               ' language "de". The line below then stores "Bye" under that pair.
               e.Row(0) = _StringTableData.NextID
               e.Row(1) = _ListByLanguage.SelectedItem.ToString
               e.Row.AcceptChanges()
               e.Row.EndEdit()
           End If

           _NextRowChangedAdded = False


           _InTransition = False

           ' Runs for both new and edited rows, after the flag is cleared.
           _StringTableData(CType(e.Row(0), Integer), e.Row(1).ToString) = e.Row(2).ToString

       End Sub

       Private Sub OnResize_DataGridByLanguage(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DataGridByLanguage.Resize
           If _DataGridByLanguage.TableStyles.Count > 0 Then _DataGridByLanguage.TableStyles(0).GridColumnStyles(2).Width = _DataGridByLanguage.Width - 145
       End Sub

       ''' <summary>
       ''' Carries out toolbar and menu actions. No branch sets a return value, so the function
       ''' returns False for every action.
       ''' </summary>
       Public Overrides Function DoAction(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
           Select Case Action

               Case Evvono.Interfaces.Tool.Action.Delete
                   If _MainTab.SelectedTab Is _TabPageByLanguage Then

                       Dim dv As DataView


                       ' Delete removes each selected ID from the whole store, for every language,
                       ' and not only from the language shown.
                       Dim rows() As DataRow = _DataGridByLanguage.SelectedRows

                       dv = CType(_DataGridByLanguage.DataSource, DataView)


                       ' For more than 20 rows the grid is unbound during removal and rebound
                       ' afterwards with the same view.
                       If rows.Length > 20 Then
                           ' Disconnect from datagrid, so repaint isn't killed
                           _DataGridByLanguage.DataSource = Nothing
                       End If


                       ' Removing rows raises table events while they are deleted, and the flag
                       ' makes the handlers ignore them.
                       _InTransition = True
                       _TableByLanguage.BeginLoadData()
                       _TableByLanguage.BeginInit()

                       For Each r As DataRow In rows

                           Me._StringTableData.RemoveID(CType(r(0), Integer))
                           _TableByLanguage.Rows.Remove(r)


                       Next

                       _TableByLanguage.EndInit()
                       _TableByLanguage.EndLoadData()
                       _InTransition = False

                       If rows.Length > 20 Then
                           ' Reconnect to datagrid
                           _DataGridByLanguage.DataSource = dv
                       End If
                   End If
                   InvokeCapabilitiesChanged()

               Case Evvono.Interfaces.Tool.Action.Copy
                   ' Copy and Cut send the keystroke to the focused control and wait for it to be
                   ' handled. Paste uses Send, which returns without waiting.
                   System.Windows.Forms.SendKeys.SendWait("^C")
                   InvokeCapabilitiesChanged()
               Case Evvono.Interfaces.Tool.Action.Cut
                   System.Windows.Forms.SendKeys.SendWait("^X")
                   InvokeCapabilitiesChanged()
               Case Evvono.Interfaces.Tool.Action.Paste
                   System.Windows.Forms.SendKeys.Send("^V")
               Case Evvono.Interfaces.Tool.Action.Save
                   ' Writes the store to the tool's base directory; the timer does the same every
                   ' two minutes.
                   _StringTableData.Save(CType(_Tool, Tool).Basedir)
               Case Evvono.Interfaces.Tool.Action.SelectAll
                   ' SelectAll selects each row index in turn on the visible grid.
                   If _MainTab.SelectedTab Is _TabPageByID Then
                       For i As Integer = 0 To _TableByID.Rows.Count - 1
                           _DataGridByID.Select(i)
                       Next

                   ElseIf _MainTab.SelectedTab Is _TabPageByLanguage Then
                       For i As Integer = 0 To _TableByLanguage.Rows.Count - 1
                           _DataGridByLanguage.Select(i)
                       Next
                   End If

           End Select

       End Function

       ''' <summary>
       ''' Rebuilds the ID list from the store, but only while the By ID tab is shown.
       ''' </summary>
       Public Sub RefreshListBox()

           'Fill the ID list
           If _MainTab.SelectedTab Is _TabPageByID Then
               _ListByID.Items.Clear()
               _ListByID.BeginUpdate()
               For Each ID As Integer In _StringTableData.IDs
                   _ListByID.Items.Add(Tool.FormatID(ID, Tool.IDFormat.IDOnly))
               Next
               _ListByID.EndUpdate()

           End If

       End Sub

       ''' <summary>
       ''' Reruns the tab refresh and then puts back the list selection and grid row. If the list
       ''' was at index 2 and the grid at row 1, both are restored after the rebuild.
       ''' </summary>
       Public Sub RefreshDisplay()

           Dim CurrentRow As Integer
           Dim CurrentListIndex As Integer

           If _MainTab.SelectedTab Is _TabPageByID Then
               CurrentRow = _DataGridByID.CurrentRowIndex
               ' The tab refresh below resets both the list and the grid row, so they are
               ' restored afterwards.
               CurrentListIndex = _ListByID.SelectedIndex
           ElseIf _MainTab.SelectedTab Is _TabPageByLanguage Then
               CurrentRow = _DataGridByLanguage.CurrentRowIndex
               CurrentListIndex = _ListByLanguage.SelectedIndex

           End If
           ' The tab handler resets the list to 0 or -1, so the saved indices are restored below.
           OnSelectedIndexChanged_MainTab(_MainTab, New EventArgs)

           If _MainTab.SelectedTab Is _TabPageByID Then
               _ListByID.SelectedIndex = CurrentListIndex
               _DataGridByID.CurrentRowIndex = CurrentRow

           ElseIf _MainTab.SelectedTab Is _TabPageByLanguage Then
               _ListByLanguage.SelectedIndex = CurrentListIndex
               _DataGridByLanguage.CurrentRowIndex = CurrentRow
           End If
       End Sub


       ''' <summary>
       ''' Any action without a case here returns False.
       ''' </summary>
       Public Overrides Function IsCapableOf(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
           Select Case Action
               Case Evvono.Interfaces.Tool.Action.Save
                   Return True

               Case Evvono.Interfaces.Tool.Action.Delete
                   ' Delete works only on the By Language tab and only when rows are selected
                   ' there.
                   Return _MainTab.SelectedTab Is _TabPageByLanguage And _
                   _SomethingSelected

               Case Evvono.Interfaces.Tool.Action.Copy, Evvono.Interfaces.Tool.Action.Cut
                   ' Copy and Cut are offered only when no grid rows are selected, because they
                   ' act through keystrokes on the focused text.
                   Return Not _SomethingSelected

               Case Evvono.Interfaces.Tool.Action.Paste
                   ' Paste is offered whenever the clipboard holds text, on any tab.
                   Return Clipboard.ContainsText()

               Case Evvono.Interfaces.Tool.Action.SelectAll

                   ' And binds tighter than Or, so this reads ByLanguage Or (ByID And enabled).
                   ' The By Language tab always qualifies, and By ID only while it is enabled.
                   Return _MainTab.SelectedTab Is _TabPageByLanguage Or _
                   _MainTab.SelectedTab Is _TabPageByID And _
                   _MainTab.SelectedTab.Enabled
           End Select


       End Function

       ''' <summary>
       ''' Raised by the grid with its new selection state, so the toolbar can re-query IsCapableOf.
       ''' </summary>
       Private Sub _DataGridByLanguage_SelectionChanged(ByVal sender As Object, ByVal SomethingSelected As Boolean) Handles _DataGridByLanguage.SelectionChanged
           _SomethingSelected = SomethingSelected
           InvokeCapabilitiesChanged()
       End Sub

       Public Overrides Sub NotifyFocus(ByVal HaveFocus As Boolean)
           'NOOP

       End Sub

       ''' <summary>
       ''' Always reports saved, so the host never sees unsaved work. Saving happens through the
       ''' Save action and the timer.
       ''' </summary>
       Public Overrides ReadOnly Property Saved() As Boolean
           Get
               Return True
           End Get
       End Property

       ''' <summary>
       ''' Saves the store on each timer tick.
       ''' </summary>
       Private Sub _TimerSave_Tick(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles _TimerSave.Tick
           _StringTableData.Save(CType(_Tool, Tool).Basedir)
       End Sub

       Private Sub _TabPageByLanguage_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TabPageByLanguage.MouseWheel
           ' Wheel events over the tab page are forwarded so the grid scrolls without needing
           ' focus.
           _DataGridByLanguage.InvokeMouseWheel(e)
       End Sub

       Private Sub _MainTab_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _MainTab.MouseWheel
           ' The tab control passes wheel events on only while the By Language tab is shown.
           If _MainTab.SelectedTab Is _TabPageByLanguage Then _DataGridByLanguage.InvokeMouseWheel(e)
       End Sub

       Public Overrides ReadOnly Property AdditionalMenu() As Evvono.Windows.Forms.MenuCommand
           Get
               Return _AdditionalMenu
           End Get
       End Property


       ''' <summary>
       ''' Before the menu opens, only the entry whose lowercased text equals the store's current
       ''' language is checked.
       ''' </summary>
       Private Sub _AdditionalMenu_PopupStart(ByVal item As Crownwood.DotNetMagic.Menus.MenuCommand) Handles _AdditionalMenu.PopupStart
           For Each LanguageCommand As Evvono.Windows.Forms.MenuCommand In _AdditionalMenu.MenuCommands
               LanguageCommand.Checked = (LanguageCommand.Text.ToLower = _StringTableData.CurrentLanguage)
           Next

       End Sub

       Private Sub SelectDefaultLanguage(ByVal sender As Object, ByVal e As System.EventArgs)
           ' The menu text is stored as shown, and the tool is then told the default language
           ' changed.
           _StringTableData.CurrentLanguage = CType(sender, Evvono.Windows.Forms.MenuCommand).Text
           CType(_Tool, Tool).InvokeDefaultLanguageChanged()
       End Sub

   End Class
