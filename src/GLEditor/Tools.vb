''' <summary>
''' The tool registry: one instance of each tool, in the order the tools are initialised, shown in
''' the Workspace and written to the MOD file. The String Table and the Images come first, because
''' the Database and Dialog tools read strings and images during their Init.
''' </summary>
Friend Class Tools

    Public Shared ReadOnly Tools As New Specialized.ListDictionary

    Shared Sub New()
        For Each tool As Evvono.Interfaces.Tool In New Evvono.Interfaces.Tool() {New STR.Tool, New IMG.Tool, New DB.Tool, New DLG.Tool}
            Tools.Add(tool.ToolName, tool)
        Next
    End Sub

End Class
