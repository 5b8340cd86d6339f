' Wraps a DataColumn as an editable set of name, type, length and null flag. ToDataColumn writes
' these values onto the wrapped column, or onto a new one. The parameterless constructor marks the
' column as new, which allows its type to change. The other constructor copies the values from an
' existing column and locks its type. For Char() columns the length is held negated in _length,
' and Length and ToDataColumn reverse the sign.
Imports System.ComponentModel

Imports Evvono.ComponentModel

Namespace Data
Public Class SimplifiedDataColumn
  Private Column As DataColumn
  Private _isnew As Boolean = False
  Private _allownull As Boolean = True
  Private _name As String = ""
  Private _type As Type = GetType(String)
  Private _length As Integer = 10

  Public Function ToDataColumn() As DataColumn
    ' Reuses the wrapped column, so edits land on the existing column. A new wrapper creates its
    ' column on the first call and reuses it on later calls.
    If Column Is Nothing Then
      Column = New DataColumn
    End If

    Column.ColumnName = _name
    Column.Caption = _name
    Column.DataType = _type
    Column.MaxLength = -1  ' Avoiding a System.ArgumentException if we're switching from a string to a different type
    ' For Char() columns the stored length is negative (see Length). A Char() column takes no
    ' MaxLength, so its length goes into ExtendedProperties("Length"), where the database reads it.
    If _type Is GetType(Char()) Then
      Column.ExtendedProperties("Length") = -_length
    Else
      Column.MaxLength = _length
    End If
    Column.AllowDBNull = _allownull

    Return Column
  End Function

  Public ReadOnly Property [New]() As Boolean
    Get
      Return _isnew
    End Get
  End Property

  Friend ReadOnly Property RealColumn() As DataColumn
    Get
      Return Column
    End Get
  End Property


  Public Sub New(ByVal Column As DataColumn, ByVal hasdata As Boolean)
    Me.Column = Column
    _name = Column.ColumnName
    _allownull = Column.AllowDBNull
    _type = Column.DataType
    _length = Column.MaxLength
    ' Char() lengths come from ExtendedProperties and are stored negated.
    If _type Is GetType(Char()) Then _length = -CInt(Column.ExtendedProperties("Length"))
    _isnew = False
  End Sub

  Public Overrides Function ToString() As String
    Return _name & " (" & _type.Name & ")"
  End Function

  Public Sub New()
    _isnew = True
  End Sub


  Public Property AllowNull() As Boolean
    Get
      Return _allownull
    End Get
    Set(ByVal Value As Boolean)
      _allownull = Value
    End Set
  End Property

  Public Property ColumnName() As String
    Get
      Return _name
    End Get
    Set(ByVal Value As String)
      ' Names longer than 31 characters are rejected before they are stored.
      If Value.Length > 31 Then
        Throw New System.ApplicationException("The column name is too long. Maximum length is 31 characters")
      End If
      _name = Value
    End Set
  End Property

  ''' <summary>
  ''' RefreshProperties.All makes a property grid reread Length after the type changes.
  ''' </summary>
  <RefreshProperties(RefreshProperties.All)> _
  <TypeConverter(GetType(SimplifiedDataColumnDataTypeTypeConverter))> _
  Public Property DataType() As Type
    Get
      Return _type
    End Get
    Set(ByVal Value As Type)
      ' Only columns built with the parameterless constructor may change type.
      If Not _isnew Then
        Throw New System.ArgumentException("Type cannot be changed on an existing column")
      End If
      _type = Value
      ' Keeps the length usable when the type switches. String 10 to Char(): Length reads -10, so
      ' _length becomes -10 and Length reads 10. Char() at -10 to String: Length reads -10, so
      ' _length becomes 10. Integer (-1) to String: the length becomes 1.
      If Not (_type Is GetType(Char()) Or _type Is GetType(String)) Then
        _length = -1
      ElseIf Length < 0 Then
        _length = -_length
      End If
    End Set
  End Property

  <RefreshProperties(RefreshProperties.All)> _
  Public Property Length() As Integer
    Get
      If _type Is GetType(Char()) Then
        Return -_length
      Else : Return _length
      End If
    End Get
    Set(ByVal Value As Integer)
      ' Char() lengths are stored negated. Only String and Char() take a length.
      If _type Is GetType(Char()) Then
        _length = -Value
      ElseIf _type Is GetType(String) Then
        _length = Value
      Else
        Throw New ArgumentException("Length can't be set for this type of data")
      End If
    End Set
  End Property

End Class
End Namespace
