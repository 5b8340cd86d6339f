Imports System.IO
Imports System.Xml
Imports DLG
Imports DLG.Base
Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.Windows.Forms

''' <summary>
''' The jobs of the Dialog Resource tool, each as the program runs it: File > New, the Dialogs
''' toolbar, the selection frames, File > Save and the Workspace tree.
''' </summary>
Public Class DialogJobTests

    ''' <summary>
    ''' Each dialog object here is also a WinForms control, so this gives its position and size in
    ''' its parent's client area, the coordinates that LocationLeft and LocationTop set.
    ''' </summary>
    Private Shared Function Bounds(ByVal obj As Base.Object) As Rectangle
        Return CType(obj, Control).Bounds
    End Function

    <Fact>
    Public Sub NewDialogOpensAnEmptyEditorWhoseFirstControlIsTheDialog()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   ' A new editor starts with no objects and takes its title from the tool until
                   ' its first object exists.
                   Dim edt As Editor = d.NewDialog()
                   Assert.Empty(edt.Items)
                   Assert.Equal("Dialog Resource", edt.Title)
                   ' The first object added to the empty editor is the dialog itself: it is
                   ' flagged as the first component, and the editor's title then follows its name.
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Assert.True(dialog.Properties.IsFirstComponent)
                   Assert.Equal("Container1", edt.Title)
                   ' Nothing has been selected since the dialog was added, and the button is
                   ' expected to land inside it rather than beside it.
                   Dim child As Base.Object = d.Add(eBaseTypes.Button)
                   Assert.Same(dialog, CType(child, Control).Parent)
                   ' Ends the tools and disposes the window, so the next test starts from a fresh
                   ' MOD folder and tool.
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub EveryControlTypeComesInTheDialogWithItsEmbeddedParts()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Control = CType(d.Add(eBaseTypes.Container), Control)
                   dialog.Size = New Size(600, 400)
                   For Each t As eBaseTypes In New eBaseTypes() {eBaseTypes.Label, eBaseTypes.Button, eBaseTypes.Toggle, eBaseTypes.EditBox, eBaseTypes.ComboBox, _
                                                                eBaseTypes.ListBox, eBaseTypes.PictureBox, eBaseTypes.SequenceBox, eBaseTypes.HScrollbar, _
                                                                eBaseTypes.VScrollbar, eBaseTypes.Tabbed, eBaseTypes.Frame}
                       ' Selecting the dialog before each Add makes it the target again, so every
                       ' control is placed directly in the dialog and never inside a Frame or
                       ' Tabbed added before it, as the next assertion checks.
                       ResizeHandles.SelectObject(CType(dialog, Base.Object))
                       Dim obj As Control = CType(d.Add(t), Control)
                       Assert.Same(dialog, obj.Parent)
                       ' Maps the made object back to its enum value, proving the menu item built
                       ' the requested type.
                       Assert.Equal(t, Type2BaseType(CType(obj, Base.Object)))
                       Assert.False(obj.Size.IsEmpty)
                       ' These three types are built from embedded child controls, so each must
                       ' have at least one part, and every part must have a visible area; the
                       ' part's name labels a failing check.
                       If t = eBaseTypes.ComboBox Or t = eBaseTypes.HScrollbar Or t = eBaseTypes.VScrollbar Then
                           ' The edit box and drop button, or the end buttons, tracker and cursor.
                           Assert.True(obj.Controls.Count > 0, t.ToString)
                           Assert.All(obj.Controls.Cast(Of Control)(), Sub(part) Assert.True(part.Width > 0 AndAlso part.Height > 0, part.Name))
                       ElseIf t = eBaseTypes.ListBox Then
                           ' Single throws unless the list holds exactly one vertical scrollbar,
                           ' whose width must be 17 pixels.
                           Assert.Equal(17, obj.Controls.OfType(Of Base.VScrollbar)().Single().Width)
                       ElseIf t = eBaseTypes.Tabbed Then
                           ' Setting Tabs through the object's properties must create the matching
                           ' number of TabPage controls inside it.
                           CType(CType(obj, Base.Object).Properties, Tabbed.ClassProperties).Tabs = 2
                           Assert.Equal(2, All(Of Base.TabPage)(obj).Count)
                       End If
                   Next
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub SelectedControlsMoveAndResizeByKeysAndTheirFrameKeepsThemClickable()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim a As Base.Object = d.Add(eBaseTypes.Label)
                   ResizeHandles.SelectObject(dialog)
                   Dim b As Base.Object = d.Add(eBaseTypes.Button)
                   ' Starting bounds, kept to measure how far each key press moves or resizes the
                   ' controls.
                   Dim a0 As Rectangle = Bounds(a), b0 As Rectangle = Bounds(b)
                   ResizeHandles.SelectObject(a)
                   ' The second argument adds b to the selection instead of replacing a, so one
                   ' frame is expected per selected object.
                   ResizeHandles.SelectObject(b, True)
                   Assert.Equal(2, ResizeHandles.All.Length)
                   ' The frame sits just behind its control, so clicks on the control reach it.
                   Dim frame As ResizeHandles = b.Properties._ResizeHandles
                   ' In a Controls collection a higher child index lies further back, so the
                   ' frame's index being exactly one more than b's puts it directly behind b.
                   Assert.Equal(CType(b, Control).Parent.Controls.GetChildIndex(CType(b, Control)) + 1, frame.Parent.Controls.GetChildIndex(frame))
                   ' With the last flag false the arrow key moves the selection; when it is true
                   ' below, the same key changes the height instead.
                   frame.KeyMove(Keys.Right, False, False)
                   Dim grid As Integer = DLG.GlobalOptions.GridSize.Width
                   Assert.True(DLG.GlobalOptions.SnapToGrid)
                   ' With snapping on, one step takes Left to the next grid line: for a grid of 8
                   ' and a Left of 13 that is 13 + 8 - 5 = 16, and a Left already on 16 goes a
                   ' full step to 24.
                   Assert.Equal(b0.Left + grid - b0.Left Mod grid, Bounds(b).Left)
                   ' Both controls are selected, so a moves by exactly the distance b moved.
                   Assert.Equal(Bounds(b).Left - b0.Left, Bounds(a).Left - a0.Left)
                   ResizeHandles.SelectObject(a)
                   a.Properties._ResizeHandles.KeyMove(Keys.Down, False, True)
                   Assert.Equal(a0.Size.Width, Bounds(a).Width)
                   Assert.True(Bounds(a).Height > a0.Height)
                   ' The stored Height property must follow the control's new height.
                   Assert.Equal(Bounds(a).Height, a.Properties.Height)
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ABoxDraggedOnTheDialogSelectsTheControlsItTouches()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   ' Large enough that a button at (100, 100) lies fully inside the dialog.
                   CType(dialog, Control).Size = New Size(400, 300)
                   Dim button As Base.Object = d.Add(eBaseTypes.Button)
                   button.Properties.LocationLeft = "100"
                   button.Properties.LocationTop = "100"
                   ' Pressed at (20, 20), moved and released at corner, as the frame's mouse events come.
                   Dim drag As Action(Of Point) = Sub(corner)
                                                      ResizeHandles.SelectObject(dialog)
                                                      Dim frame As ResizeHandles = dialog.Properties._ResizeHandles
                                                      ' Cursor.Position takes screen coordinates, hence
                                                      ' PointToScreen; the mouse event arguments below
                                                      ' carry (0, 0), so the drag's points reach the frame
                                                      ' only through the cursor.
                                                      Cursor.Position = CType(dialog, Control).PointToScreen(New Point(20, 20))
                                                      frame.StartMoving()
                                                      Cursor.Position = CType(dialog, Control).PointToScreen(corner)
                                                      For Each handler As String In {"OnMouseMove", "OnMouseUp"}
                                                          ' OnMouseMove and OnMouseUp are protected members of
                                                          ' Control; invoking them through reflection still
                                                          ' runs the frame's overrides, as a real move and
                                                          ' release would.
                                                          GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frame, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
                                                      Next
                                                  End Sub
                   ' A box up to (95, 95) stops short of the button at (100, 100).
                   drag(New Point(95, 95))
                   ' The box from (20, 20) to (95, 95) touches no control, so the dialog stays the
                   ' only selection.
                   Assert.Same(dialog, Assert.Single(ResizeHandles.All()).CurrentAnchoredObject)
                   drag(New Point(101, 101))
                   ' The box now reaches past (100, 100), overlapping the button's corner, so the
                   ' button replaces the dialog as the single selection.
                   Assert.Same(button, Assert.Single(ResizeHandles.All()).CurrentAnchoredObject)
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedDialogComesBackAsSavedWhenTheModIsOpenedAgain()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim dialog As Base.Object = d.Add(eBaseTypes.Container)
                   Dim names As New List(Of String)
                   For Each t As eBaseTypes In New eBaseTypes() {eBaseTypes.ListBox, eBaseTypes.Button, eBaseTypes.EditBox}
                       ResizeHandles.SelectObject(dialog)
                       Dim obj As Base.Object = d.Add(t)
                       ' names.Count is the number added so far, placing the list at (10, 20), the
                       ' button at (40, 30) and the edit box at (70, 40).
                       obj.Properties.LocationLeft = CStr(10 + 30 * names.Count)
                       obj.Properties.LocationTop = CStr(20 + 10 * names.Count)
                       names.Add(obj.Properties.Name)
                   Next
                   ' Deselecting first keeps the selection frames out of the snapshot.
                   ResizeHandles.DeselectAll()
                   ' Moving the list to index 0 brings it to the front, so the Controls order no
                   ' longer matches the order of adding and the comparison also checks that the
                   ' stacking order survives saving.
                   CType(dialog, Control).Controls.SetChildIndex(CType(dialog, Control).Controls(names(0)), 0)
                   ' Each child as its name and bounds, in Controls order.
                   Dim before As String() = CType(dialog, Control).Controls.Cast(Of Control)().Select(Function(c) c.Name & c.Bounds.ToString).ToArray()
                   ' The list's bars and rows, shown or hidden.
                   Dim parts As Func(Of Control, String()) = Function(l) l.Controls.Cast(Of Control)().Select(Function(c) c.GetType().Name & c.Bounds.ToString & c.Visible).OrderBy(Function(t) t).ToArray()
                   Dim listParts As String() = parts(CType(dialog, Control).Controls(names(0)))
                   d.Save()
                   Assert.True(File.Exists(d.File))
                   d.Close()

                   ' Starts the tools again on the same folder, as reopening the MOD does; Open
                   ' double-clicks the saved dialog's Workspace leaf.
                   Dim again As New Dialogs(d.Folder)
                   Dim edt As Editor = again.Open("Container1")
                   ' The editor's first item is the dialog, with the saved children inside it.
                   Dim loaded As Control = CType(edt.Items(0), Control)
                   ResizeHandles.DeselectAll()
                   Assert.Equal(before, loaded.Controls.Cast(Of Control)().Select(Function(c) c.Name & c.Bounds.ToString).ToArray())
                   Assert.Equal(listParts, parts(loaded.Controls(names(0))))
                   again.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedDialogIsATypeWhoseChildrenComeInheritedAndItsBaseCannotBeRenamedOrDeleted()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   Dim baseDialog As Base.Object = d.Add(eBaseTypes.Container)
                   d.Add(eBaseTypes.Button)
                   d.Save()
                   ' Once saved, the dialog is offered among the standard values for the Container
                   ' type, that is, as a base that other dialogs can use.
                   Assert.Contains("Container1", Embedded.TypeConverter.GetStandardValues(eBaseTypes.Container).Cast(Of String)())

                   d.NewDialog()
                   ' Adding with the saved dialog's name builds a dialog derived from it, whose
                   ' first control is the inherited button, keeping the name it had in the base.
                   Dim derived As Base.Object = d.Add(eBaseTypes.Container, "Container1")
                   Dim child As Base.Object = CType(CType(derived, Control).Controls(0), Base.Object)
                   Assert.True(child.Properties.Inherited)
                   Assert.Equal("Button1", child.Properties.Name)
                   d.Save()

                   ' The saved derived dialog depends on the base, so renaming the base throws and
                   ' the message says why.
                   Dim ex As ArgumentException = Assert.Throws(Of ArgumentException)(Sub() baseDialog.Properties.Name = "Renamed")
                   Assert.Contains("depends on it", ex.Message)
                   Dim shown As New List(Of String)
                   ' Two message boxes are expected: the first answered Yes, the second, starting
                   ' with "Delete object", answered OK; afterwards the definition and its leaf are
                   ' still there, so the delete is refused.
                   UI.Answer("Yes", shown)
                   UI.Answer("OK", shown)
                   d.Node("Container1").InvokeKeyDown(d.Tree, New KeyEventArgs(Keys.Delete))
                   Assert.Equal(2, shown.Count)
                   Assert.StartsWith("Delete object", shown(1))
                   Assert.True(DLG.Instancer.Defs.Contains("Container1"))
                   Assert.NotNull(d.Node("Container1"))
                   d.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ADerivedDialogKeepsWhatItsOwnFrameHoldsWhenItsBaseGetsAFrameOfTheSameName()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   ' The base dialog, Container1, holds a frame.
                   d.Add(eBaseTypes.Container)
                   d.Add(eBaseTypes.Frame)
                   d.Save()
                   d.NewDialog()
                   Dim derived As Base.Object = d.Add(eBaseTypes.Container, "Container1")
                   ResizeHandles.SelectObject(derived)
                   ' A frame of the derived dialog's own; the Add right after it puts the button
                   ' inside it.
                   Dim frame As Base.Object = d.Add(eBaseTypes.Frame)
                   Assert.Same(frame, CType(d.Add(eBaseTypes.Button), Control).Parent)
                   d.Save()
                   d.Close()

                   Dim again As New Dialogs(d.Folder)
                   ResizeHandles.SelectObject(again.Open("Container1").Items(0))
                   ' The base, reopened, gets a new frame; it takes the same name as the derived
                   ' dialog's own frame.
                   Assert.Equal(frame.Properties.Name, again.Add(eBaseTypes.Frame).Properties.Name)
                   again.Save()
                   Dim loaded As Control = CType(again.Open(derived.Properties.Name).Items(0), Control)
                   ' After the base is saved, the derived dialog's frame must still hold exactly
                   ' one object, its own button.
                   Assert.Equal("Button1", loaded.Controls(frame.Properties.Name).Controls.OfType(Of Base.Object)().Single().Properties.Name)
                   again.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub DelOnADialogNodeAsksClosesItsEditorAndTheNextSaveLeavesItOut()
        UI.Run(Sub()
                   Dim d As New Dialogs
                   d.NewDialog()
                   d.Add(eBaseTypes.Container)
                   d.Save()
                   ' Kept to check that deleting this dialog asks the tool to close its editor.
                   Dim first As Editor = d.Editor
                   d.NewDialog()
                   d.Add(eBaseTypes.Frame)
                   d.Save()
                   Dim shown As New List(Of String)
                   UI.Answer("Yes", shown)
                   ' Only one prompt comes, answered Yes, and the dialog goes: its editor is
                   ' closed and its leaf leaves the tree.
                   d.Node("Container1").InvokeKeyDown(d.Tree, New KeyEventArgs(Keys.Delete))
                   Assert.Single(shown)
                   Assert.Contains(first, d.Closed)
                   Assert.Null(d.Node("Container1"))
                   ' The current editor is the Frame dialog; a further change and save rewrites
                   ' the file from what is left.
                   ResizeHandles.SelectObject(d.Editor.Items(0))
                   d.Add(eBaseTypes.Label)
                   d.Save()
                   Dim doc As New XmlDocument
                   doc.Load(d.File)
                   ' Only one top-level object, Frame1, must remain in the saved file.
                   Assert.Equal(New String() {"Frame1"}, doc.SelectNodes("/RESOURCES/OBJECT/NAME").Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray())
                   d.Close()
               End Sub)
    End Sub

End Class
