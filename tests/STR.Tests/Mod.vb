Imports System.IO

''' <summary>
''' A MOD folder of the test's own, and the String Table tool started on it as the program does.
''' </summary>
Public Module [Mod]

    ''' <summary>
    ''' A new empty MOD folder, written as the program passes it to the tools: ending with "\".
    ''' </summary>
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "str-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir & "\"
    End Function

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

    ''' <summary>
    ''' Closes the editor's window as the program closes its tab, keeping the editor.
    ''' </summary>
    Public Sub CloseEditor(ByVal edt As Editor)
        Dim f As Form = edt.FindForm()
        edt.NotifyClosed()
        f.Controls.Remove(edt)
        f.Dispose()
    End Sub

    Public Sub ShowTab(ByVal edt As Editor, ByVal name As String)
        UI.Find(Of TabControl)(edt, "_MainTab").SelectedTab = UI.Find(Of TabPage)(edt, name)
        UI.Pump()
    End Sub

End Module
