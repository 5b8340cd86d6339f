Imports System.Reflection
Imports System.Xml

''' <summary>
''' A MOD folder of the test's own with a table in its database, the String Table and Database Table
''' tools started on it as the program does, and the editors they hand out shown in a window.
''' </summary>
Public Module [Mod]

    ''' <summary>
    ''' ITEMS: CODE CHAR(4) NOT NULL, ID, NAME VARCHAR(20), PRICE and a string-table entry TEXTID.
    ''' </summary>
    Public Function Items() As DataTable
        Dim t As New DataTable("ITEMS")
        t.Columns.Add("CODE", GetType(Char())).ExtendedProperties("Length") = 4
        t.Columns("CODE").AllowDBNull = False
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("NAME", GetType(String)).MaxLength = 20
        t.Columns.Add("PRICE", GetType(Decimal))
        t.Columns.Add("TEXTID", GetType(UInteger))
        t.Rows.Add("SWRD".ToCharArray(), 1, "Sword", 12.75D, 42UI)
        t.Rows.Add("AXE ".ToCharArray(), 2, DBNull.Value, DBNull.Value, DBNull.Value)
        Return t
    End Function

    ''' <summary>
    ''' A new MOD folder whose database holds ITEMS.
    ''' </summary>
    Public Function ItemsMod() As String
        Dim dir As String = NewFolder()
        Dim db As GAuthoring = GAuthoring.Create(dir & "database.gdb")
        db.Save(Items(), New DataIndex() {})
        db.__dtor()
        Return dir
    End Function

    ''' <summary>
    ''' Starts the String Table tool, then the Database Table tool, on Basedir; DBTool is the TOOL
    ''' element the MOD file gives the latter.
    ''' </summary>
    Public Function StartTools(ByVal Basedir As String, Optional ByVal DBTool As String = "<TOOL/>") As DB.Tool
        ' What a failed test left open goes first.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
        Dim xml As New XmlDocument
        xml.LoadXml("<TOOL><DefaultLanguage>english</DefaultLanguage></TOOL>")
        Assert.True(New STR.Tool().Init(Basedir, xml.DocumentElement, 16))
        xml.LoadXml(DBTool)
        Dim t As New DB.Tool
        Assert.True(t.Init(Basedir, xml.DocumentElement, 14))
        Return t
    End Function

    Public Function Names(ByVal t As DB.Tool) As String()
        Return t.ToolNode.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
    End Function

    Public Function Node(ByVal t As DB.Tool, ByVal name As String) As Evvono.Windows.Forms.TreeNode
        Return t.ToolNode.Nodes.Cast(Of Evvono.Windows.Forms.TreeNode)().First(Function(n) n.Text = name)
    End Function

    ''' <summary>
    ''' Runs act, then shows in a window the editor the tool hands out meanwhile.
    ''' </summary>
    Public Function Capture(ByVal t As DB.Tool, ByVal act As Action) As DB.Editor
        Return CType(UI.ShowEditor(t, act), DB.Editor)
    End Function

    ''' <summary>
    ''' Double-clicks the table's Workspace node.
    ''' </summary>
    Public Function OpenTable(ByVal t As DB.Tool, ByVal name As String) As DB.Editor
        Return Capture(t, Sub() Node(t, name).InvokeDoubleClick(Nothing, EventArgs.Empty))
    End Function

    ''' <summary>
    ''' Closes the editor and the MOD, opens the MOD again and gives ITEMS as it comes back.
    ''' </summary>
    Public Function Reopened(ByVal Basedir As String, ByVal t As DB.Tool, ByVal edt As DB.Editor) As DataTable
        CloseEditor(edt)
        t.UnInit()
        Return TableOf(OpenTable(StartTools(Basedir), "ITEMS"))
    End Function

    Public Function GridOf(ByVal edt As DB.Editor) As DataGrid
        Return UI.Find(Of DataGrid)(edt, "_DataGrid")
    End Function

    Public Function TableOf(ByVal edt As DB.Editor) As DataTable
        Return CType(GridOf(edt).DataSource, DataTable)
    End Function

    ''' <summary>
    ''' Types text in the name prompt and presses Ok.
    ''' </summary>
    Public Function Typed(ByVal text As String) As Action(Of Form)
        Return Sub(f)
                   UI.Find(Of TextBox)(f, "TxtValue").Text = text
                   UI.Find(Of Button)(f, "BtnOk").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' The item the collection editor's Add button gives.
    ''' </summary>
    Public Function Added(ByVal f As Form) As Object
        UI.Find(Of Button)(f, "BtnAdd").PerformClick()
        Return UI.Find(Of ListBox)(f, "MembersList").SelectedItem
    End Function

    ''' <summary>
    ''' Presses Ctrl and key in the editor.
    ''' </summary>
    Public Sub CtrlKey(ByVal edt As DB.Editor, ByVal key As Keys)
        GetType(DB.Editor).GetMethod("ProcessCmdKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(edt, New Object() {New Message, Keys.Control Or key})
    End Sub

End Module
