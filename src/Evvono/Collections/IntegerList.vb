' Typed list of Integers over the ArrayList inside CollectionBase; values are boxed on the way in
' and unboxed with CType on the way out.
Namespace Collections
Public Class IntegerList
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Add(ByVal i As Integer) As Integer
        Return List.Add(i)
    End Function

    Public Sub Remove(ByVal i As Integer)
        ' Removes only the first equal element; CollectionBase throws ArgumentException when none
        ' matches.
        List.Remove(i)
    End Sub

    Public Function Contains(ByVal i As Integer) As Boolean
        Return List.Contains(i)
    End Function

    Public Function IndexOf(ByVal i As Integer) As Integer
        Return List.IndexOf(i)
    End Function

    ''' <summary>
    ''' Here i is a position, not a value.
    ''' </summary>
    Default Public Property Item(ByVal i As Integer) As Integer
        Get
            Return CType(List.Item(i), Integer)
        End Get
        Set(ByVal Value As Integer)
            List.Item(i) = Value
        End Set
    End Property
End Class
End Namespace
