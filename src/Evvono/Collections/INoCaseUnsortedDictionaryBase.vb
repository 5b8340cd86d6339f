' Abstract base for dictionaries whose string keys match in any case. Each key is lowered with
' ToLower before it is stored, looked up or removed, so Names returns the lowered forms rather
' than the spellings given to Add.
Namespace Collections
Public MustInherit Class INoCaseUnsortedDictionaryBase
    Inherits DictionaryBase

    Protected Overridable Function Add(ByVal Key As String, ByVal [Object] As Object) As Boolean
        ' A key already present in any casing, such as "name" after "NAME", makes Add return False
        ' instead of letting the Hashtable throw.
        If Contains(Key) = True Then Return False
        Dictionary.Add(Key.ToLower, [Object])
        Return True
    End Function

    Protected Overridable Sub Remove(ByVal Key As String)
        Dictionary.Remove(Key.ToLower)
    End Sub

    Protected Overridable Function Contains(ByVal Key As String) As Boolean
        If Key Is Nothing Then Return False
        Return Dictionary.Contains(Key.ToLower)
    End Function

    Protected Overridable ReadOnly Property Names() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property

    Default Protected Overridable Property Item(ByVal Key As String) As Object
        Get
            Return Dictionary.Item(Key.ToLower)
        End Get
        Set(ByVal Value As Object)
            Dictionary.Item(Key.ToLower) = Value
        End Set
    End Property
End Class
End Namespace
