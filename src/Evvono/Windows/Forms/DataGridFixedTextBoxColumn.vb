Imports System.Windows.Forms
Imports System.Drawing

Namespace Windows.Forms
''' <summary>
''' This shadows the framework column name. It custom-paints only DBNull cells, drawing NullText in
''' the grid font in italics.
''' </summary>
Public Class DataGridTextBoxColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim CurValue As Object = Me.GetColumnValueAtRow(source, rowNum)
        If CurValue Is DBNull.Value Then
            Dim r As Rectangle = bounds
            g.FillRectangle(backBrush, r)
            ' This moves the text down 2 px and keeps the bottom edge. For example, Y=10 and H=20
            ' become Y=12 and H=18, and the bottom stays at 30.
            r.Offset(0, 2)
            r.Height -= 2
            Dim FormatFlag As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
            If alignToRight Then
                FormatFlag.Alignment = StringAlignment.Far
            Else
                FormatFlag.Alignment = StringAlignment.Near
            End If
            FormatFlag.LineAlignment = StringAlignment.Near
            ' The font is derived from the grid's font, so the italic text matches the size used
            ' by ordinary cells.
            g.DrawString(Me.NullText, New Font(Me.DataGridTableStyle.DataGrid.Font, FontStyle.Italic), foreBrush, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom), FormatFlag)
        Else
            MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Me.NullText = "(nothing)" & ChrW(160)
    End Sub

End Class

Public Class DataGridFixedTextBoxColumn : Inherits DataGridTextBoxColumn
    Public Sub New(ByVal MaxLength As Integer)
        MyBase.New()
        ' MaxLength caps how many characters can be typed into the cell editor.
        Me.TextBox.ReadOnly = False
        Me.TextBox.MaxLength = MaxLength
    End Sub

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
    End Sub

    ''' <summary>
    ''' The Char() values are shown and edited as text.
    ''' </summary>
    Protected Overrides Function GetColumnValueAtRow(ByVal source As CurrencyManager, ByVal rowNum As Integer) As Object
        Dim value As Object = MyBase.GetColumnValueAtRow(source, rowNum)
        If TypeOf value Is Char() Then Return New String(CType(value, Char()))
        Return value
    End Function

    Protected Overrides Sub SetColumnValueAtRow(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal value As Object)
        If TypeOf value Is String Then value = CStr(value).ToCharArray()
        MyBase.SetColumnValueAtRow(source, rowNum, value)
    End Sub
End Class

Public Class DataGrid
    Inherits System.Windows.Forms.DataGrid

#Region "SelectionChanged Event"
    Delegate Sub SelectionChangedEventHandler(ByVal Sender As Object, ByVal SomethingSelected As Boolean)

    Public Shadows Event SelectionChanged As SelectionChangedEventHandler
#End Region

#Region "NavigateUp/Down Events"
    Public Event NavigateDown As EventHandler
    Public Event NavigateUp As EventHandler
#End Region

    Private SomethingSelected As Boolean
    Public Sub InvokeMouseWheel(ByVal e As MouseEventArgs)
        OnMouseWheel(e)
    End Sub
    ''' <summary>
    ''' Only the current cell's row is checked. The event fires only when that row's selected state
    ''' flips, not for changes to other rows.
    ''' </summary>
    Public Sub TestSelection()
        Dim PreviousSelect As Boolean = SomethingSelected
        SomethingSelected = Me.IsSelected(Me.CurrentCell.RowNumber)
        If SomethingSelected <> PreviousSelect Then
            RaiseEvent SelectionChanged(Me, SomethingSelected)
        End If
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        TestSelection()
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Only while a button is held, so drag-selection is tracked but plain hovering is not.
        If e.Button <> MouseButtons.None Then TestSelection()
    End Sub

    Private _RaiseNavigationEvents As Boolean
    Public Property RaiseNavigationEvents() As Boolean
        Get
            Return _RaiseNavigationEvents
        End Get
        Set(ByVal Value As Boolean)
            _RaiseNavigationEvents = Value
        End Set
    End Property

    Public ReadOnly Property SelectedRows() As DataRow()
        Get
            Dim TheSelectedList As New System.Collections.ArrayList
            Dim ItemBrowser As DataView
            If TypeOf Me.DataSource Is DataTable Then
                ItemBrowser = DirectCast(Me.DataSource, DataTable).DefaultView
            ElseIf TypeOf Me.DataSource Is DataView Then
                ItemBrowser = DirectCast(Me.DataSource, DataView)
            Else
                Return New DataRow() {}
            End If
            For I As Integer = 0 To ItemBrowser.Count - 1
                ' The row the user is adding is not yet in the table, and is no row to act on.
                If Me.IsSelected(I) AndAlso Not ItemBrowser(I).IsNew Then
                    Try
                        TheSelectedList.Add(ItemBrowser(I).Row)
                    Catch
                        'a dataView may contain .addnew, or some other pseduo datarow if the user is in the process of adding a new item. 
                    End Try
                End If
            Next
            Return DirectCast(TheSelectedList.ToArray(GetType(DataRow)), DataRow())
        End Get
    End Property

    ''' <summary>
    ''' Mono gives Enter to the grid as a dialog key, and its edit box keeps it, so ProcessKeyPreview
    ''' would never see it: it is handed there first.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter AndAlso Me._RaiseNavigationEvents Then Return ProcessKeyPreview(msg)
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        ' This runs before the key is processed, so a selection change caused by this key is
        ' reported on the next key or mouse event.
        TestSelection()
        Select Case m.WParam.ToInt32
            Case Keys.Down, Keys.Up, Keys.Enter
                ' Only a key-down is a key: a typed ( or & has the code of Down or Up.
                If Me._RaiseNavigationEvents AndAlso m.Msg = Win32.Msg.WM_KEYDOWN Then
                    If m.LParam.ToInt32 > 0 Then
                        'the reason we test lparam is because it's 0 when this function is called in the scenario of the user holding down
                        'the arrow, and it's a repeat navigation
                        Dim I As Integer = Me.CurrentRowIndex
                        ' The original key is saved because WParam is overwritten below.
                        Dim WParam As Keys = m.WParam.ToInt32
                        ' The base always sees Enter here. The row index is then restored, so the
                        ' grid does not move itself, and the move is left to the NavigateUp and
                        ' NavigateDown handlers. Enter counts as NavigateDown.
                        m.WParam = New IntPtr(Keys.Enter)
                        Dim RetVal As Boolean = MyBase.ProcessKeyPreview(m)
                        Me.CurrentRowIndex = I
                        Select Case WParam
                            Case Keys.Down
                                RaiseEvent NavigateDown(Me, New EventArgs)
                            Case Keys.Up
                                RaiseEvent NavigateUp(Me, New EventArgs)
                            Case Keys.Enter
                                RaiseEvent NavigateDown(Me, New EventArgs)
                        End Select
                        Return RetVal
                    End If
                End If
                ' When navigation events are off, on repeats, and for typed characters, the
                ' message reaches the base unchanged.
                Return MyBase.ProcessKeyPreview(m)
            Case Else
                Return MyBase.ProcessKeyPreview(m)
        End Select
    End Function

End Class
End Namespace
