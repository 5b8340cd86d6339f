' Shows an integer ID column of a DataGrid as text built by STR.Tool (formatted ID plus its
' string) and edits it through one hosted DataGridTextBox. Edit loads the cell's ID into the box
' and places it over the cell. TextChanged sets the shared isEditing flag only for typed changes.
' Commit turns the box text back into an ID with Tool.GetID and writes it, while Abort clears the
' flag so nothing is written. Paint draws the same text, or NullText for DBNull, without the box.
Imports Evvono.Windows.Forms
Imports STR

Namespace Evvono.Windows.Forms

#Region " DataGrid column "

Public Class DataGridStringTableEntryTextBoxColumn

    Inherits System.Windows.Forms.DataGridColumnStyle

#Region " Internal controls "

#Region " Sizing "
    Protected Overrides Function GetMinimumHeight() As Integer
        Return Textbox.PreferredHeight
    End Function 'GetMinimumHeight


    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        ' The extra 4 pixels match the 2-pixel inset Edit uses on each side.
        Return Me.GetMinimumHeight + 4
    End Function 'GetPreferredHeight
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As System.Drawing.Size
        Return New System.Drawing.Size(100, GetMinimumHeight())
    End Function 'GetPreferredSize
#End Region

#Region " Paint "
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        ' Both shorter overloads end in the seven-argument Paint with a white back and black text.
        Me.Paint(g, bounds, source, rowNum, False)
    End Sub 'Paint
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Me.Paint(g, bounds, source, rowNum, System.Drawing.Brushes.White, System.Drawing.Brushes.Black, alignToRight)
    End Sub 'Paint
#End Region


#End Region

#Region " Asynchronous "
    Protected Overrides Sub SetDataGridInColumn(ByVal value As System.Windows.Forms.DataGrid)
        ' The box must sit in the grid's Controls to draw over cells, so it leaves any old parent
        ' and is only removed when the grid is Nothing.
        MyBase.SetDataGridInColumn(value)
        Textbox.SetDataGrid(value)
        If Not Textbox.Parent Is Nothing Then
            Textbox.Parent.Controls.Remove(Textbox)
        End If
        If Not value Is Nothing Then
            value.Controls.Add(Textbox)
        End If
    End Sub 'SetDataGridInColumn

    Private isEditing As Boolean
    ''' <summary>
    ''' The next Commit then writes nothing; the typed text stays in the box.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        isEditing = False
    End Sub 'Abort

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        ' Emptied before the flag check, so the box leaves the cell even when nothing was typed.
        Textbox.Bounds = Rectangle.Empty
        If isEditing = False Then Return True
        isEditing = False
        ' Errors from GetID or from storing are swallowed and True is still returned, so the old
        ' value stays and the grid never holds the cell in edit.
        Try
            SetColumnValueAtRow(dataSource, rowNum, Tool.GetID(Textbox.Text))
        Catch
        End Try
        Invalidate()
        Return True
    End Function 'Commit

    Private WithEvents Textbox As DataGridTextBox

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Dim v As Object = GetColumnValueAtRow(source, rowNum)
        Dim id As Integer = 0
        ' Only what is typed from here on marks the box modified; the text set below does not.
        Textbox.Modified = False
        Try
            ' Val reads the leading number, so "42abc" gives 42 and "abc" gives 0; an overflow in
            ' CInt leaves id at 0 and the box empty.
            If Not v Is System.DBNull.Value Then id = CInt(Val(v.ToString))
        Catch
        End Try
        If id = 0 Then
            Textbox.Text = ""
        Else
            Textbox.Text = STR.Tool.FormatID(id, STR.Tool.IDFormat.BeginOfString) & STR.Tool.String(id)
        End If

        If cellIsVisible Then
            ' A cell at (10, 30) sized 100 by 20 gives a box at (12, 32) sized 96 by 16.
            Textbox.Bounds = New Rectangle(bounds.Left + 2, bounds.Top + 2, _
                bounds.Width - 4, bounds.Height - 4)

            Textbox.Visible = True
            Textbox.Focus()
            Textbox.SelectAll()
        Else
            Textbox.Text = STR.Tool.FormatID(id, STR.Tool.IDFormat.BeginOfString) & STR.Tool.String(id)
            Textbox.Visible = False
        End If

        If Textbox.Visible Then DataGridTableStyle.DataGrid.Invalidate(bounds)

    End Sub 'Edit
    Private Sub Textbox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Textbox.TextChanged
        ' Only text typed in the box counts as an edit. Text loaded by Edit does not make Commit
        ' write.
        If Not Textbox.Modified Then Exit Sub
        isEditing = True
        MyBase.ColumnStartedEditing(Textbox)
        ' Mono's grid keeps a new row only when told so by this member, which its own text column
        ' calls on each change; the base call above does nothing there.
        GetType(System.Windows.Forms.DataGrid).GetMethod("EditRowChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.Invoke(DataGridTableStyle.DataGrid, New Object() {Me})
    End Sub 'TextBox_TextChanged
#End Region

#Region " Synchronous "
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim r As Rectangle = bounds
        g.FillRectangle(backBrush, r)
        ' A 20-pixel cell gives an 18-pixel text area starting 2 pixels down.
        r.Offset(0, 2)
        r.Height -= 2
        Dim f As System.Drawing.StringFormat = New System.Drawing.StringFormat(System.Drawing.StringFormatFlags.NoWrap)
        If alignToRight Then
            f.Alignment = System.Drawing.StringAlignment.Far
        Else
            f.Alignment = System.Drawing.StringAlignment.Near
        End If
        f.LineAlignment = System.Drawing.StringAlignment.Near

        Dim v As Object = GetColumnValueAtRow(source, rowNum)
        If v Is System.DBNull.Value Then
            g.DrawString(NullText, New Font(DataGridTableStyle.DataGrid.Font, FontStyle.Italic), foreBrush, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom), f)
        Else
            Dim id As Integer
            Dim text As String = ""
            Try
                id = CInt(Val(v.ToString))
                ' ID 0, or a value that fails conversion, draws an empty string rather than
                ' NullText.
                If id <> 0 Then text = STR.Tool.FormatID(id, STR.Tool.IDFormat.BeginOfString) & STR.Tool.String(id)
            Catch
                id = 0
                text = ""
            End Try
            g.DrawString(text, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom), f)
        End If

    End Sub 'Paint
#End Region

#Region " Lifetime "
    Public Sub New()
        Me.NullText = "(nothing)" & ChrW(160)
        Me.Textbox = New DataGridTextBox
        Me.Textbox.Visible = False
        Me.Textbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        ' Reading Handle creates the box's window handle so auto-complete can be bound here.
        STR.Tool.BindAutoComplete(Textbox.Handle)
    End Sub 'New
#End Region

End Class 'DataGridStringTableEntryTextBoxColumn

#End Region

End Namespace 'Evvono.Windows.Forms
