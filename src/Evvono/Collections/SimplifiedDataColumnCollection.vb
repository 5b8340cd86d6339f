' Holds one Evvono.Data.SimplifiedDataColumn wrapper for each column of a DataColumnCollection, in
' column order.
Namespace Collections
Public Class SimplifiedDataColumnCollection
    Inherits CollectionBase

    Public Sub New(ByVal DataColumns As System.Data.DataColumnCollection)
        Dim Col As System.Data.DataColumn

        For Each Col In DataColumns
            ' The flag is True only when the column's table has at least one row at the moment the
            ' collection is built.
            List.Add(New Evvono.Data.SimplifiedDataColumn(Col, (Col.Table.Rows.Count > 0)))
        Next
    End Sub

    Public Sub New()
    End Sub

    Default Public Property Item(ByVal index As Integer) As Evvono.Data.SimplifiedDataColumn
        Get
            Return CType(List.Item(index), Evvono.Data.SimplifiedDataColumn)
        End Get
        Set(ByVal Value As Evvono.Data.SimplifiedDataColumn)
            List.Item(index) = Value
        End Set
    End Property

    Public Function Contains(ByVal DataColumn As System.Data.DataColumn) As Boolean
        Dim s As Evvono.Data.SimplifiedDataColumn

        ' Compares each wrapper's RealColumn by reference; if nothing matches, the loop ends and
        ' the function returns its default, False.
        For Each s In List
            If s.RealColumn Is DataColumn Then Return True
        Next
    End Function
End Class
End Namespace
