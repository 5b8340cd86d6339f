' Maps Integer keys to String values in the Hashtable inside DictionaryBase, casting each value
' back to String on read.
Namespace Collections
Public Class IntegerKeyedStringCollection
    Inherits DictionaryBase

    Public Sub Add(ByVal Key As Integer, ByVal Value As String)
        ' Add throws ArgumentException on a key already present, while assigning through Item
        ' replaces the value.
        MyBase.Dictionary.Add(Key, Value)
    End Sub

    Public Sub Remove(ByVal Key As Integer)
        MyBase.Dictionary.Remove(Key)
    End Sub

    Public Function Contains(ByVal Key As Integer) As Boolean
        Return MyBase.Dictionary.Contains(Key)
    End Function

    Public ReadOnly Property Keys() As System.Collections.ICollection
        Get
            Return MyBase.Dictionary.Keys
        End Get
    End Property

    Default Public Property Item(ByVal Key As Integer) As String
        Get
            ' A missing key reads back as Nothing rather than throwing.
            Return CType(MyBase.Dictionary.Item(Key), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Dictionary.Item(Key) = Value
        End Set
    End Property

    Public ReadOnly Property Values() As System.Collections.ICollection
        Get
            Return MyBase.Dictionary.Values
        End Get
    End Property
End Class
End Namespace
