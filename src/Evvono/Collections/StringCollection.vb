' Typed string list over CollectionBase whose members are all Overridable. The array constructor
' adds through Me.Add, so an override such as the uppercasing one also sees those strings.
Namespace Collections
Public Class StringCollection
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal c As String())
        Dim s As String

        For Each s In c
            Me.Add(s)
        Next
    End Sub

    Public Overridable Sub Add(ByVal s As String)
        List.Add(s)
    End Sub

    Public Overridable Function Contains(ByVal s As String) As Boolean
        Return List.Contains(s)
    End Function

    Public Overridable Sub Remove(ByVal s As String)
        ' Removes only the first exact, case-sensitive match; CollectionBase throws
        ' ArgumentException if none matches.
        List.Remove(s)
    End Sub

    Default Public Overridable Property Item(ByVal i As Integer) As String
        Get
            Return CType(List.Item(i), String)
        End Get
        Set(ByVal Value As String)
            List.Item(i) = Value
        End Set
    End Property

    Public Overridable Function IndexOf(ByVal s As String) As Integer
        Return List.IndexOf(s)
    End Function

End Class
End Namespace
