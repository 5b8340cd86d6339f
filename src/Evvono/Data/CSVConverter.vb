Imports System.Data
Imports System.IO
Imports System.Text

Namespace Data
''' <summary>
''' Imports and exports DataTable rows as comma- or semicolon-delimited text.
''' </summary>
Public Class CSVConverter

  Public Sub New()

  End Sub

#Region "|| TableToCSV ||"

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Exports a DataTable to a CSV file
  ''' </summary>
  ''' --------------------------------------------------------------------------------
  Public Shared Function TableToCSV(ByVal Data As DataTable, ByVal Filename As String) As Boolean
    Try
      Dim writer As StreamWriter = New StreamWriter(Filename)
      ' One line per row, no header line.
      For Each Row As DataRow In Data.Rows

        Dim FirstColumn As Boolean = True
        Dim Line As New StringBuilder

        For Each o As Object In Row.ItemArray
          If Not (FirstColumn) Then
            Line.Append(",")
          End If
          FirstColumn = False

          ' Types are compared by name. Strings and char arrays are quoted, each quote in them
          ' doubled. DBNull cells write an empty field.
          Dim TypeName As String = o.GetType().Name
          If TypeName = GetType(String).Name OrElse TypeName = GetType(Char()).Name Then
            Line.Append("""")
            Line.Append(If(TypeOf o Is Char(), New String(CType(o, Char())), o.ToString()).Replace("""", """"""))
            Line.Append("""")
          ElseIf TypeName = GetType(Date).Name Then
            Line.Append(CType(o, Date).ToString("yyyy-MM-dd HH:mm:ss"))
          Else
            ' Any comma in a number, such as a decimal comma, becomes a dot so it cannot be read
            ' as a field separator: 3,5 is written 3.5.
            Line.Append(o.ToString().Replace(","c, "."c))
          End If
        Next

        writer.WriteLine(Line)

      Next Row

      writer.Close()
      Return True
    Catch ex As System.IO.IOException
      MessageBox.Show("An I/O Exception occured while writing this file. Please verify that the specified path exists and is accessible.", "CSV Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
    Return False
  End Function

#End Region ' TableToCSV

#Region "|| CSVToTable ||"

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Fill a row with a value
  ''' </summary>
  ''' <param name="Row">The row to fill</param>
  ''' <param name="Position">Position of the next cell to fill in (incremented after placing Value)</param>
  ''' <param name="Value">The string to be converted and placed in the cell. RESET to empty after the call</param>
  ''' <param name="IsString">Whether or not the cell may contain a string. If FALSE, Value is converted automatically. RESET to FALSE after the call</param>
  ''' <param name="ExcelFormat">TRUE = delimited line uses , as pseudo-decimal separator (Excel's default format),
  ''' FALSE = data uses , as delimiter, . as decimal separator (which usually can't be introduced in a cell's value).
  ''' The behaviour is the same as in an european and US version of Excel respectively</param>
  ''' --------------------------------------------------------------------------------
  Private Shared Sub FillRow(ByVal Row As DataRow, ByRef Position As Integer, ByRef Value As StringBuilder, ByRef IsString As Boolean, ByVal ExcelFormat As Boolean)
    ' Quoted fields are stored as raw text, whatever the column type but Char(). An empty unquoted
    ' field, as a null cell is written, leaves the cell null.
    If Value.Length = 0 And Not IsString Then
    ElseIf IsString And Not Row.Table.Columns(Position).DataType Is GetType(Char()) Then
      Row(Position) = Value.ToString()
    Else
      Select Case Row.Table.Columns(Position).DataType.Name
        Case GetType(String).Name
          ' Fails when the text is longer than MaxLength, unless MaxLength is -1 (no limit).
          If Row.Table.Columns(Position).MaxLength >= 0 And Row.Table.Columns(Position).MaxLength < Value.Length Then Throw New ArgumentException()
          Row(Position) = Value.ToString()

        Case GetType(Char()).Name
          ' Char() columns keep their length in ExtendedProperties("Length").
          If CInt(Row.Table.Columns(Position).ExtendedProperties("Length")) < Value.Length Then Throw New ArgumentException()
          Row(Position) = Value.ToString().ToCharArray()

        Case GetType(Date).Name
          Row(Position) = CDate(Value.ToString())

        Case Else
          If ExcelFormat Then
            ' In semicolon files "1 234,5" becomes "1234.5".
            Value = Value.Replace(","c, "."c).Replace(" ", "") ' Convert Excel's pseudo-decimal separator (the comma), strip whitespaces
          Else
            Value = Value.Replace(",", "") ' Strip commas
          End If

          Select Case Row.Table.Columns(Position).DataType.Name
            ' Short, Integer and UInteger conversion throws on non-numeric text. Single, Double and
            ' Decimal go through Val, which reads the leading number.
            ' Columns of other types are left unset.
            Case GetType(Short).Name
              Row(Position) = CType(Value.ToString(), Short)
            Case GetType(UInteger).Name
              Row(Position) = CType(Value.ToString(), UInteger)
            Case GetType(Integer).Name
              Row(Position) = CType(Value.ToString(), Integer)
            Case GetType(Single).Name
              Row(Position) = CSng(Val(Value.ToString()))
            Case GetType(Double).Name
              Row(Position) = Val(Value.ToString())
            Case GetType(Decimal).Name
              Row(Position) = CDec(Val(Value.ToString()))
          End Select

      End Select
    End If

    ' The caller relies on this reset and advance to start the next field.
    Value = New StringBuilder
    IsString = False
    Position += 1
  End Sub

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Imports a DataTable to a CSV file. Guesses the format by the first line
  ''' NOTES
  '''   DateTime strings must adhere to the "general date" format (yyyy-mm-dd hh:mm:ss)
  ''' </summary>
  ''' <param name="Data">The DataTable object to use (added to the ones already present, if any)</param>
  ''' <param name="Filename">The CSV file to import</param>
  ''' <returns>TRUE for success</returns>
  ''' --------------------------------------------------------------------------------
  Public Shared Function CSVToTable(ByVal Data As DataTable, ByVal Filename As String) As Boolean
    Dim parser As StreamReader

    Try
      parser = New StreamReader(Filename)
      Dim Line As String = parser.ReadLine()
      Dim RowList As New ArrayList()

      Dim ExcelFormat As Boolean = False
      Dim FormatKnown As Boolean = False
      Dim QuoteOpen As Boolean = False
      Dim Comma As Integer = 0
      Dim Semicolon As Integer = 0

      Dim ColumnIndex As Integer
      Dim Column As StringBuilder
      Dim IsString As Boolean
      ' An empty file adds no rows and returns True.
      Do While Not (Line Is Nothing)
        Dim CurrentRow As DataRow = Data.NewRow

        ' Determine the format from the first line
        If Not FormatKnown Then
          ' Since dates and strings can theorically have semicolons and commas, we must not count those between quotes
          For Each c As Char In Line.ToCharArray()
            Select Case c
              Case """"c
                QuoteOpen = Not QuoteOpen
              Case ";"c
                If QuoteOpen = False Then
                  Semicolon += 1
                End If
              Case ","c
                If QuoteOpen = False Then
                  Comma += 1
                End If
            End Select
          Next c

          ' More unquoted semicolons than commas means semicolon-delimited with decimal commas. A
          ' tie, including none of either, means comma-delimited. The first line's guess applies
          ' to the whole file.
          ExcelFormat = (Semicolon > Comma)
          FormatKnown = True
        End If

        Column = New StringBuilder
        IsString = False
        ' Detection toggled QuoteOpen, so it is reset for every line.
        QuoteOpen = False
        ColumnIndex = 0

        ' A line with more fields than the table has columns fails the import; missing fields
        ' leave cells at their defaults.
        For k As Integer = 0 To Line.Length - 1
          Dim c As Char = Line(k)
          Select Case c
            Case """"c
              ' Inside quotes, a doubled quote adds one literal quote. Any other quote toggles
              ' quoting and marks the field as text, so "" is an empty text.
              If QuoteOpen AndAlso k + 1 < Line.Length AndAlso (Line(k + 1) = """"c) Then
                k += 1
                Column.Append(c, 1)
              Else
                QuoteOpen = Not (QuoteOpen)
                IsString = True
              End If
            Case ";"c
              If Not (QuoteOpen) And ExcelFormat Then
                FillRow(CurrentRow, ColumnIndex, Column, IsString, ExcelFormat)
              Else
                Column.Append(c, 1)
              End If
            Case ","c
              If Not (QuoteOpen) And Not (ExcelFormat) Then
                FillRow(CurrentRow, ColumnIndex, Column, IsString, ExcelFormat)
              Else
                Column.Append(c, 1)
              End If
            Case Else
              Column.Append(c, 1)
          End Select
        Next
        If Not QuoteOpen Then
          ' The last column isn't terminated by a ## but has a line break or EOF, so it's not filled by the
          ' loop above
          FillRow(CurrentRow, ColumnIndex, Column, IsString, ExcelFormat)
        Else
          ' A quote still open at the end of a line fails the import: quoted fields cannot span
          ' lines.
          Throw New ApplicationException()
        End If

        RowList.Add(CurrentRow)
        Line = parser.ReadLine()
      Loop

      ' Now that everything was parsed successfully, put the content in the table
      Dim dr As DataRow
      ' Rows are added only after the whole file parsed, so any failure leaves the table
      ' unchanged.
      For Each dr In RowList
        Data.Rows.Add(dr)
      Next

      parser.Close()
      Return True

    Catch ex As System.IO.IOException
      MessageBox.Show("An I/O Exception occured while reading this file. Please verify that the specified file exists and is accessible.", "CSV Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Catch ex As Exception
      ' Any other failure, such as a bad value or too many fields, shows this message and returns
      ' False.
      MessageBox.Show("Unable to import this CSV file. Its contents may not conform with this table's shema.", "CSV Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Return False
  End Function

#End Region ' CSVToTable

End Class
End Namespace
