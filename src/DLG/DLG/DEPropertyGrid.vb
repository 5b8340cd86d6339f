' Hosts a property grid together with a combo box of the objects in the current editor, and keeps
' the two in step. When the grid's selection changes, the combo box shows that object, adding it
' to its list if needed. When the user picks an entry, the choice goes to
' ResizeHandles.SelectObject. Each time the list opens it is rebuilt from Tool.CurrentEditor,
' sorted by dotted parent path. The owner-drawn combo box shows each entry as a bold path followed
' by its base type. The grid subclass turns shell autocomplete on in its edit box only for
' properties tied to the string table.
Namespace DLG
    Public Class DEPropertyGrid
        Implements Evvono.Interfaces.ToolbarDlg

        Public ReadOnly Property Grid() As System.Windows.Forms.PropertyGrid
            Get
                Return Me._Grid
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' The dialog starts disabled; nothing in this class enables it again.
            Me.Enabled = False
        End Sub

        Class pgrid
            Inherits System.Windows.Forms.PropertyGrid

            Private ac As Evvono.Win32.Shell.AutoComplete.ShellAutoComplete

            ''' <summary>
            ''' The grid's own edit box, wherever the grid's layout puts it (Mono nests it deeper
            ''' than .NET).
            ''' </summary>
            Private Shared Function EditBox(ByVal c As System.Windows.Forms.Control) As System.Windows.Forms.Control
                ' Depth-first search that returns the first TextBox found, either the control
                ' itself or its first match among descendants. If no TextBox exists anywhere, the
                ' function falls through and returns Nothing.
                If TypeOf c Is System.Windows.Forms.TextBox Then Return c
                For Each child As System.Windows.Forms.Control In c.Controls
                    EditBox = EditBox(child)
                    If EditBox IsNot Nothing Then Return EditBox
                Next
            End Function

            Protected Overrides Sub OnSelectedGridItemChanged(ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs)
                ' Only real property rows are handled. Selecting a category row leaves the
                ' autocomplete state as it was.
                If e.NewSelection.GridItemType = System.Windows.Forms.GridItemType.Property Then
                    If ac Is Nothing Then
                        ' Created once, on the first property selection, and reused. It attaches
                        ' to the handle of the grid's edit box.
                        ac = New Evvono.Win32.Shell.AutoComplete.ShellAutoComplete( _
                          EditBox(Me).Handle, STR.Tool.ListSource, _
                          Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.Suggest _
                            Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.AutoAppend _
                            Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.RecentlyUsed _
                            Or Evvono.Win32.Shell.AutoComplete.AutoCompleteOptions.UseTab)
                    End If
                    ' Autocomplete is on if the property itself carries a matching
                    ' FromStringTableAttribute, or if its type, or any base type, carries one. For
                    ' example, a plain String property with neither attribute disables it.
                    Dim TypeAttributes As Object() = e.NewSelection.PropertyDescriptor.PropertyType.GetCustomAttributes(GetType(Evvono.ComponentModel.FromStringTableAttribute), True)
                    ac.Enabled = e.NewSelection.PropertyDescriptor.Attributes.Matches(New Evvono.ComponentModel.FromStringTableAttribute) OrElse _
                      (Not TypeAttributes Is Nothing AndAlso TypeAttributes.Length > 0)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' The object must be in Items before SelectedItem is assigned, because that assignment
        ''' only selects entries already in the list. A cleared grid empties both the selection and
        ''' the visible text.
        ''' </summary>
        Private Sub _Grid_SelectedObjectsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.SelectedObjectsChanged
            If Me._Grid.SelectedObject IsNot Nothing Then
                If Me.SelObject.Items.IndexOf(Me._Grid.SelectedObject) < 0 Then
                    Me.SelObject.Items.Add(Me._Grid.SelectedObject)
                End If
                Me.SelObject.SelectedItem = Me._Grid.SelectedObject
            Else
                Me.SelObject.SelectedIndex = -1
                Me.SelObject.Text = ""
            End If
        End Sub

        Private Sub SelObject_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelObject.SelectionChangeCommitted
            ' Items hold property objects, so the cast reads BaseObject to reach the actual
            ' control before it is selected.
            With CType(Me.SelObject.SelectedItem, Base.Object.IClassProperties)
                Evvono.Windows.Forms.ResizeHandles.SelectObject(.BaseObject, False)
            End With
        End Sub

        Private Sub SelObject_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelObject.DropDown
            Dim prevSelected As Object = Me.SelObject.SelectedItem, o As Object

            ' Clearing happens before the editor check, so without an editor the drop-down opens
            ' empty.
            Me.SelObject.Items.Clear()
            If Tool.CurrentEditor Is Nothing Then Exit Sub
            With Tool.CurrentEditor
                Dim sorted As New ArrayList(.Items)
                sorted.Sort(New ObjectComparer)

                For Each o In sorted
                    Me.SelObject.Items.Add(CType(o, Base.Object).Properties)
                Next

                Try
                    ' The earlier item may no longer be in the rebuilt list. Any exception from
                    ' restoring it is swallowed, leaving nothing selected.
                    SelObject.SelectedItem = prevSelected
                Catch
                End Try
            End With
        End Sub

        Friend Class BoldComboBox
            Inherits System.Windows.Forms.ComboBox
            Dim FontB As New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Bold)
            Dim FontN As New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Regular)
            Dim FontI As New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Italic)

            Public Sub New()
                MyBase.New()
                ' OwnerDrawFixed routes painting through OnDrawItem. A height of 12 fits the
                ' 7-point fonts below.
                Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
                Me.ItemHeight = 12
                ' Unsorted keeps the path order that SelObject_DropDown inserts.
                Me.Sorted = False
            End Sub

            ''' <summary>
            ''' Walks up Parent while the parent is a Base.Object and joins names with dots. For
            ''' example, "btn" inside "frame", whose own parent is not a Base.Object, gives
            ''' "frame.btn".
            ''' </summary>
            Friend Shared Function GetNameRecursive(ByVal obj As Base.Object.IAbstractProperties) As String
                Dim c As System.Windows.Forms.Control = obj.Parent
                If TypeOf c Is Base.Object Then
                    Return GetNameRecursive(CType(c, Base.Object).Properties) & "." & obj.Name
                Else
                    Return obj.Name
                End If
            End Function

            Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
                ' Index -1 is the edit area with no selection, so only the background and focus
                ' are painted.
                If e.Index < 0 Then
                    e.DrawBackground()
                    e.DrawFocusRectangle()
                    Exit Sub
                End If

                Dim obj As Base.Object.IAbstractProperties = Me.Items(e.Index)

                'Draw Node, first name, next BaseType and last contained in parenthesis of opposite mode of the BaseType '(Derived)'
                e.DrawBackground()
                Try
                    Dim bt As Evvono.ComponentModel.BaseTypes.eBaseTypes = Evvono.ComponentModel.BaseTypes.String2BaseType(obj.BaseType)
                    ' For an unknown type name, only the background is drawn, with no text and no
                    ' focus rectangle.
                    If bt = Evvono.ComponentModel.BaseTypes.eBaseTypes.Invalid_Type Then Exit Sub
                    Dim CanonicalType As String = Evvono.ComponentModel.BaseTypes.BaseType2String(bt), StoredType As String = obj.BaseType

                    ''Get Sizes!
                    Dim wi As System.Drawing.SizeF, wf As System.Drawing.SizeF, wd As System.Drawing.SizeF, MyName As String

                    MyName = GetNameRecursive(obj)
                    wi = e.Graphics.MeasureString(MyName, Me.FontB)
                    e.Graphics.DrawString(MyName, Me.FontB, New System.Drawing.SolidBrush(e.ForeColor), 0, e.Bounds.Top)
                    ' If the stored name matches the canonical spelling of its enum value, the
                    ' entry shows "path type" in italics. Otherwise it shows the canonical name in
                    ' regular type, then the stored name in italic parentheses, each piece placed
                    ' right after the measured width of the one before it.
                    If CanonicalType = StoredType Then
                        e.Graphics.DrawString(" " & StoredType, Me.FontI, New System.Drawing.SolidBrush(e.ForeColor), wi.Width, e.Bounds.Top)
                    Else
                        wf = e.Graphics.MeasureString(" " & CanonicalType, Me.FontN)
                        wd = e.Graphics.MeasureString("(" & StoredType & ")", Me.FontI)
                        e.Graphics.DrawString(" " & CanonicalType, Me.FontN, New System.Drawing.SolidBrush(e.ForeColor), wi.Width, e.Bounds.Top)
                        e.Graphics.DrawString("(" & StoredType & ")", Me.FontI, New System.Drawing.SolidBrush(e.ForeColor), wi.Width + wf.Width, e.Bounds.Top)
                    End If

                    ' Any drawing exception is swallowed, which can leave an entry partly drawn.
                    e.DrawFocusRectangle()
                Catch
                End Try
            End Sub
        End Class

        Class ObjectComparer
            Implements System.Collections.IComparer

            Public Function Compare( _
              ByVal x As Object, _
              ByVal y As Object) _
            As Integer Implements System.Collections.IComparer.Compare

                Dim o1 As String = BoldComboBox.GetNameRecursive(CType(x, Base.Object).Properties)
                Dim o2 As String = BoldComboBox.GetNameRecursive(CType(y, Base.Object).Properties)
                ' String.Compare on dotted paths puts a parent before its children, since "frame"
                ' sorts before "frame.btn".
                Return String.Compare(o1, o2)
            End Function
        End Class

        ReadOnly Property TitlebarName() As String Implements Evvono.Interfaces.ToolbarDlg.TitlebarName
            Get
                Return "Properties"
            End Get
        End Property

        ReadOnly Property ToolbarIconImageIndex() As Integer Implements Evvono.Interfaces.ToolbarDlg.ToolbarIconImageIndex
            Get
                Return 1
            End Get
        End Property

        ReadOnly Property ToolbarIconImageList() As System.Windows.Forms.ImageList Implements Evvono.Interfaces.ToolbarDlg.ToolbarIconImageList
            Get
                ' Borrows the toolbar dialog's image list, so both dialogs pick their icons from
                ' one list; index 1 is this dialog's icon.
                Return Tool.ToolBar.imlTb
            End Get
        End Property

    End Class
End Namespace
