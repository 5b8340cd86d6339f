Namespace Win32.Shell.AutoComplete
''' <summary>
''' Stand-in for the shell's autocompletion object, which is COM and absent here: the edit control is
''' taken as the TextBox it is, and its own AutoComplete suggests the strings of the list source,
''' read again each time the box gets the focus. The handler on the box keeps this object alive as
''' long as the box.
''' </summary>
Public Class ShellAutoComplete

    Private _TextBox As System.Windows.Forms.TextBox
    Private _Source As System.Runtime.InteropServices.UCOMIEnumString
    Private _Mode As System.Windows.Forms.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
    Private _Enabled As Boolean

    Public Sub New(ByVal hwndEdit As IntPtr, ByVal Source As System.Runtime.InteropServices.UCOMIEnumString, ByVal Options As AutoCompleteOptions)
        _TextBox = CType(System.Windows.Forms.Control.FromHandle(hwndEdit), System.Windows.Forms.TextBox)
        _Source = Source
        Select Case Options And (AutoCompleteOptions.AutoSuggest Or AutoCompleteOptions.AutoAppend)
            Case AutoCompleteOptions.AutoSuggest
                _Mode = System.Windows.Forms.AutoCompleteMode.Suggest
            Case AutoCompleteOptions.AutoAppend
                _Mode = System.Windows.Forms.AutoCompleteMode.Append
            Case AutoCompleteOptions.AutoSuggest Or AutoCompleteOptions.AutoAppend
                _Mode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        End Select
        _TextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        AddHandler _TextBox.GotFocus, AddressOf OnGotFocus
        OnGotFocus(_TextBox, EventArgs.Empty)
        Enabled = True
    End Sub

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
            If Value Then _TextBox.AutoCompleteMode = _Mode Else _TextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
        End Set
    End Property

    Private Sub OnGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim Strings(99) As String
        Dim Fetched As Integer
        Dim List As New System.Windows.Forms.AutoCompleteStringCollection

        _Source.Reset()
        Do
            _Source.Next(Strings.Length, Strings, Fetched)
            For i As Integer = 0 To Fetched - 1
                List.Add(Strings(i))
            Next
        Loop While Fetched = Strings.Length
        _TextBox.AutoCompleteCustomSource = List
    End Sub

End Class
End Namespace
