' Edits the tables of a single database file. Tool opens or creates the file named in its XML
' settings, shows one tree node per table, and opens one Editor per table title; every editor
' works on the same GAuthoring object that Tool owns. Editor binds a DataTable to a grid and
' clears its _Saved flag on any edit. It also edits the schema and indices, imports and exports
' CSV, and writes the table and its indices back through the database on Save. DBToolDataGrid
' replaces the grid's table style each time its source changes, so that each column gets a column
' style matching its data type. Tool.Init must succeed before nodes, menus or editors are used.
Imports Evvono
Imports Evvono.Data
Imports Evvono.Interfaces
Imports System.IO
Imports System.ComponentModel.Design
Imports System.Data
Imports Microsoft.Win32
Imports System.Xml

Namespace DB

#Region "Editor class"

    Partial Public Class Editor

        ''' <summary>
        ''' Built once by the constructor through CreateTableMenu and handed out unchanged by
        ''' AdditionalMenu.
        ''' </summary>
        Private _TableMenu As Evvono.Windows.Forms.MenuCommand
        ''' <summary>
        ''' Mirrors the grid's last SelectionChanged report; DoAction and IsCapableOf read it to
        ''' decide whether rows can be deleted.
        ''' </summary>
        Private _SomethingSelected As Boolean
        ''' <summary>
        ''' Owned by Tool, which passes the same instance to every editor; Save and the load in the
        ''' constructor both go through it.
        ''' </summary>
        Private _database As GAuthoring
        ''' <summary>
        ''' Index definitions for this table only; OnEditIndices swaps in a new collection, and Save
        ''' copies each entry before handing them to the database.
        ''' </summary>
        Private _Indices As Collections.DataIndexCollection
        ''' <summary>
        ''' WithEvents lets the ColumnChanged, RowChanged and RowDeleted handlers below clear
        ''' _Saved.
        ''' </summary>
        Friend WithEvents _DataTable As DataTable

        ''' <summary>
        ''' Opens the table Title of Database, or a new empty one when the database has no such table.
        ''' </summary>
        Public Sub New(ByVal Tool As Tool, ByVal Database As GAuthoring, ByVal Title As String)
            MyBase.New(Tool)
            InitializeComponent()
            _database = Database
            Dim Table As DataTable
            Try
                ' Load progress is routed through Tool.OnLoadProgress, which raises the tool's own
                ' progress event.
                Table = Database.Table(Title, AddressOf Tool.OnLoadProgress)
                _Indices = Database.Indices(Title)
                ' Only a table actually read from the database is marked saved; the DataException
                ' branch leaves _Saved as it is.
                _Saved = True
            Catch ex As Evvono.Data.DataException
                Table = New DataTable(Title)
                _Indices = New Collections.DataIndexCollection
            End Try
            _Title = Title
            CreateTableMenu()
            ' The table is assigned only after it is fully loaded, so the change handlers hooked
            ' through WithEvents never see the load itself.
            _DataTable = Table
            _DataGrid.DataSource = _DataTable
        End Sub

        ''' <summary>
        ''' Builds the Table menu; each entry routes to a handler below, and the "-" entry is a
        ''' separator.
        ''' </summary>
        Public Sub CreateTableMenu()
            _TableMenu = New Evvono.Windows.Forms.MenuCommand("Table", Nothing)
            With _TableMenu.MenuCommands
                .AddRange(New Evvono.Windows.Forms.MenuCommand() { _
                            New Evvono.Windows.Forms.MenuCommand("Edit Indices...", "Edit the Indices of this table", 0, AddressOf OnEditIndices), _
                            New Evvono.Windows.Forms.MenuCommand("Edit Table schema...", "Edit the column names and their data type", 0, AddressOf OnEditSchema), _
                            New Evvono.Windows.Forms.MenuCommand("-", Nothing), _
                            New Evvono.Windows.Forms.MenuCommand("Import CSV...", "Import a CSV-formatted file into this table", 0, AddressOf OnImportCSV), _
                            New Evvono.Windows.Forms.MenuCommand("Export CSV...", "Export this table's data into a CSV-formatted file", 0, AddressOf OnExportCSV) _
                         })
            End With
        End Sub

        ''' <summary>
        ''' An empty array does nothing and shows no prompt. Passing force skips the confirmation
        ''' dialog.
        ''' </summary>
        Private Sub DeleteRows(ByVal Rows As DataRow(), Optional ByVal force As Boolean = False)
            If Rows.Length > 0 Then
                ' OrElse short-circuits, so no dialog appears when force is True.
                If force OrElse MessageBox.Show("Delete selected row(s)?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim row As DataRow
                    For Each row In Rows
                        ' According to MSDN:
                        ' Removing the row directly, instead of invoking DataRow.Delete, might requires more work on your part. 
                        ' If the row is removed with Remove and is not in one of the DataRowState.Deleted or DataRowState.Detached states, 
                        ' subsequent calls to methods that expect the row to be present in the DataRowCollection may not work as expected. 
                        ' Therefore, be sure to set the RowState to Deleted before continuing to make changes to that row.
                        _DataTable.Rows.Remove(row)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True only after a successful save; every other action falls through and returns
        ''' False by default.
        ''' </summary>
        Public Overrides Function DoAction(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
            Select Case Action
                Case Tool.Action.Delete
                    'Delete selected row(s)
                    If _SomethingSelected Then
                        DeleteRows(_DataGrid.SelectedRows)
                    End If
                Case Tool.Action.Copy
                    ' Clipboard work is done by sending the usual Ctrl shortcuts to the focused
                    ' control. SendWait lets the grid finish handling the key before capabilities
                    ' are re-queried.
                    System.Windows.Forms.SendKeys.SendWait("^C")
                    InvokeCapabilitiesChanged()
                Case Tool.Action.Cut
                    System.Windows.Forms.SendKeys.SendWait("^X")
                    InvokeCapabilitiesChanged()
                Case Tool.Action.Paste
                    ' Send does not wait, and no capability refresh follows a paste.
                    System.Windows.Forms.SendKeys.Send("^V")
                Case Tool.Action.SelectAll
                    Dim i As Integer
                    For i = 0 To _DataTable.Rows.Count
                        _DataGrid.Select(i)
                    Next
                    ' Selecting rows from code raises no SelectionChanged, so the grid is asked to test it.
                    _DataGrid.TestSelection()

                Case Tool.Action.Save
                    'Saves the database
                    ' The cell and the row being typed are committed first, as the grid does when it
                    ' loses focus.
                    If _DataTable.Columns.Count > 0 Then _DataGrid.EndEdit(_DataGrid.TableStyles(0).GridColumnStyles(_DataGrid.CurrentCell.ColumnNumber), _DataGrid.CurrentRowIndex, False)
                    ' Pushes any pending edit held by the binding's currency manager into the
                    ' DataRow, so AcceptChanges and the save see the value.
                    _DataGrid.BindingContext(_DataTable).EndCurrentEdit()
                    ' AcceptChanges may raise RowChanged, which clears _Saved; the flag is set
                    ' back only once the database save returns.
                    _DataTable.AcceptChanges()
                    Try
                        Dim dbi As DataIndex
                        ' Each index is copied into a new DataIndex with the same name, columns
                        ' and unique flag, then passed as a typed array.
                        Dim Lst As ArrayList = New ArrayList
                        For Each dbi In _Indices
                            Lst.Add(New Evvono.Data.DataIndex(dbi.Name, dbi.Columns, dbi.Unique))
                        Next dbi
                        _database.Save(_DataTable, CType(Lst.ToArray(GetType(DataIndex)), DataIndex()))
                        ' Reached only when Save raised no exception, so _Saved never becomes True
                        ' after a failed write.
                        _Saved = True
                        NeedRefresh()
                        Return True
                    Catch ex As Evvono.Data.DataException
                        ' Known database errors get specific messages. For example, an invalid
                        ' field reported with RowId 3 shows "Invalid data at row 3" and selects
                        ' grid row 3.
                        Select Case ex.ErrorState
                            Case Evvono.Data.DBError.DBInvalidField
                                MessageBox.Show("Invalid data at row " & ex.RowId.ToString, "Error while saving database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                _DataGrid.Select(ex.RowId)
                            ' Unique indices are checked only by the database at save time, as
                            ' OnEditIndices warns.
                            Case Evvono.Data.DBError.DBDupplicateEntry
                                MessageBox.Show("Duplicate entry in unique index column.", "Error while saving database", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Case Evvono.Data.DBError.UpdateFailure
                                MessageBox.Show("The database has been saved, but is unable to reloads itself. This may be related to corrupted data in memory. Please close and restart the editor.", "Internal error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Case Else
                                MessageBox.Show("Unexpected error, can't save the database.", "Internal error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Select
                    Catch
                        MessageBox.Show("An internal problem occured when saving the database.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select
        End Function

        Public Overrides ReadOnly Property Saved() As Boolean
            Get
                Return _Saved
            End Get
        End Property

        ''' <summary>
        ''' Save and SelectAll are always offered, Delete only while rows are selected, and Paste
        ''' only while the clipboard holds text. Any action not listed returns False.
        ''' </summary>
        Public Overrides Function IsCapableOf(ByVal Action As Evvono.Interfaces.Tool.Action) As Boolean
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Returns wheteher the action would be successfull or not.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Select Case Action
                Case Tool.Action.Save, Tool.Action.SelectAll
                    Return True
                Case Tool.Action.Delete
                    Return _SomethingSelected
                Case Tool.Action.Copy, Tool.Action.Cut
                    Return Not _SomethingSelected
                Case Tool.Action.Paste
                    Return Clipboard.ContainsText()
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Any change to a cell value marks the table unsaved.
        ''' </summary>
        Private Sub _DataTable_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles _DataTable.ColumnChanged
            _Saved = False
        End Sub

        ''' <summary>
        ''' Any row edit or deletion marks the table unsaved.
        ''' </summary>
        Private Sub _DataTable_RowChangedOrDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles _DataTable.RowChanged, _DataTable.RowDeleted
            _Saved = False
        End Sub

        Private Sub OnEditSchema(ByVal sender As Object, ByVal e As System.EventArgs)
            EditSchema()
        End Sub

        ''' <summary>
        ''' Lets the user edit the table's columns through a collection editor working on simplified
        ''' column wrappers, then applies the result to the live DataTable: removed columns are
        ''' dropped and new ones are appended. Also called right after a new table is created.
        ''' </summary>
        Public Sub EditSchema()
            Dim SCC As Collections.SimplifiedDataColumnCollection
            Dim DCEdt As ComponentModel.Design.DirectCollectionEditor = New ComponentModel.Design.DirectCollectionEditor(GetType(SimplifiedDataColumn), "Table """ & _DataTable.TableName & """ schema editor")
            ' Column order cannot change in the dialog, so existing columns keep their positions
            ' and new ones are appended at the end.
            DCEdt.CanReorder = False
            SCC = New Collections.SimplifiedDataColumnCollection(_DataTable.Columns)
            SCC = CType(DCEdt.EditValue(SCC), Collections.SimplifiedDataColumnCollection)

            Dim DC As DataColumn
            Dim SC As SimplifiedDataColumn

            ' Columns to drop are gathered first, because removing from Columns while enumerating
            ' it would invalidate the For Each.
            Dim L As ArrayList = New ArrayList
            For Each DC In _DataTable.Columns
                If Not SCC.Contains(DC) Then
                    L.Add(DC)
                End If
            Next

            For Each DC In L
                _DataTable.Columns.Remove(DC)
            Next

            ' Only entries flagged New are added; for the others, ToDataColumn is called but its
            ' return value is not added.
            For Each SC In SCC
                If SC.[New] Then
                    _DataTable.Columns.Add(SC.ToDataColumn())
                Else
                    SC.ToDataColumn()
                End If
            Next

            ' The grid builds its column styles when it is bound, so it is bound again to show new columns.
            _DataGrid.DataSource = Nothing
            _DataGrid.DataSource = _DataTable

            ' The table is marked unsaved after every schema edit, even if nothing changed.
            _Saved = False
        End Sub

        ''' <summary>
        ''' Sets the shared ColumnSelector.AvailableColumns before opening the dialog, so its column
        ''' picker lists this table's columns. If the editor returns the same collection instance,
        ''' nothing is replaced and _Saved is untouched.
        ''' </summary>
        Private Sub OnEditIndices(ByVal sender As Object, ByVal e As System.EventArgs)
            ComponentModel.Design.ColumnSelector.AvailableColumns = _DataTable.Columns
            Dim DCEdt As ComponentModel.Design.DirectCollectionEditor = New ComponentModel.Design.IndexCollectionEditor(_DataTable.TableName, "Table """ & _DataTable.TableName & """ indices editor")
            DCEdt.CanReorder = False
            Dim dic As Evvono.Collections.DataIndexCollection = CType(DCEdt.EditValue(_Indices), Evvono.Collections.DataIndexCollection)
            If dic Is _Indices Then Exit Sub
            _Indices = dic
            ' A Static local in an instance method is kept per Editor instance, so the warning
            ' appears at most once for each open table.
            Static WarningsDisplayed As Boolean = False
            Dim dbi As DataIndex
            For Each dbi In _Indices
                If dbi.Unique Then
                    If Not WarningsDisplayed Then
                        MessageBox.Show("Warning: This database editor cannot automatically enforce Unique constraints on the data." & vbCrLf & _
                        "It's up to you to ensure that data is unique for each unique index you set. If you try to save the database with duplicate entries for a unique index, you'll receive an error message ('Duplicate entry in unique index column').", _
                        "Warning: Limitation of the editor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    ' The loop stops at the first unique index; one unique index is enough to show
                    ' or skip the warning.
                    WarningsDisplayed = True
                    Exit For
                End If
            Next
            _Saved = False
        End Sub

        ''' <summary>
        ''' Asks for a target file, with an overwrite prompt, and writes the whole table through
        ''' CSVConverter. Cancelling writes nothing.
        ''' </summary>
        Private Sub OnExportCSV(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim FD As New SaveFileDialog
            With FD
                .DefaultExt = "csv"
                .Filter = "Comma-Separated Values (*.csv)|*.csv"
                .RestoreDirectory = True
                .Title = "Export to CSV File"
            End With
            With FD
                .CreatePrompt = False
                .OverwritePrompt = True
                .ValidateNames = True
                If .ShowDialog() = DialogResult.Cancel Then Exit Sub
            End With
            CSVConverter.TableToCSV(_DataTable, FD.FileName)
        End Sub

        ''' <summary>
        ''' Asks for an existing file and loads it into the current table through CSVConverter.
        ''' Cancelling leaves the table untouched.
        ''' </summary>
        Private Sub OnImportCSV(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim FD As New OpenFileDialog
            FD.CheckFileExists = True
            With FD
                .DefaultExt = "csv"
                .Filter = "Comma-Separated Values (*.csv)|*.csv"
                .RestoreDirectory = True
                .Title = "Import from CSV File"
            End With
            With FD
                If .ShowDialog() = DialogResult.Cancel Then Exit Sub
            End With
            CSVConverter.CSVToTable(_DataTable, FD.FileName)
        End Sub

        ''' <summary>
        ''' Records the selection state, then announces it so the host re-queries IsCapableOf.
        ''' </summary>
        Private Sub _DataGrid_SelectionChanged(ByVal sender As Object, ByVal SomethingSelected As Boolean) Handles _DataGrid.SelectionChanged
            _SomethingSelected = SomethingSelected
            InvokeCapabilitiesChanged()
        End Sub

        Public Overrides Sub NotifyFocus(ByVal HaveFocus As Boolean)
            'Not implemented for editor
        End Sub

        ''' <summary>
        ''' Ctrl+Delete and Ctrl+Backspace set the current cell to DBNull. For example, with 5 rows
        ''' in the view, CurrentRowIndex 5 is the new-row line: nothing is changed, but the key is
        ''' still consumed. All other keys go to the base handling.
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If (keyData And Keys.Control) = Keys.Control Then
                If (keyData And Keys.KeyCode) = Keys.Delete Then
                    ' The grid shows the rows of the table's default view, in its sort order; the
                    ' new-row line past them has no cell to empty.
                    ' Returning True consumes the key so the grid does not also handle it.
                    If _DataGrid.CurrentRowIndex < _DataTable.DefaultView.Count Then _DataTable.DefaultView(_DataGrid.CurrentRowIndex).Row.Item(_DataGrid.CurrentCell.ColumnNumber) = DBNull.Value
                    Return True
                ElseIf (keyData And Keys.KeyCode) = Keys.Back Then
                    If _DataGrid.CurrentRowIndex < _DataTable.DefaultView.Count Then _DataTable.DefaultView(_DataGrid.CurrentRowIndex).Row.Item(_DataGrid.CurrentCell.ColumnNumber) = DBNull.Value
                    Return True
                End If
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Public Overrides ReadOnly Property AdditionalMenu() As Evvono.Windows.Forms.MenuCommand
            Get
                Return _TableMenu
            End Get
        End Property

    End Class

#End Region

    ''' <summary>
    ''' Exposes the database as a tree of table nodes and manages one Editor per open table title.
    ''' It also creates new tables and deletes existing ones.
    ''' </summary>
    Public Class Tool
        Inherits Interfaces.Tool
        Private _database As GAuthoring
        Private _DBFile As String
        ''' <summary>
        ''' Open editors keyed by table title; CreateEditor adds an entry and OnEditorClosed removes
        ''' it.
        ''' </summary>
        Private Editors As New Collections.NamedObjectCollection(True)

        Public Sub New()
            MyBase.New("Database Table")
        End Sub

        ''' <summary>
        ''' Constructs the editor, announces it to the host, registers it under its title, and
        ''' subscribes to its close event so the entry is removed when the editor closes.
        ''' </summary>
        Private Function CreateEditor(ByVal Title As String) As Editor
            Dim ed As New Editor(Me, _database, Title)
            InvokeNewEditorCreated(ed)
            Editors.Add(ed, ed.Title)
            AddHandler ed.HasBeenClosed, AddressOf OnEditorClosed
            Return ed
        End Function

        ''' <summary>
        ''' Reuses an open editor for the table if one exists. If activating it throws
        ''' MissingMemberException, the stale entry is dropped and a fresh editor is opened.
        ''' </summary>
        Private Sub OnNodeDoubleClick(ByVal TreeView As TreeView, ByVal node As Evvono.Windows.Forms.TreeNode, ByVal e As System.EventArgs)
            If Editors.Contains(node.Text) Then
                Try
                    InvokeEditorActivate(CType(Editors.Item(node.Text), IEditor))
                Catch ex As MissingMemberException
                    Editors.Remove(Editors.Item(node.Text))
                    CreateEditor(node.Text)
                End Try
            Else
                CreateEditor(node.Text)
            End If
        End Sub

        ''' <summary>
        ''' On Delete, after confirmation, closes any open editor for the table first, then deletes
        ''' the table from the database and removes its node.
        ''' </summary>
        Private Sub OnNodeKeyDown(ByVal TreeView As TreeView, ByVal node As Evvono.Windows.Forms.TreeNode, ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Perform deletion on [Del]
            If e.KeyCode = Keys.Delete Then
                If MessageBox.Show("Do you want to delete the table """ & node.Text & """?", "Delete table", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim Ed As Editor = CType(Editors.Item(node.Text), Editor)
                    ' Editors.Item returns Nothing when no editor is open for this table, so no
                    ' close is requested.
                    If Not Ed Is Nothing Then InvokeRequireEditorClose(Ed)
                    _database.DeleteTable(node.Text)
                    _RootNode.Nodes.Remove(node)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the database file name from the first DBFILE child with non-empty text, with the
        ''' element name matched case-insensitively, and defaults to "database.gdb". Then it opens
        ''' or creates that file and builds the tree.
        ''' </summary>
        Public Overrides Function Init(ByVal Basedir As String, ByVal XMLNode As System.Xml.XmlNode, ByVal ImageOffset As Integer) As Boolean
            _DBFile = "database.gdb"

            If Not XMLNode Is Nothing Then
                Dim Child As XmlNode
                For Each Child In XMLNode.ChildNodes
                    If Child.Name.ToUpper = "DBFILE" And Child.InnerText.Length > 0 Then
                        _DBFile = Child.InnerText : Exit For
                    End If
                Next
            End If

            ' Repeats until a database object exists: an existing file is opened, a missing file
            ' is created, and a failed open offers a retry. Answering No makes Init return False.
            Do While _database Is Nothing
                ' Basedir is joined by plain concatenation, so it needs a trailing separator; for
                ' example, "C:\proj\" becomes "C:\proj\database.gdb".
                If File.Exists(Basedir & _DBFile) Then
                    Try
                        _database = New GAuthoring(Basedir & _DBFile)
                    Catch
                        If MessageBox.Show("Error while loading database. Verify that it isn't open, locked or corrupted" & vbCrLf & "Try again?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Return False
                        Else
                            _database = Nothing
                        End If
                    End Try
                Else
                    _database = GAuthoring.Create(Basedir & _DBFile)
                End If
            Loop

            _ImageOffset = ImageOffset
            ' The root node uses image 1, while table nodes use the image at _ImageOffset.
            _RootNode = New Evvono.Windows.Forms.TreeNode(Me.ToolName, 1)

            Dim tablename As String
            ' Each table node gets the double-click and Delete-key handlers; PleaseRefresh repeats
            ' this wiring for tables added later.
            For Each tablename In _database.TableNames
                Dim dbNode As Evvono.Windows.Forms.TreeNode
                dbNode = New Evvono.Windows.Forms.TreeNode(tablename, _ImageOffset)
                AddHandler dbNode.DoubleClick, AddressOf OnNodeDoubleClick
                AddHandler dbNode.KeyDown, AddressOf OnNodeKeyDown
                _RootNode.Nodes.Add(dbNode)
            Next

            Return True

        End Function

        Public Overrides Function UnInit() As Boolean
            ' Calls the database's __dtor, drops the reference, then forces a collection.
            _database.__dtor()
            _database = Nothing
            GC.Collect()
        End Function

        Public Overrides ReadOnly Property NewItems() As Evvono.Windows.Forms.MenuCommand()
            Get
                ' Reads the image list from _RootNode.TreeView, so the root node must already be
                ' placed in a TreeView when this is read.
                Return New Evvono.Windows.Forms.MenuCommand() {New Evvono.Windows.Forms.MenuCommand(ToolName, "Create a new empty database table", 0, AddressOf Click_NewTable, _RootNode.TreeView.ImageList, _ImageOffset)}
            End Get
        End Property

        ''' <summary>
        ''' Lets editors report load progress through the tool's own event during their constructor.
        ''' </summary>
        Friend Sub OnLoadProgress(ByVal ProgressText As String, ByVal Progress As Single)
            InvokeLoadProgress(ProgressText, Progress)
        End Sub

        ''' <summary>
        ''' Keeps Editors limited to open editors, so a later double-click creates a new one.
        ''' </summary>
        Private Sub OnEditorClosed(ByVal edt As Evvono.Interfaces.IEditor)
            Editors.Remove(edt)
        End Sub

        ''' <summary>
        ''' Prompts for a table name until it passes every check or the user cancels. A name is
        ''' rejected if it starts with a digit, matches an open editor or an existing table, or is
        ''' longer than 31 characters. For example, "2Items" and a 32-letter name are refused, while
        ''' "Items2" passes.
        ''' </summary>
        Private Sub Click_NewTable(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim Valid As Boolean
            Dim tName As String
            Dim ExistingTables As ArrayList = New ArrayList(_database.TableNames)

' Reached again through GoTo after any failed check; all messages for one attempt are shown before
' re-prompting.
Tryagain:
            Valid = True
            With New Evvono.Windows.Forms.InputBox(Evvono.Windows.Forms.InputBox.AcceptedCharsFlag.AZaz)
                If .ShowDialog("Give a name to this new table. This name can't be modified afterwards.", _
                "New table", "NewTable", Nothing) <> DialogResult.OK Then Exit Sub
                tName = .Value
            End With
            If tName.Length > 0 AndAlso Char.IsDigit(tName.Chars(0)) Then
                Evvono.Windows.Forms.MessageBox.Show("The name can't begin with a digit", "Error in table name", Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, 0)
                Valid = False
            End If
            ' Editors covers tables opened for creation but not yet saved. ExistingTables is a
            ' snapshot taken once, before the first prompt, of names the database keeps in upper case.
            If Editors.Contains(tName) Or ExistingTables.Contains(tName.ToUpper) Then
                MessageBox.Show("A table already have this name. Please chose another name", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Valid = False
            End If
            If tName.Length > 31 Then
                MessageBox.Show("The table name is too long. Maximum length is 31 characters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Valid = False
            End If
            If Not Valid Then GoTo Tryagain
            ' An empty name passes every check but opens nothing. Otherwise the new table's editor
            ' starts with an empty DataTable, because the database has no such table yet, and its
            ' schema dialog opens at once.
            If tName.Length > 0 Then CreateEditor(tName).EditSchema()
        End Sub

        Public Overrides ReadOnly Property ToolNode() As Evvono.Windows.Forms.TreeNode
            Get
                Return _RootNode
            End Get
        End Property

        ''' <summary>
        ''' Adds nodes for database tables missing from the tree, wiring the same handlers as Init;
        ''' existing nodes are never removed here.
        ''' </summary>
        Protected Overrides Sub PleaseRefresh(ByVal edt As IEditor)
            Dim tName As String
            For Each tName In _database.TableNames
                If Not _RootNode.Contains(tName) Then
                    Dim dbNode As Evvono.Windows.Forms.TreeNode
                    dbNode = New Evvono.Windows.Forms.TreeNode(tName, _ImageOffset)
                    AddHandler dbNode.DoubleClick, AddressOf OnNodeDoubleClick
                    AddHandler dbNode.KeyDown, AddressOf OnNodeKeyDown
                    _RootNode.Nodes.Add(dbNode)
                End If
            Next
        End Sub

        Public Overrides Sub WriteXML(ByVal Writer As System.Xml.XmlWriter)
            ' Writes the element that Init reads back, since Init matches the name
            ' case-insensitively.
            Writer.WriteElementString("DBFile", _DBFile)
        End Sub
    End Class


End Namespace

Namespace Evvono.Windows.Forms

    ''' <summary>
    ''' A grid that rebuilds its single table style whenever its data source changes, choosing a
    ''' column style type per column's data type.
    ''' </summary>
    Class DBToolDataGrid
        Inherits DataGrid

        Protected Overrides Sub OnDataSourceChanged(ByVal e As System.EventArgs)

            'This is the modified version of DataGrid.OnDataSourceChanged() so that it sets
            'specific DataGridColumnStyles for each column of the current DataTable

            If Me.BindingContext Is Nothing Then
                ' Either early exit also skips the base handler.
                Exit Sub
            End If

            If Not TypeOf Me.DataSource Is DataTable Then
                Exit Sub
            End If

            Dim dtg As New DataGridTableStyle()
            ' The style is mapped by table name, so it applies to the bound DataTable.
            dtg.MappingName = CType(Me.DataSource, DataTable).TableName

            Dim Properties As System.ComponentModel.PropertyDescriptorCollection = Me.BindingContext.Item(Me.DataSource).GetItemProperties

            Dim DC As DataColumn, dgc As DataGridColumnStyle
            For Each DC In CType(Me.DataSource, DataTable).Columns
                ' Char() columns get a fixed-length text column whose length comes from the
                ' column's "Length" extended property. UInteger columns get a string-table entry
                ' column. All other types use a plain text box column.
                If DC.DataType Is GetType(Char()) Then
                    dgc = New DataGridFixedTextBoxColumn(CInt(DC.ExtendedProperties("Length")))
                ElseIf DC.DataType Is GetType(UInteger) Then
                    dgc = New DataGridStringTableEntryTextBoxColumn()
                Else
                    dgc = New DataGridTextBoxColumn()
                End If
                dgc.MappingName = DC.ColumnName
                dgc.HeaderText = DC.ColumnName
                ' Every column starts at the same 60-pixel width.
                dgc.Width = 60

                dtg.GridColumnStyles.Add(dgc)
            Next
            ' Clearing first leaves exactly one table style, so GridColumnStyles(0) in Editor's
            ' save path refers to this one.
            Me.TableStyles.Clear()
            Me.TableStyles.Add(dtg)

            ' The base handler runs only after the new style is in place, so the rebinding uses
            ' it.
            MyBase.OnDataSourceChanged(e)
        End Sub
    End Class

End Namespace
