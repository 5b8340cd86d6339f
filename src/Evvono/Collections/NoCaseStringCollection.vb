' Case-insensitive string list: every added or assigned string is stored in upper case, and
' Contains, IndexOf and Remove uppercase their argument, so "abc" matches "ABC".
Option Strict On
Namespace Collections
Public Class NoCaseStringCollection
    Inherits StringCollection

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal c As String())
        ' The base constructor adds through the overridden Add, so the array's strings are
        ' uppercased as well.
        MyBase.New(c)
    End Sub

    Public Overrides Sub Add(ByVal s As String)
        MyBase.Add(s.ToUpper)
    End Sub

    Default Public Overrides Property Item(ByVal i As Integer) As String
        Get
            ' Returns the stored uppercase form, not the casing that was added.
            Return MyBase.Item(i)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(i) = Value.ToUpper
        End Set
    End Property

    Public Overrides Function Contains(ByVal s As String) As Boolean
        Return MyBase.Contains(s.ToUpper)
    End Function

    Public Overrides Sub Remove(ByVal s As String)
        MyBase.Remove(s.ToUpper)
    End Sub

    Public Overrides Function IndexOf(ByVal s As String) As Integer
        Return MyBase.IndexOf(s.ToUpper)
    End Function

End Class
End Namespace
