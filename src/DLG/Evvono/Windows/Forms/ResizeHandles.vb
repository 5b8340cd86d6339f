' Draws a selection frame around each selected design-time object and lets the user move and
' resize it with the mouse or with Ctrl plus the arrow keys, or drag a box to select children.
' Each frame is a sibling control that is Border pixels larger than its object on every side.
' Whenever the frame moves or lays out, the object's bounds are set to the frame's inner
' rectangle, so changing the frame is how the object gets changed. A shared list holds one frame
' per selected object and is the selection itself: SelectObject adds to it, DeselectObject and
' DeselectAll remove from it, and the property grid selection is kept in step. A drag starts in
' StartCapture, which records the edges and the starting positions, runs through Anchors_MouseMove
' and ends in AnchorsMouseUp.
Imports DLG

Namespace Evvono.Windows.Forms

Public Class ResizeHandles

#Region " Fields "

	''' <summary>
	''' Width in pixels of the ring that each frame adds around its object on every side; the
	''' conversions between frame and object rectangles add or subtract it.
	''' </summary>
	Public Shared ReadOnly Border As Int32 = 7
	Public Shared ReadOnly BorderSize As New System.Drawing.Size(Border, Border)

	''' <summary>
	''' None while no drag is in progress; otherwise the set of edges that follow the mouse, where
	''' all four together mean the whole frame moves.
	''' </summary>
	Protected _CurrentMovingPoint As AnchorStyles = AnchorStyles.None
	''' <summary>
	''' The frame's bounds in parent coordinates when the drag began, or, during a box selection,
	''' the rubber-band rectangle in screen coordinates.
	''' </summary>
	Protected _OriginalRectangle As System.Drawing.Rectangle
	''' <summary>
	''' Screen position of the mouse when the drag began; each mouse move is measured from it rather
	''' than from the previous move.
	''' </summary>
	Protected _OriginalMousePosition As System.Drawing.Point
	Protected _InBoxSelection As Boolean = False

	Protected _SelectedObject As Base.Object
	Protected _Moveable As Boolean = True
	Protected _Sizeable As Boolean = True

	''' <summary>
	''' Shared by every instance: one frame per selected object, in selection order, so it holds the
	''' editor's whole selection.
	''' </summary>
	Protected Shared _AllResizeHandles As New ArrayList

#End Region

#Region " Select %% Initialize "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
		pevent.Graphics.FillRectangle(New System.Drawing.SolidBrush(Me.Parent.BackColor), MyBase.ClientRectangle)
	End Sub
	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		' Draws the selection pattern between the full client area and a rectangle inset by twice
		' Border on each side, in the selected control's back color.
		Dim inner As System.Drawing.Rectangle = MyBase.ClientRectangle
		inner.Inflate(-2 * Border, -2 * Border)
		ControlPaint.DrawSelectionFrame(e.Graphics, False, MyBase.ClientRectangle, inner, CType(_SelectedObject, Control).BackColor)
	End Sub

	Public ReadOnly Property CurrentAnchoredObject() As Base.Object
		Get
			Return _SelectedObject
		End Get
	End Property
	'''<summary>Indicates whether or not the object can be moved with this ResizeHandles</summary>
	Public Property Moveable() As Boolean
		Get
			Return _Moveable
		End Get
		Set(ByVal Value As Boolean)
			_Moveable = Value
			' Running the Sizeable setter again refreshes which resize points are enabled, because
			' the left and top points also depend on moveability.
			Sizeable = _Sizeable

			Dim crs As Cursor
			' The drag handles show the move cursor only when the object can be moved.
			If Value Then crs = Cursors.SizeAll Else crs = Cursors.Default
			DragHandleB.Cursor = crs
			DragHandleL.Cursor = crs
			DragHandleR.Cursor = crs
			DragHandleT.Cursor = crs
		End Set
	End Property
	'''<summary>Indicates whether or not the object can be sized with this ResizeHandles</summary>
	'''<remarks>You can only resize if there are no more ResizeHandles loaded</remarks>
	Public Property Sizeable() As Boolean
		Get
			' Resizing needs both this frame's flag and the object's own Sizeable property.
			Return (_Sizeable And _SelectedObject.Properties.Sizeable)
		End Get
		Set(ByVal Value As Boolean)
			' Inherited objects can't be resized, whatever value is asked for.
			If Not _SelectedObject Is Nothing AndAlso _SelectedObject.Properties.Inherited Then Value = False
			_Sizeable = Value
			' Dragging a left or top point shifts the object's location, so those points need the
			' object to be moveable as well as sizeable; the right, bottom and bottom-right points
			' only change its size.
			ResizePointBL.Enabled = (_Moveable And _Sizeable)
			ResizePointL.Enabled = (_Moveable And _Sizeable)
			ResizePointTL.Enabled = (_Moveable And _Sizeable)
			ResizePointT.Enabled = (_Moveable And _Sizeable)
			ResizePointTR.Enabled = (_Moveable And _Sizeable)
			ResizePointR.Enabled = _Sizeable
			ResizePointB.Enabled = _Sizeable
			ResizePointBR.Enabled = _Sizeable
		End Set
	End Property

#End Region

#Region " Anchors control  "

	Public Shared Function All() As ResizeHandles()
		' Returns a snapshot array, so callers can loop over it while the selection changes.
		Return CType(_AllResizeHandles.ToArray(GetType(ResizeHandles)), ResizeHandles())
	End Function
	'''<summary>Returns a list with the objects currently selected</summary>
	'''<remarks>If there are two objects with different parents in the selection, the function returns an empty array</remarks>
	Public Shared ReadOnly Property CopiableObjects() As Base.Object()
		Get
			If _AllResizeHandles.Count = 0 Then Return New Base.Object() {}
			Dim firstparent As Control
			Dim ret As New ArrayList
			For Each ah As ResizeHandles In _AllResizeHandles
				If firstparent Is Nothing Then firstparent = ah.Parent
				If firstparent IsNot ah.Parent Then Return New Base.Object() {}
				' An empty array is also returned as soon as any frame has no object or holds an
				' inherited one.
				If ah._SelectedObject Is Nothing OrElse ah._SelectedObject.Properties.Inherited Then Return New Base.Object() {}
				ret.Add(ah._SelectedObject)
			Next
			Return CType(ret.ToArray(GetType(Base.Object)), Base.Object())
		End Get
	End Property
	'''<summary>Adds resizing capabilities to the specified object</summary>
	Public Shared Sub SelectObject(ByVal in_ObjectToSelect As Base.Object, Optional ByVal Add As Boolean = False)
		' An anchored object is already selected, so nothing changes when it is the single
		' selection or is being added again. Both sides of the And are evaluated.
		If in_ObjectToSelect.Properties.Anchored And (_AllResizeHandles.Count = 1 Or Add) Then Return
		If in_ObjectToSelect.Properties.ReadOnly Then Exit Sub
		' The grid's highlighted row is saved here and put back at the end, so the user stays on
		' the same property; the Try ignores a row that can't be restored.
		Dim currentsel As GridItem = Tool.PropGrid.SelectedGridItem
		If Not Add Then DeselectAll()

		If Not (in_ObjectToSelect Is Nothing) Then
			Dim newanchor As ResizeHandles = New ResizeHandles
			_AllResizeHandles.Add(newanchor)

			' Any multiple selection turns off resizing on every frame, the new one included;
			' DeselectObject turns it back on when one frame is left. This runs before the new
			' frame gets its object, which is why the Sizeable setter checks for Nothing.
			If _AllResizeHandles.Count > 1 Then
				For Each ah As ResizeHandles In _AllResizeHandles
					ah.Sizeable = False
				Next
			End If

			newanchor._SelectedObject = in_ObjectToSelect
			Dim prop As Base.Object.IClassProperties = in_ObjectToSelect.Properties
			' The first component and inherited objects can't be moved.
			newanchor.Moveable = Not (prop.IsFirstComponent Or prop.Inherited)

			Dim newobj As Base.Object.IAbstractProperties = in_ObjectToSelect.Properties
			' For inherited objects the grid shows their inherited properties instead.
			If prop.Inherited Then newobj = prop.InheritedProperties

			If Add Then
				Dim toselect As New ArrayList(Tool.PropGrid.SelectedObjects)
				toselect.Add(newobj)
				Tool.PropGrid.SelectedObjects = toselect.ToArray()
			Else
				Tool.PropGrid.SelectedObject = newobj
			End If

			prop = Nothing

			' Drawing of the editor is frozen while the frame is placed, and released again with
			' IntPtr.Zero.
			Win32.API.User.LockWindowUpdate(Tool.CurrentEditor.Handle)

			Dim anchoredcontrol As Control = in_ObjectToSelect
			' The frame is a sibling of the control, just behind it: its ring shows around the
			' control and clicks on the control reach it, which the window region alone does not
			' give on Mono.
			newanchor.Parent = anchoredcontrol.Parent
			newanchor.Parent.Controls.SetChildIndex(newanchor, newanchor.Parent.Controls.GetChildIndex(anchoredcontrol) + 1)
			in_ObjectToSelect.Properties._CurrentPropertyView = Tool.PropGrid
			in_ObjectToSelect.Properties._ResizeHandles = newanchor
			' The frame is the control's bounds grown by Border on every side: a control at
			' (20,30) sized 100x40 gives a frame at (13,23) sized 114x54. The LocationChanged
			' handler then sets the control to the same inner rectangle.
			newanchor.Bounds = New System.Drawing.Rectangle(anchoredcontrol.Left - ResizeHandles.Border, _
				anchoredcontrol.Top - ResizeHandles.Border, _
				anchoredcontrol.Width + (2 * ResizeHandles.Border), _
				anchoredcontrol.Height + (2 * ResizeHandles.Border))
			newanchor.Visible = True
			anchoredcontrol.Focus()
			If anchoredcontrol.TopLevelControl IsNot Nothing Then anchoredcontrol.TopLevelControl.Focus()
			Tool.CurrentEditor.SelectedObjectsChanged()

			anchoredcontrol = Nothing

			Win32.API.User.LockWindowUpdate(IntPtr.Zero)
		End If

		Try
			If Not (currentsel Is Nothing) Then Tool.PropGrid.SelectedGridItem = currentsel
		Catch
		End Try
	End Sub
	''' <summary>
	''' in_Remove False is used by DeselectAll, which can't remove items from the list while looping
	''' over it and clears the list afterwards.
	''' </summary>
	Protected Shared Sub DeselectObject(ByVal in_Anchors As ResizeHandles, Optional ByVal in_Remove As Boolean = True)
		Dim currentsel As GridItem = Tool.PropGrid.SelectedGridItem

		Win32.API.User.LockWindowUpdate(Tool.CurrentEditor.Handle)

		If in_Remove Then
			Dim newsel As New ArrayList(Tool.PropGrid.SelectedObjects)
			newsel.Remove(in_Anchors._SelectedObject.Properties)
			Tool.PropGrid.SelectedObjects = newsel.ToArray()
		End If

		in_Anchors.Parent.Focus()
		' Clears the object's back-references to this frame and to the grid, which the public
		' DeselectObject depends on.
		If Not in_Anchors._SelectedObject Is Nothing Then
			With in_Anchors._SelectedObject
				.Properties._CurrentPropertyView = Nothing
				.Properties._ResizeHandles = Nothing
			End With
		End If
		in_Anchors._SelectedObject = Nothing
		' Setting Parent to Nothing takes the frame off the form.
		in_Anchors.Parent = Nothing
		in_Anchors.Visible = False

		If in_Remove Then
			_AllResizeHandles.Remove(in_Anchors)
			Try
				' Focus goes to the first object still selected; with an empty list the indexing
				' fails and the Try swallows it.
				CType(_AllResizeHandles(0), ResizeHandles)._SelectedObject.Properties.BaseControl.Focus()
			Catch
			End Try
		End If

		Win32.API.User.LockWindowUpdate(IntPtr.Zero)
		Try
			If Not (currentsel Is Nothing) Then Tool.PropGrid.SelectedGridItem = currentsel
		Catch
		End Try

		' Once back to a single selection, resizing is allowed again.
		If _AllResizeHandles.Count = 1 Then CType(_AllResizeHandles.Item(0), ResizeHandles).Sizeable = True
	End Sub
	'''<summary>Removes resizing capabilities from the specified object</summary>
	Public Shared Sub DeselectObject(ByVal in_ObjectToDeselect As Base.Object)
		' Finds the frame through the back-reference that SelectObject stored in the object's
		' properties.
		DeselectObject(in_ObjectToDeselect.Properties._ResizeHandles)
	End Sub
	'''<summary>Clears the ResizeHandles collection, displaying no ResizeHandles</summary>
	'''<remarks>This method notifies each Base.Control that its ResizeHandles have been removed</remarks>
	Public Shared Sub DeselectAll()
		' The grid is cleared first, then each frame is detached without touching the list, and
		' the list is emptied in one step.
		Tool.PropGrid.SelectedObject = Nothing
		For Each ah As ResizeHandles In _AllResizeHandles
			DeselectObject(ah, False)
		Next
		_AllResizeHandles.Clear()
		Tool.PropGrid.SelectedObjects = Nothing
	End Sub

#End Region

#Region " ResizeHandles and captions resizing and positioning "

	Public Sub StartMoving()
		' For an object that can be a container, this drag draws a selection box instead of moving
		' it.
		StartCapture(AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, Cursors.SizeAll, _SelectedObject.CanBeContainer)
	End Sub
	Protected Sub StartCapture(ByVal in_MovePoint As AnchorStyles, Optional ByVal in_Cursor As Cursor = Nothing, Optional ByVal in_DoBoxSelection As Boolean = False)
		_InBoxSelection = in_DoBoxSelection
		' All four edges together mean the whole frame moves instead of one edge being resized.
		If in_MovePoint = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right) Then
			' A whole-frame move is refused if any selected frame under the same parent can't be
			' moved, since the others would be dragged along with it.
			If Not _InBoxSelection Then
				For Each ah As ResizeHandles In _AllResizeHandles
					If Not ah.Moveable AndAlso ah.Parent Is Me.Parent Then Exit Sub
				Next
			End If
		Else
			' Edge drags need the frame to be sizeable.
			If Not Sizeable Then Exit Sub
		End If

		If in_Cursor Is Nothing Or _InBoxSelection Then
			Cursor = Cursors.Default
		Else
			Cursor = in_Cursor
		End If
		' Releasing any earlier capture and capturing on this frame sends every later mouse move
		' and the mouse up here, even outside the frame.
		Win32.API.User.ReleaseCapture()
		_CurrentMovingPoint = in_MovePoint
		_OriginalMousePosition = Control.MousePosition
		Win32.API.User.SetCapture(Handle)

		If in_DoBoxSelection Then
			' Box selection starts as an empty rectangle at the screen mouse position.
			' DrawReversibleFrame inverts screen pixels, so drawing the same rectangle again
			' erases it.
			_OriginalRectangle = New System.Drawing.Rectangle(_OriginalMousePosition, New System.Drawing.Size(0, 0))
			ControlPaint.DrawReversibleFrame(_OriginalRectangle, CType(_SelectedObject, Control).BackColor, FrameStyle.Dashed)
		Else
			_OriginalRectangle = Bounds
		End If
	End Sub

	''' <summary>
	''' Shadows the base property: this is the inner rectangle in the parent's coordinates, where
	''' the object sits, while MyBase.ClientRectangle is the frame's own client area.
	''' </summary>
	Protected ReadOnly Property ClientRectangle() As System.Drawing.Rectangle
		Get
			Return New System.Drawing.Rectangle(Left + Border, Top + Border, Bounds.Width - 2 * Border, Bounds.Height - 2 * Border)
		End Get
	End Property
	Public Property ClientBounds() As System.Drawing.Rectangle
		Get
			Return New System.Drawing.Rectangle(Bounds.Left + Border, Bounds.Top + Border, Bounds.Width - 2 * Border, Bounds.Height - 2 * Border)
		End Get
		Set(ByVal Value As System.Drawing.Rectangle)
			' Takes an object rectangle and grows it by Border: (10,20) sized 100x50 gives
			' SetBounds(3,13,114,64).
			SetBounds(Value.Left - Border, Value.Top - Border, Value.Width + (2 * Border), Value.Height + (2 * Border))
		End Set
	End Property

	Protected Sub ResizeHandleMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResizePointTL.MouseDown, ResizePointL.MouseDown, ResizePointB.MouseDown, ResizePointT.MouseDown, ResizePointR.MouseDown, ResizePointBR.MouseDown, ResizePointTR.MouseDown, ResizePointBL.MouseDown
		If e.Button = MouseButtons.Left Then
			' Each resize point's Anchor value names the edges it drags; a point anchored Top and
			' Left moves those two edges.
			StartCapture(CType(sender, Control).Anchor, CType(sender, Control).Cursor)
		End If
	End Sub
	Protected Sub DragHandleMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DragHandleT.MouseDown, DragHandleB.MouseDown, DragHandleR.MouseDown, DragHandleL.MouseDown
		If e.Button = MouseButtons.Left Then
			StartCapture(AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, Cursors.SizeAll)
		End If
	End Sub
	Protected Sub Anchors_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
		If _SelectedObject Is Nothing Then Exit Sub
		If Not _CurrentMovingPoint = AnchorStyles.None Then
			Dim newmouseposition As System.Drawing.Point = Control.MousePosition
			Dim movement As System.Drawing.Point
			Dim newbounds As System.Drawing.Rectangle
			Dim oldsize As System.Drawing.Size

			If newmouseposition = _OriginalMousePosition Then Exit Sub
			If _InBoxSelection Then
				' The previous box is erased by drawing it again, then redrawn with a size equal
				' to the mouse offset, which is negative when dragging up or left.
				ControlPaint.DrawReversibleFrame(_OriginalRectangle, CType(_SelectedObject, Control).BackColor, FrameStyle.Dashed)
				newmouseposition.Offset(-_OriginalMousePosition.X, -_OriginalMousePosition.Y)
				_OriginalRectangle = New System.Drawing.Rectangle(_OriginalMousePosition, New System.Drawing.Size(newmouseposition))
				ControlPaint.DrawReversibleFrame(_OriginalRectangle, CType(_SelectedObject, Control).BackColor, FrameStyle.Dashed)
			Else
				movement = newmouseposition
				' Bounds are worked out again from the start of the drag each time, so grid
				' rounding doesn't build up across moves.
				newbounds = _OriginalRectangle
				movement.X += -_OriginalMousePosition.X
				movement.Y += -_OriginalMousePosition.Y

				' The other frames under the same parent are hidden while dragging. Mouse up shows
				' them again. This one stays: hiding it would end its mouse capture on Mono.
				If Not movement.IsEmpty Then
					For Each ah As ResizeHandles In _AllResizeHandles
						If ah.Parent Is Parent AndAlso ah IsNot Me Then ah.Visible = False
					Next
				End If

				oldsize = _SelectedObject.Properties.ParentSize

				' The clamps keep the object inside the parent's size while letting the frame
				' stick out by Border. A frame at X=10 dragged by -30 would reach -20, so movement
				' becomes -17 and the frame stops at -7, with the object at 0.
				If _CurrentMovingPoint And AnchorStyles.Left Then
					If newbounds.X + movement.X < -Border Then
						movement.X = -Border - newbounds.X
					End If
				End If
				If _CurrentMovingPoint And AnchorStyles.Top Then
					If newbounds.Y + movement.Y < -Border Then
						movement.Y = -Border - newbounds.Y
					End If
				End If
				If _CurrentMovingPoint And AnchorStyles.Right Then
					If newbounds.Right + movement.X > oldsize.Width + Border Then
						movement.X = oldsize.Width + Border - newbounds.Right
					End If
				End If
				If _CurrentMovingPoint And AnchorStyles.Bottom Then
					If newbounds.Bottom + movement.Y > oldsize.Height + Border Then
						movement.Y = oldsize.Height + Border - newbounds.Bottom
					End If
				End If

				' A whole-frame move has all four flags set: the left step adds movement.X to X
				' and subtracts it from Width, and the right step adds it back, so only the
				' position changes.
				If _CurrentMovingPoint And AnchorStyles.Left Then
					newbounds = New System.Drawing.Rectangle(newbounds.X + movement.X, newbounds.Y, newbounds.Width - movement.X, newbounds.Height)
				End If
				If _CurrentMovingPoint And AnchorStyles.Top Then
					newbounds = New System.Drawing.Rectangle(newbounds.X, newbounds.Y + movement.Y, newbounds.Width, newbounds.Height - movement.Y)
				End If

				If _CurrentMovingPoint And AnchorStyles.Right Then
					newbounds = New System.Drawing.Rectangle(newbounds.X, newbounds.Y, newbounds.Width + movement.X, newbounds.Height)
				End If
				If _CurrentMovingPoint And AnchorStyles.Bottom Then
					newbounds = New System.Drawing.Rectangle(newbounds.X, newbounds.Y, newbounds.Width, newbounds.Height + movement.Y)
				End If

				' Holding Alt inverts the snap-to-grid option for this move.
				If GlobalOptions.SnapToGrid Xor ((System.Windows.Forms.Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then newbounds = AdjustRectWithGrid(newbounds, _CurrentMovingPoint)
				Dim oldbounds As System.Drawing.Rectangle = Bounds
				newbounds = AdjustRectWithMinMax(newbounds)
				' Setting Bounds fires LocationChanged and Layout, which move the object to the
				' new inner rectangle.
				Bounds = newbounds
				If Bounds <> oldbounds Then
					Tool.CurrentEditor.SetUnsaved()
					_SelectedObject.Properties.RecalcRelativeValues()
					If Not _SelectedObject.Properties._CurrentPropertyView Is Nothing Then _SelectedObject.Properties._CurrentPropertyView.Refresh()
				End If

				If _AllResizeHandles.Count > 1 Then
					' The other selected frames under the same parent move by the step this frame
					' actually took after clamping, snapping and the minimum size, measured from
					' its bounds before this move.
					movement = New System.Drawing.Point(Location.X - oldbounds.Location.X, Location.Y - oldbounds.Location.Y)
					If Not movement.IsEmpty Then
						For Each ah As ResizeHandles In _AllResizeHandles
							If ah IsNot Me And ah.Parent Is Parent Then
								ah.Location = New System.Drawing.Point(ah.Location.X + movement.X, ah.Location.Y + movement.Y)
							End If
						Next
					End If
				End If
			End If
		End If
	End Sub

	Protected Sub AnchorsMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
		Win32.API.User.ReleaseCapture()
		If _SelectedObject Is Nothing Then Exit Sub
		_SelectedObject.Properties.RecalcRelativeValues()
		If Not _SelectedObject.Properties._CurrentPropertyView Is Nothing Then _SelectedObject.Properties._CurrentPropertyView.Refresh()
		_CurrentMovingPoint = AnchorStyles.None

		' Shows again the frames that were hidden during the drag.
		For Each ah As ResizeHandles In _AllResizeHandles
			If ah.Parent Is Parent Then ah.Visible = True
		Next
		Cursor = Cursors.Default
		_SelectedObject.NotifyMouseUp()

		If _InBoxSelection Then
			ControlPaint.DrawReversibleFrame(_OriginalRectangle, CType(_SelectedObject, Control).BackColor, FrameStyle.Dashed)
			Dim col As New Collection
			Dim scan_col As Control.ControlCollection
			If TypeOf _SelectedObject Is Base.Tabbed Then
				If CType(_SelectedObject, Base.Tabbed).GetCurrentTab Is Nothing Then Return
				scan_col = CType(_SelectedObject, Base.Tabbed).GetCurrentTab.Controls
			Else
				scan_col = CType(_SelectedObject, Control).Controls
			End If
			' The box is taken into the coordinates of the children it is tested against.
			_OriginalRectangle = scan_col.Owner.RectangleToClient(_OriginalRectangle)
			For Each ctrl As Control In scan_col
				If TypeOf ctrl Is Base.Object AndAlso Not CType(ctrl, Base.Object).Properties.ReadOnly Then
					' A box dragged up or left has a negative size and is turned around: X=100
					' with Width=-40 becomes X=60 with Width=40. After the first child it is
					' already positive.
					If _OriginalRectangle.Width < 0 Then
						_OriginalRectangle.X += _OriginalRectangle.Width
						_OriginalRectangle.Width = -_OriginalRectangle.Width
					End If
					If _OriginalRectangle.Height < 0 Then
						_OriginalRectangle.Y += _OriginalRectangle.Height
						_OriginalRectangle.Height = -_OriginalRectangle.Height
					End If
					' Any overlap selects a child; it doesn't have to be fully inside the box.
					If ctrl.Bounds.IntersectsWith(_OriginalRectangle) Then col.Add(ctrl)
				End If
			Next
			If col.Count > 0 Then
				' Without Ctrl, box selection replaces the current selection; with Ctrl, it adds to it.
				If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then DeselectAll()
				For Each ctrl As Control In col
					' Each hit is added, so more than one hit leaves resizing off on all frames.
					SelectObject(ctrl, True)
				Next
			End If
		End If
	End Sub

	Protected Sub Anchors_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
		If _SelectedObject Is Nothing Then Exit Sub
		' The object always follows its frame.
		CType(_SelectedObject, Control).Bounds = ClientRectangle
		_SelectedObject.Properties.RecalcRelativeValues()
	End Sub
	Protected Sub Anchors_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
		' Layout also runs after a resize, so the object's size is kept in step here as well.
		If Not _SelectedObject Is Nothing AndAlso CType(_SelectedObject, Control).Bounds <> ClientRectangle Then
			CType(_SelectedObject, Control).Bounds = ClientRectangle
			CType(_SelectedObject, Control).Refresh()
			Refresh()
		End If

		' The window region is the frame's client area minus its inner rectangle, a ring Border
		' pixels wide, so only the ring is drawn and takes clicks while the object shows through
		' it.
		Dim exreg As New System.Drawing.Region(MyBase.ClientRectangle)
		Dim inreg As System.Drawing.Rectangle = MyBase.ClientRectangle
		inreg.Inflate(-Border, -Border)
		exreg.Exclude(inreg)
		Dim oldregptr As IntPtr
		Win32.API.User.GetWindowRgn(Me.Handle, oldregptr)
		Win32.API.GDI.DeleteObject(oldregptr)
		Win32.API.User.SetWindowRgn(Handle, exreg.GetHrgn(CreateGraphics), True)
	End Sub

	''' <summary>
	''' Snaps the object's edges, not the frame's, to the grid: Border is added before rounding down
	''' with integer division and taken off after. With a grid of 8, X=13 gives an inner left of 20,
	''' which becomes 16, so X=9.
	''' </summary>
	Public Shared Function AdjustRectWithGrid(ByVal orig As System.Drawing.Rectangle, ByVal ancs As AnchorStyles) As System.Drawing.Rectangle
		Dim ret As System.Drawing.Rectangle = orig
		Dim grid As System.Drawing.Size = GlobalOptions.GridSize
		If ancs And AnchorStyles.Left Then
			Dim l As Integer = ret.X + Border
			Dim r As Integer = ret.Right
			l = (l \ grid.Width) * grid.Width
			ret.X = l - Border
			' With only the left edge dragged, the right edge keeps its place; when Right is also
			' set, as for a move, the width is kept and only the position snaps.
			If Not ancs And AnchorStyles.Right Then ret.Width = r - ret.Left
		ElseIf ancs And AnchorStyles.Right Then
			' With only the right edge dragged, the inner width is snapped: a width of 60 gives an
			' inner 46, which becomes 40, so 54.
			ret.Width = ((ret.Width - (2 * Border)) \ grid.Width) * grid.Width + (2 * Border)
		End If
		If ancs And AnchorStyles.Top Then
			Dim t As Integer = ret.Y + Border
			Dim b As Integer = ret.Bottom
			t = (t \ grid.Height) * grid.Height
			ret.Y = t - Border
			If Not ancs And AnchorStyles.Bottom Then ret.Height = b - ret.Top
		ElseIf ancs And AnchorStyles.Bottom Then
			ret.Height = ((ret.Height - (2 * Border)) \ grid.Height) * grid.Height + (2 * Border)
		End If
		Return ret
	End Function
	Protected Function AdjustRectWithMinMax(ByVal orig As System.Drawing.Rectangle) As System.Drawing.Rectangle
		Dim ret As System.Drawing.Rectangle = orig
		' The minimum is the object's MinBounds plus the ring on both sides.
		Dim minsize As System.Drawing.Size = _SelectedObject.Properties.MinBounds + New System.Drawing.Size(2 * Border, 2 * Border)
		If ret.Width < minsize.Width Then
			' When the left edge is being dragged the frame grows back to the left so the right
			' edge stays put: with a minimum of 54, X=50 and Width=30 become X=26 and Width=54,
			' and the right edge stays at 80.
			If _CurrentMovingPoint And AnchorStyles.Left Then
				ret.X -= minsize.Width - ret.Width
			End If
			ret.Width = minsize.Width
		End If
		If ret.Height < minsize.Height Then
			If _CurrentMovingPoint And AnchorStyles.Top Then
				ret.Y -= minsize.Height - ret.Height
			End If
			ret.Height = minsize.Height
		End If
		Return ret
	End Function
	Protected Sub ShowContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp, DragHandleT.MouseUp, DragHandleB.MouseUp, DragHandleR.MouseUp, DragHandleL.MouseUp
		' A right click on the frame or a drag handle opens the editor's context menu at that
		' screen point; the frame's own mouse up also runs AnchorsMouseUp.
		If e.Button = MouseButtons.Right Then Tool.CurrentEditor.ShowContextMenu(CType(sender, Control).PointToScreen(New System.Drawing.Point(e.X, e.Y)))
	End Sub

	Public Sub KeyMove(ByVal Key As Keys, ByVal AltPressed As Boolean, ByVal ShiftPressed As Boolean)
		' Keyboard moves are ignored while a mouse drag is in progress.
		If _CurrentMovingPoint = AnchorStyles.None Then
			Dim anchor As AnchorStyles
			Dim newbounds As System.Drawing.Rectangle = Bounds
			Dim newdelta As System.Drawing.Size = New System.Drawing.Size(1, 1)
			' Shift means resize, so it checks _Sizeable; a plain move checks _Moveable.
			If Not ShiftPressed And Not _Moveable Then Exit Sub
			If ShiftPressed And Not _Sizeable Then Exit Sub
			Dim oldbounds As System.Drawing.Rectangle = Bounds

			' The step is one pixel, or one grid cell when snapping is on, with Alt inverting the
			' option.
			If GlobalOptions.SnapToGrid Xor AltPressed Then newdelta = GlobalOptions.GridSize

			Select Case Key
				Case Keys.Left
					' Left and Right change the right edge and Up and Down the bottom edge; the
					' anchor only matters when a resize is snapped to the grid.
					anchor = AnchorStyles.Right
					If ShiftPressed Then
						newbounds.Width -= newdelta.Width
					Else
						newbounds.Offset(-newdelta.Width, 0)
					End If
				Case Keys.Up
					anchor = AnchorStyles.Bottom
					If ShiftPressed Then
						newbounds.Height -= newdelta.Height
					Else
						newbounds.Offset(0, -newdelta.Height)
					End If
				Case Keys.Down
					anchor = AnchorStyles.Bottom
					If ShiftPressed Then
						newbounds.Height += newdelta.Height
					Else
						newbounds.Offset(0, newdelta.Height)
					End If
				Case Keys.Right
					anchor = AnchorStyles.Right
					If ShiftPressed Then
						newbounds.Width += newdelta.Width
					Else
						newbounds.Offset(newdelta.Width, 0)
					End If
			End Select

			If GlobalOptions.SnapToGrid Xor AltPressed Then
				If ShiftPressed Then
					newbounds = AdjustRectWithGrid(newbounds, anchor)
				Else
					' A plain move snaps the position and keeps the size.
					newbounds = AdjustRectWithGrid(newbounds, AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
				End If
			End If

			newbounds = AdjustRectWithMinMax(newbounds)
			Bounds = newbounds
			If Bounds <> oldbounds Then
				Tool.CurrentEditor.SetUnsaved()
				_SelectedObject.Properties.RecalcRelativeValues()
				If Not _SelectedObject.Properties._CurrentPropertyView Is Nothing Then _SelectedObject.Properties._CurrentPropertyView.Refresh()
			End If

			If _AllResizeHandles.Count > 1 Then
				Dim movement As System.Drawing.Point = New System.Drawing.Point(Location.X - oldbounds.Location.X, Location.Y - oldbounds.Location.Y)
				If Not movement.IsEmpty Then
					For Each ah As ResizeHandles In _AllResizeHandles
						If ah IsNot Me And ah.Parent Is Parent Then
							ah.Location = New System.Drawing.Point(ah.Location.X + movement.X, ah.Location.Y + movement.Y)
						End If
					Next
				End If
			End If
		End If
	End Sub
	Public Overrides Function PreProcessMessage(ByRef msg As Message) As Boolean
		' Ctrl plus an arrow goes to KeyMove along with the Alt and Shift states. The function has
		' no Return, so it yields False.
		If msg.Msg = Win32.Msg.WM_KEYDOWN Then
			Select Case msg.WParam.ToInt32
				Case CInt(Keys.Left), CInt(Keys.Up), CInt(Keys.Right), CInt(Keys.Down)
					If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
						KeyMove(msg.WParam.ToInt32, (System.Windows.Forms.Control.ModifierKeys And Keys.Alt) = Keys.Alt, (Control.ModifierKeys And Keys.Shift) = Keys.Shift)
					End If
			End Select
		End If
	End Function

#End Region

	''' <summary>
	''' A resize point whose color shows whether it can be dragged: window color when enabled, dark
	''' when the Sizeable setter has disabled it.
	''' </summary>
	Protected Class ResizePoint : Inherits System.Windows.Forms.Label

		Public Sub New()
			MyBase.New()
		End Sub

		Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
			MyBase.OnEnabledChanged(e)
			If MyBase.Enabled Then
				MyBase.BackColor = SystemColors.Window
			Else
				MyBase.BackColor = SystemColors.ControlDark
			End If
		End Sub

	End Class

End Class

End Namespace
