Imports DLG
Imports DLG.Base
Imports Evvono.ComponentModel
Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.Drawing
Imports Evvono.Windows.Forms

''' <summary>
''' The property jobs of the Dialog Resource tool: values edited on the selected controls, as the
''' Properties window sets them, saved and read back.
''' </summary>
Public Class PropertyJobTests

    <Fact>
    Public Sub ThePropertiesWindowListsEveryPropertyInItsCategoryAndTheObjectListPicksAnother()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim label As Base.Object = d.Add(eBaseTypes.Label)
                   ' The expected rows come from the label's own type descriptor. They are
                   ' filtered to browsable properties and written as "Category: DisplayName", with
                   ' the name in brackets where ParenthesizePropertyNameAttribute is set, as the
                   ' PropertyGrid shows "(Name)". Both lists are sorted, so only their contents
                   ' are compared, not the grid's order.
                   Dim expected As String() = CType(label.Properties, ComponentModel.ICustomTypeDescriptor).GetProperties(New Attribute() {ComponentModel.BrowsableAttribute.Yes}) _
                       .Cast(Of ComponentModel.PropertyDescriptor)().Select(Function(p) p.Category & ": " & If(p.Attributes.Contains(New ComponentModel.ParenthesizePropertyNameAttribute(True)), "(" & p.DisplayName & ")", p.DisplayName)) _
                       .OrderBy(Function(s) s).ToArray()
                   ' Each row of the grid carries a category label and its GridItems, so every
                   ' shown property is prefixed by its category's label to match the expected
                   ' form.
                   Dim shown As String() = d.Rows().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)().Select(Function(r) c.Label & ": " & r.Label)).OrderBy(Function(s) s).ToArray()
                   Assert.Equal(expected, shown)
                   ' A new label's text colours are the defaults, which the window shows as unchanged.
                   Dim descriptors As ComponentModel.PropertyDescriptorCollection = CType(label.Properties, ComponentModel.ICustomTypeDescriptor).GetProperties()
                   ' ShouldSerializeValue returning False is what lets the grid show a value as
                   ' unchanged, so both colour descriptors must report False on a fresh label.
                   Assert.All({"Text_Color_Normal", "Text_Color_Disabled"}, Sub(n) Assert.False(descriptors(n).ShouldSerializeValue(label.Properties), n))
                   ' The object list offers the editor's objects and selects the one picked.
                   Dim list As System.Windows.Forms.ComboBox = Assert.Single(UI.All(Of System.Windows.Forms.ComboBox)(CType(d.Tool.Toolbars(1), Control)))
                   ' Calling the protected OnDropDown raises DropDown as opening the list would;
                   ' the two items expected afterwards are the two objects added, the dialog and
                   ' the label.
                   GetType(System.Windows.Forms.ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, New Object() {EventArgs.Empty})
                   Assert.Equal(2, list.Items.Count)
                   list.SelectedItem = dialog.Properties
                   ' Setting SelectedItem in code does not raise SelectionChangeCommitted, so the
                   ' protected OnSelectionChangeCommitted is invoked to raise it as a user's pick
                   ' would.
                   GetType(System.Windows.Forms.ComboBox).GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, New Object() {EventArgs.Empty})
                   Assert.Same(dialog.Properties, d.Grid.SelectedObject)
                   ' The pick also moves the selection: a single set of resize handles is left,
                   ' anchored on the dialog.
                   Assert.Same(dialog, Assert.Single(ResizeHandles.All()).CurrentAnchoredObject)
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ValuesPickedInThePropertiesWindowMarkTheDialogUnsavedAndComeBack()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.VScrollbar)
                   d.Save()
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim list As ListBox.ClassProperties = CType(d.Add(eBaseTypes.ListBox).Properties, ListBox.ClassProperties)
                   ' Saving just before the edit makes Saved true, so the False read after typing
                   ' can only come from the typed value.
                   d.Save()
                   ' Selecting the list box puts its rows, Vertical ScrollBar among them, in the
                   ' Properties window for the value typed next.
                   ResizeHandles.SelectObject(list.BaseObject)
                   d.Type("Vertical ScrollBar", "VScrollbar1")
                   Assert.False(d.Editor.Saved)
                   ' The dialog is selected again so the new label is added to the dialog, not
                   ' inside the list box.
                   ResizeHandles.SelectObject(dialog)
                   Dim label As Label.ClassProperties = CType(d.Add(eBaseTypes.Label).Properties, Label.ClassProperties)
                   ' The colour editor offers the System choice where the property allows it.
                   Dim tabs As New List(Of String)
                   ' Only the tab captions of the Disabled Color editor are collected; that
                   ' property's editor has no System tab.
                   d.DropDown("Disabled Color", Sub(editor) tabs.AddRange(UI.All(Of System.Windows.Forms.TabPage)(editor).Select(Function(t) t.Text)))
                   Assert.DoesNotContain("System", tabs)
                   d.DropDown("Normal Color", Sub(editor)
                                                  Dim tab As TabControl = UI.All(Of TabControl)(editor).Single()
                                                  ' On the Normal Color editor the System tab is
                                                  ' chosen and Transparent is picked from its list
                                                  ' box; the next assert shows the pick alone sets the
                                                  ' label's Color_Normal.
                                                  tab.SelectedTab = tab.TabPages.Cast(Of System.Windows.Forms.TabPage)().Single(Function(t) t.Text = "System")
                                                  UI.All(Of System.Windows.Forms.ListBox)(tab.SelectedTab).Single().SelectedItem = "Transparent"
                                              End Sub)
                   Assert.Equal(UIColor.eColorType.Transparent, label.Color_Normal.ColorType)
                   ' Saving again means the unsaved flag checked after the custom-property change
                   ' reflects only that change.
                   d.Save()
                   ' The collection editor refills the custom properties in place.
                   label.CustomProperties.Clear()
                   ' The same collection is cleared and refilled, not replaced, yet Saved still
                   ' turns False, so edits inside the collection mark the dialog unsaved.
                   label.CustomProperties.Add(New CustomProperty("Speed", "slow"))
                   Assert.False(d.Editor.Saved)
                   ' The names are kept because the reloaded container finds its children by name
                   ' through Controls(name).
                   Dim listName As String = list.Name, labelName As String = label.Name, dialogName As String = dialog.Properties.Name
                   d.Save()
                   d.Close()

                   ' A second Dialogs over the same folder sees only what was written to disk; the
                   ' first item Open returns is the dialog's container control.
                   Dim again As New Dialogs(d.Folder)
                   Dim loaded As Control = CType(again.Open(dialogName).Items(0), Control)
                   list = CType(CType(loaded.Controls(listName), Base.Object).Properties, ListBox.ClassProperties)
                   ' The list's scroll bar reference comes back as the name that was typed,
                   ' VScrollbar1.
                   Assert.Equal("VScrollbar1", list.VScrollBar.ToString)
                   label = CType(CType(loaded.Controls(labelName), Base.Object).Properties, Label.ClassProperties)
                   Assert.Equal(UIColor.eColorType.Transparent, label.Color_Normal.ColorType)
                   ' After the clear only the property added last is left, so index 0 holds its
                   ' value.
                   Assert.Equal("slow", label.CustomProperties(0).Value)
                   again.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub EditedValuesComeBackAfterSaveAndReload()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim label As Label.ClassProperties = CType(d.Add(eBaseTypes.Label).Properties, Label.ClassProperties)
                   ' Setting Text_String leaves a string-table ID in label.Text, as the STR.Tool
                   ' lookup below confirms.
                   label.Text_String = "Hello"
                   ResizeHandles.SelectObject(dialog)
                   Dim list As ListBox.ClassProperties = CType(d.Add(eBaseTypes.ListBox).Properties, ListBox.ClassProperties)
                   list.Lines = New String() {"one", "two"}
                   ' The dialog is selected before each Add, so the list box and the tabbed
                   ' control sit beside the label in the dialog.
                   ResizeHandles.SelectObject(dialog)
                   Dim tabs As Tabbed.ClassProperties = CType(d.Add(eBaseTypes.Tabbed).Properties, Tabbed.ClassProperties)
                   ' Tabs is set to 2 before the two names are given, one Entry for each tab.
                   tabs.Tabs = 2
                   Dim names As Entry() = {New Entry, New Entry}
                   names(0).Text = "First"
                   names(1).Text = "Second"
                   tabs.TabNamesArray = names
                   Dim labelName As String = label.Name, listName As String = list.Name, tabsName As String = tabs.Name
                   ' The texts are string-table IDs; the string table itself is the String Table tool's file.
                   Dim textID As Integer = label.Text, tabIDs As Integer() = names.Select(Function(e) e.ID).ToArray()
                   Assert.Equal("Hello", STR.Tool.String(textID))
                   ' Each Entry gets its own string-table ID, so the two tab names are told apart
                   ' by ID.
                   Assert.NotEqual(tabIDs(0), tabIDs(1))
                   d.Save()
                   d.Close()

                   Dim again As New Dialogs(d.Folder)
                   ' "Container1" is the name the first container took, and the dialog is opened
                   ' by that name.
                   Dim loaded As Control = CType(again.Open("Container1").Items(0), Control)
                   label = CType(CType(loaded.Controls(labelName), Base.Object).Properties, Label.ClassProperties)
                   ' The reloaded label holds the same ID, not a text, so the saved dialog refers
                   ' into the string table.
                   Assert.Equal(textID, label.Text)
                   list = CType(CType(loaded.Controls(listName), Base.Object).Properties, ListBox.ClassProperties)
                   Assert.Equal(New String() {"one", "two"}, list.Lines)
                   ' The list box control shows its lines as child Label controls, one per line
                   ' and in order, and still does so after the reload.
                   Assert.Equal(New String() {"one", "two"}, loaded.Controls(listName).Controls.OfType(Of Label)().Select(Function(r) r.Text).ToArray())
                   tabs = CType(CType(loaded.Controls(tabsName), Base.Object).Properties, Tabbed.ClassProperties)
                   ' The tab names come back as the same IDs in the same order.
                   Assert.Equal(tabIDs, tabs.TabNamesArray.Select(Function(e) e.ID).ToArray())
                   again.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ATabbedShowsAPageLeftWhenItsTabsAreLoweredAndTakesControlsOnIt()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   CType(d.Add(eBaseTypes.Container), Control).Size = New Size(600, 400)
                   Dim tabbed As Control = CType(d.Add(eBaseTypes.Tabbed), Control)
                   ' Active Tab is set to 3 while three tabs exist, so lowering Tabs to 2 next
                   ' takes away the active page.
                   d.Type("Tabs", "3")
                   d.Type("Active Tab", "3")
                   d.Type("Tabs", "2")
                   ' After the lowering, exactly one TabPage stays visible, and its Index is 2.
                   Dim shown As Base.TabPage = All(Of Base.TabPage)(tabbed).Single(Function(p) p.Visible)
                   Assert.Equal(2, CType(shown.Properties, Base.TabPage.ClassProperties).Index)
                   ' With the tabbed control selected, a new button lands on the page that is
                   ' shown.
                   Assert.Same(shown, CType(d.Add(eBaseTypes.Button), Control).Parent)
                   ' A negative count leaves no pages; the page with the button goes while shown.
                   ResizeHandles.SelectObject(CType(tabbed, Base.Object))
                   d.Type("Tabs", "-1")
                   Assert.Empty(All(Of Base.TabPage)(tabbed))
                   ' The bare pages panel draws its frame within itself, the bottom edge too.
                   Dim drawFrame As Boolean = GlobalOptions.DrawDottedFrame
                   ' The option is saved and set back around the drawing, so other tests find it
                   ' as it was.
                   GlobalOptions.DrawDottedFrame = True
                   ' DrawToBitmap renders the panel into a bitmap of the panel's own size, so
                   ' anything drawn outside its bounds is lost.
                   Dim pages As Control = tabbed.Controls("TabPagesPanel"), bmp As New Bitmap(pages.Width, pages.Height)
                   pages.DrawToBitmap(bmp, New Rectangle(Point.Empty, pages.Size))
                   GlobalOptions.DrawDottedFrame = drawFrame
                   ' The last pixel row is scanned from x = 1 to x = Width - 2, leaving out both
                   ' corner columns, and one DarkGray pixel there shows the frame's bottom edge
                   ' lies inside the panel. For a panel 100 wide that is x = 1 through 98.
                   Assert.Contains(Enumerable.Range(1, bmp.Width - 2), Function(x) bmp.GetPixel(x, bmp.Height - 1).ToArgb() = Color.DarkGray.ToArgb())
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub CutCopyPasteAndDeleteSelectedControlsThroughTheEditMenu()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   Dim edt As DLG.Editor = d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim button As Base.Object = d.Add(eBaseTypes.Button)
                   ResizeHandles.DeselectAll()
                   ' With nothing selected Copy is refused; once the button is selected Copy is
                   ' offered.
                   Assert.False(edt.IsCapableOf(Evvono.Interfaces.Tool.Action.Copy))
                   ResizeHandles.SelectObject(button)
                   Assert.True(edt.IsCapableOf(Evvono.Interfaces.Tool.Action.Copy))
                   ' The host is told, so its Paste is enabled at once.
                   Dim pasteOffered As Boolean = False
                   ' The handler is attached before Copy so that the change event raised by that
                   ' Copy is caught along with its new Paste state.
                   AddHandler edt.CapabilitiesChanged, Sub(e) pasteOffered = e.IsCapableOf(Evvono.Interfaces.Tool.Action.Paste)
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Copy)
                   Assert.True(pasteOffered)
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Paste)
                   Dim names As String() = CType(dialog, Control).Controls.OfType(Of Base.Object)().Select(Function(o) o.Properties.Name).OrderBy(Function(n) n).ToArray()
                   ' Paste adds a second button beside the first, named Button2 as the next free
                   ' name.
                   Assert.Equal(New String() {"Button1", "Button2"}, names)
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Cut)
                   ' Cut takes one button away, leaving a single control in the dialog.
                   Assert.Single(CType(dialog, Control).Controls.OfType(Of Base.Object)())
                   ' The dialog itself can be deleted, not copied, and Delete asks first.
                   ResizeHandles.SelectObject(dialog)
                   ' With the dialog itself selected, Copy is refused while Delete stays offered.
                   Assert.False(edt.IsCapableOf(Evvono.Interfaces.Tool.Action.Copy))
                   Assert.True(edt.IsCapableOf(Evvono.Interfaces.Tool.Action.Delete))
                   Dim shown As New List(Of String)
                   UI.Answer("No", shown)
                   edt.DoAction(Evvono.Interfaces.Tool.Action.Delete)
                   ' Delete shows exactly one message before acting, and answering No leaves the
                   ' editor's two items in place.
                   Assert.Single(shown)
                   Assert.Equal(2, edt.Items.Length)
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub TheDialogsMenuAlignsSizesSpacesAndOrdersTheSelectedControlsAndMarksTheDialogUnsaved()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   Dim edt As DLG.Editor = d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   CType(dialog, Control).Size = New Size(400, 300)
                   Dim a As Base.Object = d.Add(eBaseTypes.Label)
                   ' Location and size are set through the properties as text, the form in which
                   ' the Properties window gives them.
                   a.Properties.LocationLeft = "16"
                   ResizeHandles.SelectObject(dialog)
                   Dim b As Base.Object = d.Add(eBaseTypes.Button)
                   b.Properties.LocationLeft = "120"
                   b.Properties.SizeWidth = "40"
                   d.Save()
                   ResizeHandles.SelectObject(a)
                   ' Passing True adds b to the selection that already holds a, instead of
                   ' replacing it.
                   ResizeHandles.SelectObject(b, True)
                   ' Align Lefts is expected to move b to a's Left of 16, a being the control
                   ' selected first.
                   Click(edt.AdditionalMenu, "&Align", "Lefts")
                   ' Each command marks the dialog unsaved, and what it shows is what Save writes.
                   Assert.False(edt.Saved)
                   ' Saving before each command makes the next False come from that command only.
                   d.Save()
                   ResizeHandles.SelectObject(a)
                   ResizeHandles.SelectObject(b, True)
                   Click(edt.AdditionalMenu, "&Make Same Size", "&Width")
                   Assert.False(edt.Saved)
                   ResizeHandles.DeselectAll()
                   Assert.Equal(16, CType(b, Control).Left)
                   ' Make Same Size Width gives b the width of a, both on the control and on its
                   ' Width property.
                   Assert.Equal(CType(a, Control).Width, CType(b, Control).Width)
                   Assert.Equal(CType(a, Control).Width, b.Properties.Width)
                   d.Save()
                   ResizeHandles.SelectObject(a)
                   Click(edt.AdditionalMenu, "&Order", "&Send to Back")
                   Assert.False(edt.Saved)
                   ResizeHandles.DeselectAll()
                   ' In a Controls collection a higher child index lies further back, so with two
                   ' children Send to Back puts a at index 1.
                   Assert.Equal(1, CType(dialog, Control).Controls.GetChildIndex(CType(a, Control)))
                   d.Save()
                   ResizeHandles.SelectObject(a)
                   ResizeHandles.SelectObject(b, True)
                   Click(edt.AdditionalMenu, "&Horizontal Spacing", "&Remove")
                   Assert.False(edt.Saved)
                   ' Align to Grid on a control already at a grid point changes its size alone.
                   a.Properties.LocationTop = "16"
                   a.Properties.SizeWidth = "43"
                   d.Save()
                   ResizeHandles.SelectObject(a)
                   Click(edt.AdditionalMenu, "&Align", "Align to Grid")
                   Assert.False(edt.Saved)
                   ResizeHandles.DeselectAll()
                   ' Bounds are read after deselecting and before saving, then matched by name
                   ' against the reloaded controls.
                   Dim shown As Rectangle() = {CType(a, Control).Bounds, CType(b, Control).Bounds}
                   Dim names As String() = {a.Properties.Name, b.Properties.Name}
                   d.Save()
                   d.Close()

                   Dim again As New Dialogs(d.Folder)
                   Dim loaded As Control = CType(again.Open(dialog.Properties.Name).Items(0), Control)
                   Assert.Equal(shown, names.Select(Function(n) loaded.Controls(n).Bounds).ToArray())
                   ' After Align to Grid, the width of a is a whole number of grid cells.
                   Assert.Equal(0, shown(0).Width Mod GlobalOptions.GridSize.Width)
                   again.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub OptionsTakeEffectAtOnceAndTheGridOptionsStayForTheNextStart()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   Dim edt As DLG.Editor = d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   ' The Draw Grid state is read first so that the toggle can be checked whichever
                   ' way it starts.
                   Dim drawGrid As Boolean = GlobalOptions.DrawGrid
                   Click(edt.AdditionalMenu, "&Options", "&Draw Grid")
                   Assert.Equal(Not drawGrid, GlobalOptions.DrawGrid)
                   Click(edt.AdditionalMenu, "&Options", "&Grid Size", "16 x 16")
                   Assert.Equal(New Size(16, 16), GlobalOptions.GridSize)
                   d.Save()
                   Click(edt.AdditionalMenu, "&Options", "&Workspace Dimensions", "640 x 480")
                   Assert.Equal(New Size(640, 480), GlobalOptions.WorkspaceDimensions)
                   ' Changing the workspace dimensions marks the dialog unsaved, which the save
                   ' just before makes visible.
                   Assert.False(edt.Saved)
                   ' The dialog's parent is 20 pixels larger than the chosen dimensions in each
                   ' direction: 640 + 20 = 660 and 480 + 20 = 500.
                   Assert.Equal(New Size(660, 500), CType(dialog, Control).Parent.Size)
                   ' Init reads the options again, as a new start would, and the toggled Draw Grid
                   ' and the 16 x 16 grid survive it, so both were stored.
                   GlobalOptions.Init()
                   Assert.Equal(Not drawGrid, GlobalOptions.DrawGrid)
                   Assert.Equal(New Size(16, 16), GlobalOptions.GridSize)
                   ' The grid size goes to 8 x 8 and Draw Grid is toggled back to its first state,
                   ' so later starts don't inherit this test's grid.
                   Click(edt.AdditionalMenu, "&Options", "&Grid Size", "8 x 8")
                   Click(edt.AdditionalMenu, "&Options", "&Draw Grid")
                   d.Close()
               End Sub)
    End Sub

End Class
