''' <summary>
''' The MOD's strings: one IntegerKeyedStringCollection per language (lowercase names), each holding
''' an entry for every ID. It is kept in the MOD folder as the XML file strings.gst. As a
''' UCOMIEnumString it lists the strings of the current language as "text [#000042]", the form GetID
''' reads back.
''' </summary>
Public Class StringTable
    Inherits Evvono.Collections.StringCollectionDictionary
    Implements System.Runtime.InteropServices.UCOMIEnumString

    Private Const FileName As String = "strings.gst"

    Private _IDs As New SortedList
    Private _LastID As Integer
    Private _CurrentLanguage As String = ""

    ''' <summary>
    ''' Gives "" for ID 0, an unknown ID or an unknown language. Setting a text to an unknown
    ''' language or to ID 0 does nothing; a new ID gets an empty text in every other language.
    ''' </summary>
    Default Public Overloads Property Item(ByVal ID As Integer, ByVal Language As String) As String
        Get
            If Contains(Language) AndAlso MyBase.Item(Language).Contains(ID) Then Return MyBase.Item(Language).Item(ID)
            Return ""
        End Get
        Set(ByVal Value As String)
            If ID = 0 OrElse Not Contains(Language) Then Return
            If Not _IDs.Contains(ID) Then
                _IDs.Add(ID, Nothing)
                If ID > _LastID Then _LastID = ID
                For Each Col As Evvono.Collections.IntegerKeyedStringCollection In Dictionary.Values
                    Col.Item(ID) = ""
                Next
            End If
            MyBase.Item(Language).Item(ID) = Value
        End Set
    End Property

    ''' <summary>
    ''' The strings of one language; an unknown language gives empty strings.
    ''' </summary>
    Public ReadOnly Property StringTable(ByVal Language As String) As Evvono.Collections.IntegerKeyedStringCollection
        Get
            If Contains(Language) Then Return MyBase.Item(Language)
            Dim Col As New Evvono.Collections.IntegerKeyedStringCollection
            For Each ID As Integer In IDs
                Col.Add(ID, "")
            Next
            Return Col
        End Get
    End Property

    Public Property CurrentLanguage() As String
        Get
            Return _CurrentLanguage
        End Get
        Set(ByVal Value As String)
            _CurrentLanguage = Value.ToLower
        End Set
    End Property

    ''' <summary>
    ''' Every ID, in ascending order.
    ''' </summary>
    Public ReadOnly Property IDs() As ICollection
        Get
            Return _IDs.Keys
        End Get
    End Property

    ''' <summary>
    ''' A new ID at each read, above every ID given out or set so far.
    ''' </summary>
    Public ReadOnly Property NextID() As Integer
        Get
            _LastID += 1
            Return _LastID
        End Get
    End Property

    ''' <summary>
    ''' The language names, lowercase and sorted.
    ''' </summary>
    Public ReadOnly Property Languages() As ICollection
        Get
            Dim List As New ArrayList(Keys)
            List.Sort()
            Return List
        End Get
    End Property

    ''' <summary>
    ''' The first language added becomes the current one when none is set.
    ''' </summary>
    Public Sub AddLanguage(ByVal Name As String)
        Dim Col As Evvono.Collections.IntegerKeyedStringCollection = Add(Name)
        For Each ID As Integer In IDs
            Col.Add(ID, "")
        Next
        If _CurrentLanguage = "" Then CurrentLanguage = Name
    End Sub

    Public Sub RenameLanguage(ByVal OldName As String, ByVal NewName As String)
        Dim Col As Evvono.Collections.IntegerKeyedStringCollection = MyBase.Item(OldName)
        Remove(OldName)
        Add(NewName, Col)
        If _CurrentLanguage = OldName.ToLower Then CurrentLanguage = NewName
    End Sub

    Public Sub RemoveLanguage(ByVal Name As String)
        Remove(Name)
    End Sub

    Public Sub RemoveID(ByVal ID As Integer)
        For Each Col As Evvono.Collections.IntegerKeyedStringCollection In Dictionary.Values
            Col.Remove(ID)
        Next
        _IDs.Remove(ID)
    End Sub

    ''' <summary>
    ''' Reads strings.gst from the MOD folder; without the file the table is empty.
    ''' </summary>
    Public Sub Load(ByVal Basedir As String)
        Dim Doc As New System.Xml.XmlDocument
        Dim Language As String

        Clear()
        _IDs.Clear()
        _LastID = 0
        If Not System.IO.File.Exists(Basedir & FileName) Then Return

        Doc.PreserveWhitespace = True
        Doc.Load(Basedir & FileName)
        For Each LanguageNode As System.Xml.XmlNode In Doc.DocumentElement.SelectNodes("LANGUAGE")
            Language = LanguageNode.Attributes("Name").Value
            AddLanguage(Language)
            For Each StringNode As System.Xml.XmlNode In LanguageNode.SelectNodes("STRING")
                Me(CInt(StringNode.Attributes("ID").Value), Language) = StringNode.InnerText
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes strings.gst into the MOD folder:
    ''' &lt;STRINGTABLE&gt;&lt;LANGUAGE Name="english"&gt;&lt;STRING ID="42"&gt;text&lt;/STRING&gt;...
    ''' </summary>
    Public Sub Save(ByVal Basedir As String)
        Dim Writer As New System.Xml.XmlTextWriter(Basedir & FileName, System.Text.Encoding.UTF8)

        Writer.Formatting = System.Xml.Formatting.Indented
        Writer.WriteStartDocument()
        Writer.WriteStartElement("STRINGTABLE")
        For Each Language As String In Languages
            Writer.WriteStartElement("LANGUAGE")
            Writer.WriteAttributeString("Name", Language)
            For Each ID As Integer In IDs
                Writer.WriteStartElement("STRING")
                Writer.WriteAttributeString("ID", ID.ToString)
                Writer.WriteString(Me(ID, Language))
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
        Writer.Close()
    End Sub

    Private _EnumStrings As ArrayList
    Private _EnumPosition As Integer

    Public Function [Next](ByVal celt As Integer, ByVal rgelt() As String, ByRef pceltFetched As Integer) As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Next
        If _EnumStrings Is Nothing Then Reset()
        pceltFetched = 0
        Do While pceltFetched < celt AndAlso _EnumPosition < _EnumStrings.Count
            rgelt(pceltFetched) = CStr(_EnumStrings(_EnumPosition))
            pceltFetched += 1
            _EnumPosition += 1
        Loop
        If pceltFetched = celt Then Return 0 Else Return 1
    End Function

    Public Function Skip(ByVal celt As Integer) As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Skip
        If _EnumStrings Is Nothing Then Reset()
        _EnumPosition += celt
        If _EnumPosition <= _EnumStrings.Count Then Return 0 Else Return 1
    End Function

    ''' <summary>
    ''' Starts over with the non-empty strings of the current language as they are now.
    ''' </summary>
    Public Function Reset() As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Reset
        _EnumStrings = New ArrayList
        _EnumPosition = 0
        For Each ID As Integer In IDs
            If Me(ID, _CurrentLanguage) <> "" Then _EnumStrings.Add(Me(ID, _CurrentLanguage) & Tool.FormatID(ID, Tool.IDFormat.EndOfString))
        Next
        Return 0
    End Function

    Public Sub Clone(ByRef ppenum As System.Runtime.InteropServices.UCOMIEnumString) Implements System.Runtime.InteropServices.UCOMIEnumString.Clone
        ppenum = CType(MemberwiseClone(), System.Runtime.InteropServices.UCOMIEnumString)
    End Sub

End Class
