' Case-insensitive map from string names to IntegerKeyedStringCollection instances, lowering each
' key with ToLower before the Hashtable inside DictionaryBase sees it. The one-argument Add
' creates and registers an empty collection, then returns it so the caller can fill it in place.
Namespace Collections
Public Class StringCollectionDictionary
    Inherits System.Collections.DictionaryBase

    Public Sub Add(ByVal Key As String, ByVal Col As IntegerKeyedStringCollection)
        MyBase.Dictionary.Add(Key.ToLower, Col)
    End Sub

    Public Function Add(ByVal Key As String) As IntegerKeyedStringCollection
        Dim Col As IntegerKeyedStringCollection

        Col = New IntegerKeyedStringCollection
        ' Throws ArgumentException if the lowered key already exists, so "Sheet" fails after
        ' "sheet".
        MyBase.Dictionary.Add(Key.ToLower, Col)
        Return Col
    End Function

    Public Sub Remove(ByVal Key As String)
        MyBase.Dictionary.Remove(Key.ToLower)
    End Sub

    Public ReadOnly Property Keys() As System.Collections.ICollection
        Get
            ' The keys come back lowered.
            Return MyBase.Dictionary.Keys
        End Get
    End Property

    Public Function Contains(ByVal Key As String) As Boolean
        Return MyBase.Dictionary.Contains(Key.ToLower)
    End Function

    Default Public Property Item(ByVal Key As String) As IntegerKeyedStringCollection
        Get
            ' A missing key yields Nothing.
            Item = CType(MyBase.Dictionary.Item(Key.ToLower), IntegerKeyedStringCollection)
        End Get
        Set(ByVal Value As IntegerKeyedStringCollection)
            MyBase.Dictionary.Item(Key.ToLower) = Value
        End Set
    End Property
End Class
End Namespace
