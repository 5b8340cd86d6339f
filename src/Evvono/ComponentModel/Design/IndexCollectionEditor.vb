' Edits the list of DataIndex objects for one table, naming each new index after the table with a
' number no existing entry uses.
Namespace ComponentModel.Design
    Public Class IndexCollectionEditor

        Inherits DirectCollectionEditor

        Private _tableName As String

        Sub New(ByVal TableName As String, Optional ByVal Title As String = Nothing)
            MyBase.New(GetType(Evvono.Data.DataIndex), Title)
            _tableName = TableName
        End Sub

        Public Overrides Function NewItem() As Object
            Dim prefix As String = _tableName + "_"
            Dim n As Integer = List.Count
            Dim ok As Boolean
            ' Starts at the list count and bumps n past each taken name, rescanning from the
            ' start; with T_0 and T_2 present, n goes 2, then 3, giving T_3.
            Do
                ok = True
                For Each idx As Evvono.Data.DataIndex In List()
                    If idx.Name = prefix + n.ToString Then
                        ok = False
                        n += 1
                        Exit For
                    End If
                Next
            Loop Until ok
            Return New Evvono.Data.DataIndex(prefix + n.ToString)
        End Function

    End Class
End Namespace
