''' <summary>
''' A MOD folder of the test's own, and the String Table tool started on it as the program does.
''' </summary>
Public Module [Mod]

    Public Function StartTool(ByVal Basedir As String, Optional ByVal ToolNode As System.Xml.XmlNode = Nothing) As Tool
        Dim t As New Tool
        Assert.True(t.Init(Basedir, ToolNode, 16))
        Return t
    End Function

    ''' <summary>
    ''' The string table of the tool started last.
    ''' </summary>
    Public Function Table() As StringTable
        Return CType(Tool.ListSource, StringTable)
    End Function

    ''' <summary>
    ''' Double-clicks the tool's Workspace node and shows the editor it hands out in a window.
    ''' </summary>
    Public Function OpenEditor(ByVal t As Tool) As Editor
        Return CType(UI.ShowEditor(t, Sub() t.ToolNode.InvokeDoubleClick(Nothing, EventArgs.Empty)), Editor)
    End Function

    Public Sub ShowTab(ByVal edt As Editor, ByVal name As String)
        UI.Find(Of TabControl)(edt, "_MainTab").SelectedTab = UI.Find(Of TabPage)(edt, name)
        UI.Pump()
    End Sub

End Module
