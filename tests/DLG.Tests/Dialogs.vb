Imports System.IO
Imports System.Reflection
Imports DLG
Imports Evvono.ComponentModel.BaseTypes

''' <summary>
''' A MOD folder of the test's own, with the String Table and Dialog Resource tools started on it
''' as the program starts them, and the dialog editor used as the program uses it.
''' </summary>
Public Class Dialogs

    Public ReadOnly Folder As String
    Public ReadOnly Tool As DLG.Tool
    Public ReadOnly Tree As New TreeView With {.ImageList = New ImageList}
    Public ReadOnly Window As New Form With {.Size = New Size(1000, 800)}
    ''' <summary>
    ''' The editors the tool asked to close.
    ''' </summary>
    Public ReadOnly Closed As New List(Of Evvono.Interfaces.IEditor)

    ''' <summary>
    ''' Starts the tools on a new MOD folder, or on folder when given (written as the program passes
    ''' it: ending with "\").
    ''' </summary>
    Public Sub New(Optional ByVal folder As String = Nothing)
        If folder Is Nothing Then folder = UI.NewFolder()
        Me.Folder = folder
        Dim strings As New STR.Tool
        Assert.True(strings.Init(folder, Nothing, 16))
        ' A language of the string table, as the String Table editor adds it.
        CType(STR.Tool.ListSource, STR.StringTable).AddLanguage("English")
        Tool = New DLG.Tool
        Tool.UnInit()
        Assert.True(Tool.Init(folder, Nothing, 15))
        Tree.Nodes.Add(Tool.ToolNode)
        For Each bar As Control In Tool.Toolbars
            bar.Dock = DockStyle.Left
            Window.Controls.Add(bar)
        Next
        AddHandler Tool.NewEditorCreated, Sub(t, e) Show(CType(e, Editor))
        AddHandler Tool.RequireEditorClose, Sub(t, e) Closed.Add(e)
        Window.Show()
        UI.Pump()
    End Sub

    Public ReadOnly Property File() As String
        Get
            Return Path.Combine(Folder.TrimEnd("\"c), "dialogs.gml")
        End Get
    End Property

    Public Property Editor As Editor

    Private Sub Show(ByVal edt As Editor)
        If Editor IsNot Nothing Then Window.Controls.Remove(Editor)
        Editor = edt
        edt.Dock = DockStyle.Fill
        Window.Controls.Add(edt)
        edt.BringToFront()
        UI.Pump()
    End Sub

    ''' <summary>
    ''' File > New > Dialog Resource.
    ''' </summary>
    Public Function NewDialog() As Editor
        UI.Click(Tool.NewItems(0))
        Return Editor
    End Function

    Public ReadOnly Property Grid() As PropertyGrid
        Get
            Return CType(Tool.Toolbars(1), DEPropertyGrid).Grid
        End Get
    End Property

    ''' <summary>
    ''' The rows of the Properties window by category, as it shows them now.
    ''' </summary>
    Public Function Rows() As IEnumerable(Of GridItem)
        ' Refresh rebuilds the rows; the selected row the editor keeps may belong to the previous
        ' object's rows.
        Grid.Refresh()
        Dim root As GridItem = Grid.SelectedGridItem
        Do While root.Parent IsNot Nothing
            root = root.Parent
        Loop
        Return root.GridItems.Cast(Of GridItem)()
    End Function

    Public Function Row(ByVal label As String) As GridItem
        Return Rows().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).First(Function(r) r.Label = label)
    End Function

    ''' <summary>
    ''' Enters text in the row as the grid's edit box hands it over (Mono's internal GridEntry).
    ''' </summary>
    Public Sub Type(ByVal label As String, ByVal text As String)
        Dim r As GridItem = Row(label)
        r.GetType().GetMethod("SetValue", New Type() {GetType(Object), GetType(String).MakeByRefType()}).Invoke(r, New Object() {text, Nothing})
        UI.Pump()
    End Sub

    ''' <summary>
    ''' Opens the row's drop-down editor, where choose acts as the user does.
    ''' </summary>
    Public Sub DropDown(ByVal label As String, ByVal choose As Action(Of Control))
        Dim r As GridItem = Row(label)
        r.GetType().GetMethod("EditValue", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, New Type() {GetType(Design.IWindowsFormsEditorService)}, Nothing) _
            .Invoke(r, New Object() {New EditorService With {.Choose = choose}})
        UI.Pump()
    End Sub

    Private Class EditorService
        Implements Design.IWindowsFormsEditorService
        Public Choose As Action(Of Control)
        Public Sub CloseDropDown() Implements Design.IWindowsFormsEditorService.CloseDropDown
        End Sub
        Public Sub DropDownControl(ByVal control As Control) Implements Design.IWindowsFormsEditorService.DropDownControl
            Choose(control)
        End Sub
        Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements Design.IWindowsFormsEditorService.ShowDialog
            Return DialogResult.Cancel
        End Function
    End Class

    ''' <summary>
    ''' Picks item in the menu of the Dialogs toolbar's button of type, and gives the object made.
    ''' </summary>
    Public Function Add(ByVal type As eBaseTypes, Optional ByVal item As String = Nothing) As DLG.Base.Object
        If item Is Nothing Then item = DefaultTypeStr(type)
        Dim bar As DEToolbar = CType(Tool.Toolbars(0), DEToolbar)
        Dim menuItem As Object = Activator.CreateInstance(GetType(DEToolbar).GetNestedType("tbMenuItem", BindingFlags.NonPublic), _
            New Object() {item, type, New EventHandler(AddressOf Ignore)})
        GetType(DEToolbar).GetMethod("MnuEventHandler", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, New Object() {menuItem, EventArgs.Empty})
        UI.Pump()
        Return Editor.Items.Last()
    End Function

    Private Sub Ignore(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' The Workspace leaf of the dialog named name.
    ''' </summary>
    Public Function Node(ByVal name As String) As Evvono.Windows.Forms.TreeNode
        For Each group As TreeNode In Tool.ToolNode.Nodes
            For Each leaf As Evvono.Windows.Forms.TreeNode In group.Nodes
                If leaf.Text = name Then Return leaf
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Double-clicks the dialog's Workspace leaf.
    ''' </summary>
    Public Function Open(ByVal name As String) As Editor
        Node(name).InvokeDoubleClick(Tree, EventArgs.Empty)
        Return Editor
    End Function

    Public Sub Save()
        Editor.DoAction(Evvono.Interfaces.Tool.Action.Save)
    End Sub

    ''' <summary>
    ''' Ends the tools and closes the window, as closing the MOD does.
    ''' </summary>
    Public Sub Close()
        Evvono.Windows.Forms.ResizeHandles.DeselectAll()
        Tool.UnInit()
        ' The toolbars are the tool's shared ones, which the next MOD shows again.
        For Each bar As Control In Tool.Toolbars
            Window.Controls.Remove(bar)
        Next
        Window.Close()
        Window.Dispose()
    End Sub

End Class
