Namespace Collections
''' <summary>
''' Objects and names sit in parallel lists, where index i of List pairs with index i of _names.
''' Every removal must touch both at the same position.
''' </summary>
Public Class NamedObjectCollection
    Inherits CollectionBase

    Private _names As StringCollection
    Private _nocase As Boolean


    ''' <summary>
    ''' With NoCase, names are stored uppercased, so lookups by name ignore case.
    ''' </summary>
    Public Sub New(Optional ByVal NoCase As Boolean = True)
        If NoCase Then
            _names = New NoCaseStringCollection
        Else
            _names = New StringCollection
        End If
    End Sub

    ''' <summary>Add(obj, Name) adds an obj to this collection, and associates a name with it</summary>
    ''' <param name="obj">The object to add to the collection</param>
    ''' <param name="Name">The key that will be used to identify this object</param>
    Public Sub Add(ByVal obj As Object, ByVal Name As String)
        'don't bother checking if name exists because it could be case sensitive
        List.Add(obj)
        _names.Add(Name)
    End Sub

    Public Sub Remove(ByVal obj As Object)
        Dim i As Integer

        ' Removes the first entry equal to obj, together with its name.
        i = List.IndexOf(obj)
        If i >= 0 Then
            InnerList.RemoveAt(i)
            _names.RemoveAt(i)
        End If
    End Sub

    Public Sub Remove(ByVal Name As String)
        Dim i As Integer

        ' With duplicate names, only the first match is removed.
        i = _names.IndexOf(Name)
        If i >= 0 Then
            InnerList.RemoveAt(i)
            _names.RemoveAt(i)
        End If
    End Sub

    ''' <summary>
    ''' The inherited RemoveAt and Clear change the objects only; the names follow them here.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        _names.RemoveAt(index)
    End Sub

    Protected Overrides Sub OnClearComplete()
        _names.Clear()
    End Sub

    Public Function Contains(ByVal Name As String) As Boolean
        Return _names.IndexOf(Name) >= 0
    End Function

    Public Function Item(ByVal Name As String) As Object
        Dim i As Integer

        i = _names.IndexOf(Name)
        ' Returns Nothing when the name is absent.
        If i >= 0 Then Return List.Item(i)
    End Function

End Class
End Namespace
