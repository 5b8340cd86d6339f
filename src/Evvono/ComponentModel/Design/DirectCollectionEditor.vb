' Shows a modal dialog for editing a collection: a list box of the members beside a property grid
' for the selected member, with buttons to add, remove and reorder. DirectCollectionEditor owns
' one form and fills its list from the given collection in EditValue. It then shows the form and,
' unless cancelled, builds a new collection of the same runtime type from the list contents. The
' form calls back into the editor's NewItem to create members. The editor sets _Readonly and
' _canreorder before showing, and CalcEnabled turns them into button states.
Imports ShellLib, Evvono.Drawing, System.Reflection, System.Windows.Forms, sd = System.Drawing

Namespace ComponentModel.Design


    '  =【 DirectCollectionEditorForm 】=====================================================================
    Partial Friend Class DirectCollectionEditorForm

        Protected _Editor As DirectCollectionEditor
        Protected Friend _Readonly As Boolean
        Protected Friend _canreorder As Boolean

        Protected Friend Sub New(ByVal Editor As DirectCollectionEditor)
            _Editor = Editor
            InitializeComponent()
            BtnReorderDown.Image = InlineBitmaps.InlineBitmap(InlineBitmaps.Bitmaps.DownArrow)
            BtnReorderUp.Image = InlineBitmaps.InlineBitmap(InlineBitmaps.Bitmaps.UpArrow)
        End Sub

        ''' <summary>
        ''' Button states come from the flags and the selection. Example with 3 items and index 2
        ''' selected: Up is enabled because 2 &gt; 0, and Down is disabled because 2 &lt; 2 fails.
        ''' </summary>
        Protected Friend Sub CalcEnabled()
            BtnAdd.Enabled = Not _Readonly
            BtnRemove.Enabled = Not _Readonly And MembersList.SelectedIndex >= 0
            BtnReorderUp.Enabled = (Not _Readonly) And _canreorder And (MembersList.SelectedIndex > 0)
            BtnReorderDown.Enabled = (Not _Readonly) And _canreorder And _
                    ((MembersList.SelectedIndex >= 0) And (MembersList.SelectedIndex < MembersList.Items.Count - 1))
        End Sub

        Private StopLayout As Boolean = False
        Private Sub MembersList_SelectedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                                    Handles MembersList.SelectedIndexChanged
            If MembersList.SelectedItem Is Nothing Then
                LblProperties.Text = "Properties :"
            Else
                LblProperties.Text = MembersList.SelectedItem.ToString & " Properties :"
            End If
            ' The label is updated even during moves, but while StopLayout is set the grid is not
            ' rebound.
            If StopLayout Then Exit Sub

            ' The current grid row is remembered so that, after the grid switches to another
            ' member, the same property row stays selected where possible.
            Dim gi As GridItem = Properties.SelectedGridItem

            If Properties.SelectedObject IsNot MembersList.SelectedItem Then
                Properties.SelectedObject = MembersList.SelectedItem
            End If

            ' Any exception from restoring the row is swallowed, leaving whatever selection the
            ' grid chose itself.
            Try
                If gi IsNot Nothing AndAlso Properties.SelectedGridItem IsNot gi Then Properties.SelectedGridItem = gi
            Catch
            End Try

            CalcEnabled()
        End Sub

        Private Sub Properties_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) _
                                                                                 Handles Properties.PropertyValueChanged
            ' Removing and reinserting the same object makes the list redraw it with its current
            ' ToString after a property edit. StopLayout keeps the reselection below from
            ' rebinding the grid in between.
            StopLayout = True
            Dim Selected As Object = MembersList.SelectedItem
            Dim id As Int32 = MembersList.SelectedIndex
            MembersList.Items.RemoveAt(id)
            MembersList.Items.Insert(id, Selected)
            MembersList.SelectedIndex = id
            StopLayout = False
            MembersList.Refresh()
        End Sub

        Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
            ' Items.Add returns the new item's index, so selecting it also binds the grid to the
            ' new member.
            MembersList.SelectedIndex = MembersList.Items.Add(_Editor.NewItem)
            CalcEnabled()
            MembersList.Refresh()
        End Sub

        Private Sub BtnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRemove.Click
            Dim index As Int32 = MembersList.SelectedIndex
            MembersList.Items.RemoveAt(index)
            ' The previous item is selected after removal, and removing index 0 selects the new
            ' first item. Example: removing index 3 of 5 selects 2. When the list becomes empty,
            ' nothing is selected.
            If index = 0 Then index = 1
            If MembersList.Items.Count > 0 Then MembersList.SelectedIndex = index - 1
            CalcEnabled()
            MembersList.Refresh()
        End Sub

        Private Sub BtnReorderDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnReorderDown.Click
            ' CalcEnabled disables this button on the last item, so id + 1 stays in range.
            ' Example: id 1 of 4 is removed and reinserted at 2. The grid keeps the same object,
            ' so rebinding is skipped.
            StopLayout = True
            Dim Selected As Object = MembersList.SelectedItem
            Dim id As Int32 = MembersList.SelectedIndex
            MembersList.Items.RemoveAt(id)
            MembersList.Items.Insert(id + 1, Selected)
            MembersList.SelectedIndex = id + 1
            StopLayout = False
            CalcEnabled()
        End Sub

        Private Sub BtnReorderUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnReorderUp.Click
            ' CalcEnabled disables this button at index 0, so id - 1 is never negative.
            StopLayout = True
            Dim Selected As Object = MembersList.SelectedItem
            Dim id As Int32 = MembersList.SelectedIndex
            MembersList.Items.RemoveAt(id)
            MembersList.Items.Insert(id - 1, Selected)
            MembersList.SelectedIndex = id - 1
            StopLayout = False
            CalcEnabled()
        End Sub

        Private Sub MembersList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                                                            Handles MembersList.KeyPress
            ' Typing in the list is forwarded to the property grid, so keystrokes edit the
            ' selected property. A character SendKeys reads as a command goes in braces, where it
            ' stands for itself; Mono's SendKeys refuses braces, brackets and parentheses in any
            ' form, and then the key is not forwarded.
            Properties.Select()
            Try
                SendKeys.Send(System.Text.RegularExpressions.Regex.Replace(New String(e.KeyChar, 1), "[+^%~(){}[\]]", "{$0}"))
            Catch ex As ArgumentException
            End Try
        End Sub

        Private Sub MembersList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) _
                                                                                Handles MembersList.DrawItem
            e.DrawBackground()
            If e.Index > -1 Then
                ' The gutter is wide enough for the digit count of Items.Count, which is at least
                ' 1 whenever an item is drawn. Example: 12 items gives Floor(1.08) + 1 = 2 digits,
                ' so "99" is measured and 4 pixels are added.
                Dim w As Int32 = Math.Floor(Math.Log10(MembersList.Items.Count)) + 1
                w = CInt(e.Graphics.MeasureString(New String("9"c, w), e.Font).Width) + 4
                ControlPaint.DrawButton(e.Graphics, New sd.Rectangle(0, e.Bounds.Top, w, e.Bounds.Height), ButtonState.Normal)
                Dim sf As New sd.StringFormat(sd.StringFormatFlags.NoWrap)
                sf.Alignment = sd.StringAlignment.Center
                sf.LineAlignment = sd.StringAlignment.Center
                ' The zero-based index is drawn centred in a button-styled gutter at the left
                ' edge.
                e.Graphics.DrawString(e.Index.ToString, e.Font, New sd.SolidBrush(SystemColors.ControlText), _
                                      New sd.RectangleF(0, e.Bounds.Top, w, e.Bounds.Height), sf)
                sf.Alignment = sd.StringAlignment.Near
                ' Item text begins 3 pixels right of the gutter and uses the state's fore colour,
                ' so selected items stay readable.
                e.Graphics.DrawString(MembersList.Items.Item(e.Index).ToString, e.Font, _
                                        New sd.SolidBrush(e.ForeColor), _
                                        New sd.RectangleF(w + 3, e.Bounds.Top, e.Bounds.Width - w - 3, e.Bounds.Height), sf)
                ' The focus rectangle covers only the area right of the gutter.
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    ControlPaint.DrawFocusRectangle(e.Graphics, New sd.Rectangle(w, e.Bounds.Top, e.Bounds.Width - w, e.Bounds.Height))
                End If
            End If
        End Sub

    End Class

    '  =【 DirectCollectionEditor 】===========================================================================
    Public Class DirectCollectionEditor

        ''' <summary>
        ''' One form per editor instance is reused across EditValue calls, and its list is cleared
        ''' each time.
        ''' </summary>
        Private MyForm As New DirectCollectionEditorForm(Me)
        Protected Friend _ItemType, _CollectionType As Type

        Public Sub New(ByVal ItemType As Type, Optional ByVal Title As String = Nothing)
            _ItemType = ItemType
            If Title IsNot Nothing Then MyForm.Text = Title
        End Sub

        Public Overridable Function NewItem() As Object
            ' The item type needs a public parameterless constructor; without one GetConstructor
            ' returns Nothing.
            Return _ItemType.GetConstructor(New Type() {}).Invoke(New Object(-1) {})
        End Function

        ''' <summary>
        ''' Gives derived editors direct access to the list items being edited.
        ''' </summary>
        Protected Function List() As ListBox.ObjectCollection
            Return MyForm.MembersList.Items
        End Function

        Public Overridable Function EditValue(ByVal value As ICollection) As ICollection
            MyForm._Readonly = value.GetType.GetInterface("IList") Is Nothing
            MyForm.MembersList.Items.Clear()
            ' The members are copied into the list box, so adding, removing and reordering never
            ' touch the passed collection.
            MyForm.MembersList.Items.AddRange(New ArrayList(value).ToArray)
            If MyForm.MembersList.Items.Count > 0 Then
                MyForm.MembersList.SelectedIndex = 0
            Else : MyForm.CalcEnabled()
            End If
            ' On Cancel the original collection comes back unchanged in membership. The members
            ' are the same objects, though, so property edits made in the grid remain in them.
            If MyForm._Readonly OrElse MyForm.ShowDialog = DialogResult.Cancel Then Return value
            ' A fresh instance of the collection's runtime type is made through its parameterless
            ' constructor and filled in list order.
            Dim ls As IList = value.GetType.GetConstructor(New Type() {}).Invoke(New Object(-1) {})
            Dim item As Object
            For Each item In MyForm.MembersList.Items
                ls.Add(item)
            Next
            Return ls
        End Function

        ''' <summary>
        ''' Only the up and down buttons depend on this flag, through CalcEnabled.
        ''' </summary>
        Public Overridable Property CanReorder() As Boolean
            Get
                Return MyForm._canreorder
            End Get
            Set(ByVal Value As Boolean)
                MyForm._canreorder = Value
            End Set
        End Property

        Public Overridable Property Title() As String
            Get
                Return MyForm.Text
            End Get
            Set(ByVal Value As String)
                MyForm.Text = Value
            End Set
        End Property

    End Class

End Namespace
