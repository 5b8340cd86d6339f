' Shows a modal prompt with one text box and filters what can be typed into it. InputBox owns a
' single InputBoxForm that serves every ShowDialog call: it copies title, prompt and default text
' in, and Value reads the box text back after the dialog closes. The AcceptedChars choice is held
' on the form and applied on each key press, where a rejected character is marked handled so it
' never reaches the box.
Imports System.Windows.Forms
Namespace Windows.Forms

#Region "Helper Class"
    Friend Class InputBoxForm

        Private Sub TxtValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtValue.KeyPress
            Dim IsUnderScore As Boolean = e.KeyChar = "_"c
            ' Each Case matches one exact enum value, so a combination not listed here applies no
            ' filter.
            Select Case Me.AcceptedChars
                Case InputBox.AcceptedCharsFlag.All
                Case InputBox.AcceptedCharsFlag.Alpha
                    If Char.IsLetter(e.KeyChar) = False Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.AlphaNumeric
                    If Char.IsLetterOrDigit(e.KeyChar) = False Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.AlphaNumericUnderscore
                    If Char.IsLetterOrDigit(e.KeyChar) = False And IsUnderScore = False Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.AlphaNumericUnderscoreSpace
                    If Char.IsLetterOrDigit(e.KeyChar) = False And IsUnderScore = False And Char.IsWhiteSpace(e.KeyChar) = False Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.Hex
                    ' Letters above 'F' are rejected, which includes every lowercase letter, so of
                    ' the letters only uppercase A to F pass.
                    If Char.IsLetterOrDigit(e.KeyChar) = False Or (Char.IsLetter(e.KeyChar) And e.KeyChar > "F"c) Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.Numeric
                    If Char.IsDigit(e.KeyChar) = False Then e.Handled = True
                Case InputBox.AcceptedCharsFlag.AZaz
                    ' ASCII letters, digits and the underscore: the characters of an identifier.
                    If (e.KeyChar > "z"c Or Char.IsLetterOrDigit(e.KeyChar) = False) And IsUnderScore = False Then e.Handled = True
                ' All And Not Path is -1 And Not &H100, that is -257; Select Case tests equality,
                ' so only exactly that value picks this branch. The doubled quote in the string is
                ' a single quote character.
                Case InputBox.AcceptedCharsFlag.All And Not InputBox.AcceptedCharsFlag.Path
                    If "\/:*?""<>|".IndexOf(e.KeyChar) >= 0 Then e.Handled = True
            End Select
            ' Control characters such as Backspace always pass, whatever branch above rejected
            ' them.
            If (Char.IsControl(e.KeyChar)) Then
                e.Handled = False
            End If
        End Sub

        ''' <summary>
        ''' Defaults to All, which the Select leaves unfiltered.
        ''' </summary>
        Friend AcceptedChars As InputBox.AcceptedCharsFlag = InputBox.AcceptedCharsFlag.All

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

    End Class
#End Region

Public Class InputBox

    ''' <summary>
    ''' One form serves every call: AcceptedChars stays between calls, while ShowDialog sets title,
    ''' prompt and text anew each time.
    ''' </summary>
    Private MyInputBox As New InputBoxForm

    ''' <summary>
    ''' All And Not Path takes any character that a file or folder name may hold.
    ''' </summary>
    Enum AcceptedCharsFlag
        ''' <summary>
        ''' Hex through AZaz count up from 1 to 7 and are not bit flags; Path alone sits apart at
        ''' &amp;H100, to be masked out of All.
        ''' </summary>
        All = -1
        Hex = 1
        Alpha
        Numeric
        AlphaNumeric
        AlphaNumericUnderscore
        AlphaNumericUnderscoreSpace
        AZaz
        Path = &H100
    End Enum

    Public Function ShowDialog(ByVal Prompt As String, ByVal Title As String, ByVal DefaultValue As String, Optional ByVal Owner As IWin32Window = Nothing) As DialogResult
        MyInputBox.Text = Title
        MyInputBox.Prompt.Text = Prompt
        MyInputBox.TxtValue.Text = DefaultValue
        ' Owner may be Nothing; the returned result tells the caller whether to read Value.
        Return MyInputBox.ShowDialog(Owner)
    End Function

    Public Property Value() As String
        Get
            Value = MyInputBox.TxtValue.Text
        End Get
        Set(ByVal Value As String)
            MyInputBox.TxtValue.Text = Value
        End Set
    End Property

    Public Property AcceptedChars() As AcceptedCharsFlag
        Get
            Return MyInputBox.AcceptedChars
        End Get
        Set(ByVal Value As AcceptedCharsFlag)
            MyInputBox.AcceptedChars = Value
        End Set
    End Property

    Sub New(Optional ByVal AcceptedChars As AcceptedCharsFlag = AcceptedCharsFlag.All)
        Me.AcceptedChars = AcceptedChars
    End Sub

End Class
End Namespace
