' Implements the string-table tool: it formats and parses numbered string IDs, looks up or adds
' strings in the current language, and opens the table's editor when the tool's tree node is
' double-clicked. One shared Editor holds the string data. Init creates that editor, so the shared
' members that read it (GetID, String, BindAutoComplete, ListSource, StringTableChanged) need Init
' to have run first. UnInit saves the table to the base directory, and WriteXML stores the current
' language in the DefaultLanguage element that Init reads back.
Imports Evvono.Interfaces
Imports System.Runtime.InteropServices

Public Class Tool
    Inherits Evvono.Interfaces.Tool

    Enum IDFormat
        IDOnly
        BeginOfString
        EndOfString
    End Enum

    'This method defines the standard formats in XML for strings and IDs.
    Public Shared Function FormatID(ByVal ID As Integer, Optional ByVal Format As IDFormat = IDFormat.IDOnly) As String

        ' For ID 42, IDOnly gives "000042", BeginOfString gives "#000042: " and EndOfString gives
        ' " [#000042]". A Format outside these three cases falls through and returns Nothing.
        Select Case Format
            Case IDFormat.IDOnly
                Return ID.ToString("000000")
            Case IDFormat.BeginOfString
                Return "#" & FormatID(ID, IDFormat.IDOnly) & ": "
            Case IDFormat.EndOfString
                Return " [#" & FormatID(ID, IDFormat.IDOnly) & "]"
        End Select

    End Function

    'Accepts both formats
    Public Shared Function GetID(ByVal TheString As String) As Integer
        Dim TheObjectMatch As System.Text.RegularExpressions.Match
        Dim ID As Integer
        Dim TheText As String
        Dim TheStringTable As Evvono.Collections.IntegerKeyedStringCollection

        ' An empty string maps to ID 0, which the String property maps back to "".
        If (TheString = "") Then Return 0

        ' Anchored prefix form: "#000042: Hello" yields ID 42 and text "Hello". If the digits are
        ' empty, Val returns 0.
        TheObjectMatch = System.Text.RegularExpressions.Regex.Match(TheString, "^#(\d*)\: (.*)")
        If TheObjectMatch.Success And (TheObjectMatch.Groups.Count > 1) Then
            ' The string is in the #ID: String format

            ID = Val(TheObjectMatch.Groups.Item(1).Value)
            TheText = TheObjectMatch.Groups.Item(2).Value

        Else
            ' Unanchored suffix form. The greedy first group takes everything before the last "
            ' [#digits]", so "Hello [#000042]" yields text "Hello" and ID 42.
            TheObjectMatch = System.Text.RegularExpressions.Regex.Match(TheString, "(.*) \[#(\d*)\]")
            If TheObjectMatch.Success And (TheObjectMatch.Groups.Count > 1) Then
                ' The string is in the String [#ID] format

                ID = Val(TheObjectMatch.Groups.Item(2).Value)
                TheText = TheObjectMatch.Groups.Item(1).Value
            Else

                ' The string is raw, find the corresponding ID or create one
                TheStringTable = TheEditor._StringTableData.StringTable(TheEditor._StringTableData.CurrentLanguage)
                ' Linear scan over every ID, comparing exactly in the current language only. The
                ' loop reuses the ID variable, and the first match wins.
                For Each ID In TheEditor._StringTableData.IDs
                    If TheStringTable.Item(ID).Equals(TheString) Then Return ID
                Next
                'This string was not found, hence we have to add it to the table
                Dim NextID As Integer
                ' The unmatched raw string is stored under NextID, in the current language only.
                NextID = TheEditor._StringTableData.NextID
                TheEditor._StringTableData(NextID, TheEditor._StringTableData.CurrentLanguage) = TheString
                Return NextID
            End If

        End If

        ' The string was in XML mode with an ID, if the string matches, return the ID

        If TheEditor._StringTableData(ID, TheEditor._StringTableData.CurrentLanguage).Equals(TheText) Then

            Return ID

        Else 'If the string is different, should we change it in the table ?

            ' The typed text differs from the stored text. The user chooses whether to overwrite
            ' it, but the parsed ID is returned whichever answer is given.
            If Evvono.Windows.Forms.MessageBox.Show( _
            "Do you want to replace the string #" & FormatID(ID, IDFormat.IDOnly) & " by the one you typed ?", _
            "Replace string", _
            Evvono.Windows.Forms.MessageBoxButtons.YesNo, _
            System.Windows.Forms.MessageBoxIcon.Question, _
            Nothing, _
            0) = _
            Evvono.Windows.Forms.DialogResult.Yes Then
                ' change string
                TheEditor._StringTableData(ID, TheEditor._StringTableData.CurrentLanguage) = TheText
            End If
            Return ID
        End If

    End Function

    'Accepts only format #ID
    Public Shared ReadOnly Property [String](ByVal ID As Integer) As String
        Get
            ' ID 0 is reserved for the empty string and is never looked up.
            If ID = 0 Then Return "" ' Do not try to find strng ID 0, should be empty
            Return TheEditor._StringTableData(ID, TheEditor._StringTableData.CurrentLanguage)
        End Get
    End Property

    ''' <summary>
    ''' Attaches shell autocompletion to the given window handle, using the string table data as the
    ''' source of suggestions.
    ''' </summary>
    Public Shared Sub BindAutoComplete(ByVal Handle As IntPtr)
        Dim AutoCompletionBinding As New Evvono.Win32.Shell.AutoComplete.ShellAutoComplete( _
        Handle, _
        STR.Tool.TheEditor._StringTableData, _
        Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.SHACF_FILESYSTEM Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.SHACF_URLHISTORY Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.SHACF_USETAB Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.SHACF_FILESYS_ONLY)
    End Sub

    ''' <summary>
    ''' Gives callers the same string table data object as a UCOMIEnumString enumerator.
    ''' </summary>
    Public Shared ReadOnly Property ListSource() As UCOMIEnumString
        Get
            Return TheEditor._StringTableData
        End Get
    End Property

    ''' <summary>
    ''' Called after the table's language or contents change, so the open editor redraws.
    ''' </summary>
    Public Shared Sub StringTableChanged()
        'Update the display with the new language
        TheEditor.RefreshDisplay()
    End Sub

    Private _BaseDir As String
    Friend ReadOnly Property Basedir() As String
        Get
            Return _BaseDir
        End Get
    End Property


    Public Event DefaultLanguageChanged As EventHandler
    Friend Sub InvokeDefaultLanguageChanged()
        RaiseEvent DefaultLanguageChanged(Me, New EventArgs)
    End Sub

    Public Sub New()
        MyBase.New("String Table")
    End Sub

    ''' <summary>
    ''' Order matters here. _ImageOffset must be set before the root node is built. The editor must
    ''' exist before the language is applied to its data.
    ''' </summary>
    Public Overrides Function Init(ByVal Basedir As String, ByVal XMLNode As System.Xml.XmlNode, ByVal ImageOffset As Integer) As Boolean
        Dim SubNode As System.Xml.XmlNode
        _BaseDir = Basedir

        _ImageOffset = ImageOffset
        _RootNode = New Evvono.Windows.Forms.TreeNode(ToolName, _ImageOffset)
        AddHandler _RootNode.DoubleClick, AddressOf OnNodeDoubleClick

        TheEditor = New Editor(Me)

        If Not XMLNode Is Nothing Then
            For Each SubNode In XMLNode.ChildNodes
                ' The element name is matched case-insensitively, and only the first
                ' DEFAULTLANGUAGE element is used. If none is found, the data keeps its own
                ' current language.
                If SubNode.Name.ToUpper = "DEFAULTLANGUAGE" Then
                    TheEditor._StringTableData.CurrentLanguage = SubNode.InnerText
                    Exit For
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Records whether the shared editor is currently shown; the HasBeenClosed handler resets it.
    ''' </summary>
    Private Shared TheEditorVisible As Boolean = False
    Private Shared WithEvents TheEditor As Editor
    Private Shared Sub OnEditorClosed(ByVal edt As Evvono.Interfaces.IEditor) Handles TheEditor.HasBeenClosed
        TheEditorVisible = False
    End Sub
    ''' <summary>
    ''' Always reuses the single shared Editor. If activating it throws MissingMemberException, its
    ''' window is gone, so the tool announces it as newly created.
    ''' </summary>
    Private Sub OnNodeDoubleClick(ByVal TreeView As System.Windows.Forms.TreeView, ByVal node As Evvono.Windows.Forms.TreeNode, ByVal e As System.EventArgs)
        If TheEditorVisible Then
            Try
                InvokeEditorActivate(TheEditor)
                TheEditorVisible = True
            Catch ex As System.MissingMemberException 'Window was closed, force recreate
                InvokeNewEditorCreated(TheEditor)
                TheEditorVisible = True
            End Try
        Else
            InvokeNewEditorCreated(TheEditor)
            TheEditorVisible = True
        End If
    End Sub

    Public Overrides ReadOnly Property NewItems() As Evvono.Windows.Forms.MenuCommand()
        Get
            ' The tool offers no new-item menu commands.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Intentionally empty: this tool has nothing to refresh on request.
    ''' </summary>
    Protected Overrides Sub PleaseRefresh(ByVal edt As Evvono.Interfaces.IEditor)
    End Sub

    Public Overrides ReadOnly Property ToolNode() As Evvono.Windows.Forms.TreeNode
        Get
            Return _RootNode
        End Get
    End Property

    Public Overrides Function UnInit() As Boolean
        ' Saves to the directory captured in Init.
        TheEditor._StringTableData.Save(Basedir)
        Return True
    End Function

    Public Overrides Sub WriteXML(ByVal Writer As System.Xml.XmlWriter)
        Writer.WriteElementString("DefaultLanguage", TheEditor._StringTableData.CurrentLanguage)
    End Sub

End Class
