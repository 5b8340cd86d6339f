' Implements a tabbed container control: a strip of toggle buttons sits above a panel of pages,
' and one page shows at a time. Pages carry 1-based indexes. Adding a page to TabPages makes the
' ControlAdded handler create a matching TabButton. Any other control dropped there is moved into
' the current page. ClassProperties holds the shared state: ActiveTab decides which button is down
' and which page is visible, and the other setters push names, sizes and button type onto every
' button. While layout is suspended ActiveTab only stores its value, and ResumeLayout reapplies
' names and the active tab.
Imports Evvono.ComponentModel
Imports Evvono.ComponentModel.BaseTypes
Imports Evvono.ComponentModel.EnumCategoryAttribute

Namespace DLG.Base

Public Class Tabbed
Implements [Object]

	Public Event DesignMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements [Object].DesignMouseDown

	Public Sub New(ByVal BaseType As String)
		' Built before InitializeComponent because TabButton's constructor and the ControlAdded
		' handler read _Properties, so it must exist before any page or button is created.
		_Properties = New ClassProperties(Me, BaseType)


		' This call is required by the Win Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		InDesign = False
	End Sub

	Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Looks up the page whose Index equals ActiveTab; if no page matches, the loop ends and the
	''' function returns Nothing.
	''' </summary>
	Protected Friend Function GetCurrentTab() As TabPage
		For Each TM As TabPage In TabPages.Controls
			If CType(TM.Properties, TabPage.ClassProperties).Index = _Properties.ActiveTab Then
				Return TM
			End If
		Next
	End Function

	Public Sub AddPage()
		Dim NewPage As TabPage = New TabPage()
		' The index is set to count + 1 before the page is added, so pages stay numbered 1..n;
		' with two pages the new one gets 3. Because it is nonzero, the ControlAdded handler keeps
		' it and gives the button the same index.
		CType(NewPage.Properties, TabPage.ClassProperties).Index = TabPages.Controls.Count + 1
		NewPage.Dock = DockStyle.Fill
		TabPages.Controls.Add(NewPage)
	End Sub

	''' <summary>
	''' Removes the page and the button whose index equals the current count, so the highest index
	''' is always the one dropped. The page is hidden first: off the Tabbed it has nothing to paint
	''' with. An active tab past the pages left moves to the last of them.
	''' </summary>
	Public Sub RemovePage()
		Dim TM As TabPage
		For Each TM In TabPages.Controls
			If CType(TM.Properties, TabPage.ClassProperties).Index = TabPages.Controls.Count Then
				TM.Visible = False
				TabPages.Controls.Remove(TM)
				Exit For
			End If
		Next
		If _Properties.ActiveTab > TabPages.Controls.Count Then _Properties.ActiveTab = TabPages.Controls.Count
		' The page is already gone here but its button is not, so TabButtons.Controls.Count still
		' equals the removed page's index: with three pages, button 3 is the one dropped.
		Dim T As TabButton
		For Each T In TabButtons.Controls
			If T.Index = TabButtons.Controls.Count Then
				TabButtons.Controls.Remove(T)
				Return
			End If
		Next
	End Sub

#Region " Properties "

	Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
		Get
			Return _Properties
		End Get
	End Property
	Private _Properties As ClassProperties

	''' <summary>
	''' Clicks on the inner button strip and page panel are re-raised as this control's own
	''' MouseDown and as DesignMouseDown, keeping the original sender.
	''' </summary>
	Private Sub OnChildMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabButtons.MouseDown, TabPages.MouseDown
		MyBase.OnMouseDown(e)
		RaiseEvent DesignMouseDown(sender, e)
	End Sub

	Private InDesign As Boolean = True

	Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
		MyBase.OnMouseDown(e)

		RaiseEvent DesignMouseDown(Me, e)
	End Sub

	''' <summary>
	''' Left empty; OnMouseUp and OnClick below also skip MyBase, so this control raises no MouseUp
	''' or Click events of its own.
	''' </summary>
	Protected Overloads Sub NotifyMouseUp() Implements [Object].NotifyMouseUp

	End Sub

	Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)

	End Sub

	Protected Overrides Sub OnClick(ByVal e As System.EventArgs)

	End Sub
#End Region

	''' <summary>
	''' Slots each button by Index - 1, so the indexes must be exactly 1..count. The order is
	''' reversed before re-adding because WinForms docks Left controls starting from the end of the
	''' collection, which puts button 1 at the far left.
	''' </summary>
	Private Sub Reorder()
		Dim Buttons(TabButtons.Controls.Count - 1) As TabButton
		Dim T As TabButton
		For Each T In TabButtons.Controls
			Buttons(T.Index - 1) = T
		Next
		Array.Reverse(Buttons)
		TabButtons.Controls.Clear()
		TabButtons.Controls.AddRange(Buttons)
	End Sub

	Private Sub TabPages_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles TabPages.ControlAdded
		If TypeOf e.Control Is TabPage Then
			Dim NewButton As TabButton
			Dim Page As TabPage = CType(e.Control, TabPage)
			' A page added with no index gets the new count; for example, a third page arriving
			' with Index 0 becomes 3.
			If CType(Page.Properties, TabPage.ClassProperties).Index = 0 Then
				CType(Page.Properties, TabPage.ClassProperties).Index = TabPages.Controls.Count
			End If
			NewButton = New TabButton(Me)
			NewButton.Index = CType(Page.Properties, TabPage.ClassProperties).Index
			TabButtons.Controls.Add(NewButton)
			' Set after the button is added to TabButtons; the setter swaps in a Toggle built for
			' that type.
			NewButton.ButtonType = _Properties.ButtonType
			Reorder()
			' Both self-assignments run their setters: names are padded to the new tab count and
			' copied onto the new button, and the new page is hidden unless it is the active one.
			_Properties.TabNamesArray = _Properties.TabNamesArray
			_Properties.ActiveTab = _Properties.ActiveTab
		ElseIf Not TypeOf e.Control Is Evvono.Windows.Forms.ResizeHandles Then
			' Any other control, except resize handles, is detached and put into the visible page.
			' If there are no pages yet, one is created and made active first.
			e.Control.Parent = Nothing
			If TabPages.Controls.Count = 0 Then
				AddPage()
				_Properties.ActiveTab = 1
			End If
			e.Control.Parent = GetCurrentTab()
		End If
	End Sub

	Private Sub TabPages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPages.Paint
		' Draws the border-resized background picture in Color_Normal, stretched to the page
		' panel's client size.
		ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _Properties.Picture_Normal_Img, TabPages.ClientSize, _Properties.Color_Normal)
	End Sub

#Region " TabButtons "

	''' <summary>
	''' A Left-docked composite of a Toggle and a Right-docked spacer; its Width is always
	''' ButtonsDistance plus the button width.
	''' </summary>
	Private Class TabButton
	Inherits Control

		Private WithEvents Button As Toggle
		Private Sep As New Control
		Private ReadOnly Tab As Tabbed
		Private _Index As Integer

		Public Property Down() As Boolean
			Get
				' The ActiveTab setter drives this to press only the button whose Index matches.
				Return CType(Me.Button.Properties, Toggle.ClassProperties).ToggledState
			End Get
			Set(ByVal Value As Boolean)
				CType(Me.Button.Properties, Toggle.ClassProperties).ToggledState = Value
			End Set
		End Property

		Public Sub New(ByVal Tab As Tabbed)
			Dock = DockStyle.Left
			Me.Tab = Tab
			Sep.Dock = DockStyle.Right

			'Ez a blokk lehetővé teszi a PreviewDesign esetén (amikor nincs teljesen inicializálva az osztály) az önálló példányosítást
			With CType(Tab.Properties, ClassProperties)
				_ButtonType = .ButtonType
				' Safe before Button exists because the SeparatorWidth setter only touches Sep and
				' Width.
				SeparatorWidth = .ButtonsDistance
			End With
			Button = GetBtn()

			Controls.Add(Sep)
			Controls.Add(Button)

			' Width is set again from the stored values after both children are added.
			Width = Tab._Properties.ButtonsDistance + Tab._Properties.ButtonsWidth
		End Sub

		'Ezt a lehetőséget meg kell tartani a tökéletlen elrendezés miatt (meg kell adni előbb az egyik septet aztán az egyiket)
		Public WriteOnly Property ButtonWidth() As Integer
			Set(ByVal Value As Integer)
				' Uses the stored ButtonsDistance for the spacer part, e.g. 75 + 2 = 77.
				' SeparatorWidth does the reverse with the stored ButtonsWidth, so each setter
				' relies on the other value already being stored.
				Width = Tab._Properties.ButtonsDistance + Value
				Button.Width = Value
			End Set
		End Property

		Public WriteOnly Property SeparatorWidth() As Integer
			Set(ByVal Value As Integer)
				Width = Tab._Properties.ButtonsWidth + Value
				Sep.Width = Value
			End Set
		End Property

		Public Property Index() As Integer
			Get
				Return _Index
			End Get
			Set(ByVal Value As Integer)
				_Index = Value
			End Set
		End Property

		Public WriteOnly Property ButtonType() As DLG.Embedded.Toggle
			Set(ByVal Value As DLG.Embedded.Toggle)
				' The old Toggle is replaced by a fresh one from GetBtn, which copies the current
				' Text and ButtonsWidth onto it.
				_ButtonType = Value
				Controls.Remove(Button)
				Button = GetBtn()
				Controls.Add(Button)
			End Set
		End Property

		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal Value As String)
				' Text is kept on the container as well, so GetBtn can copy it onto a replacement
				' button.
				MyBase.Text = Value
				Button.Text = Value
			End Set
		End Property

		Dim _ButtonType As Embedded.Toggle

		Private Function GetSep() As Control
			Dim S As New Control()
			S.Width = Tab._Properties.ButtonsDistance
			S.Dock = DockStyle.Right
			Return S
		End Function

		Private Function GetBtn() As Toggle
			Dim B As Toggle
			' With a button type set, the Toggle is built under that type's name and initialised
			' from Instancer.Defs; otherwise the default Toggle base type is used.
			If Not _ButtonType Is Nothing Then 'Instancing from XML
				B = New Toggle(_ButtonType.ToString)
				Instancer.InitObject(B, Instancer.Defs(_ButtonType.ToString), False, False)
			Else
				B = New Toggle(BaseType2String(eBaseTypes.Toggle))
			End If
			B.Width = Tab._Properties.ButtonsWidth
			B.Dock = DockStyle.Left
			B.Text = Text
			' Read-only, so the toggle state changes only through Down and the ActiveTab setter.
			B.Properties._ReadOnly = True
			Return B
		End Function

		Private Sub Button_DesignMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button.DesignMouseDown
			' The design click is passed to the Tabbed's properties first; then this button's tab
			' becomes active, which sets Down on every button.
			Tab.Properties.OnDesignMouseDown(sender, e)
			Tab._Properties.ActiveTab = _Index
		End Sub

	End Class
#End Region

	Public Class InheritedProperties
	Inherits [Object].IInheritedProperties

		Public Sub New(ByVal BaseProperties As ClassProperties)
			MyBase.New(BaseProperties)
		End Sub

	End Class

	''' <summary>
	''' Settings for the Tabbed shown in the property grid. Most of them read and write the
	''' control's two panels directly rather than storing a copy.
	''' </summary>
	Public Class ClassProperties
	Inherits DLG.PicturedControl.IClassProperties


		Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
			MyBase.New(BaseObject, BaseType)
			_InheritedProperties = New InheritedProperties(Me)

			' Holding the base colour in the WithEvents field routes its ColorChanged events to
			' OnColorChanged.
			ColorNormal = MyBase.Color_Normal
		End Sub

		Private Function TabbedControl() As Tabbed
			Return BaseObject
		End Function

		Public Overrides ReadOnly Property ControlContainer() As System.Windows.Forms.Control.ControlCollection
			Get
				Return TabbedControl.TabPages.Controls
			End Get
		End Property

		Dim _ActiveTab As Integer
		<EnumCategoryAttribute(eCategories.Behavior)> _
		<DisplayName("Active Tab")> _
		Public Property ActiveTab() As Integer
			Get
				Return _ActiveTab
			End Get
			Set(ByVal Value As Integer)
				' With no pages the value is dropped and not stored. While layout is suspended it
				' is stored unclamped and applied by ResumeLayout.
				If ControlContainer.Count = 0 Then Exit Property
				If Not LayoutSuspended Then
					Evvono.Windows.Forms.ResizeHandles.DeselectAll()
					If Value <= 0 Then Value = 1
					' Clamped to the page range: with three pages, 5 becomes 3 and 0 becomes 1.
					If Value > ControlContainer.Count Then Value = ControlContainer.Count

					For Each T As TabButton In TabbedControl.TabButtons.Controls
						T.Down = T.Index = Value
					Next

					For Each M As TabPage In TabbedControl.TabPages.Controls()
						M.Visible = CType(M.Properties, TabPage.ClassProperties).Index = Value
					Next

					' először úgy lett beállítva, hogy ha a megjelenítendő üres volt és nem a szülője volt a jelenleg aktív akkor kijelölte. De már csain a seletedet ürítjük.
					' jelöljük ki a tabot.
					If Not TabbedControl.Parent Is Nothing Then Evvono.Windows.Forms.ResizeHandles.SelectObject(TabbedControl, False)
				End If

				' ez bent marad mert a másik objek propertijei életbevágóan szükségesek
				_ActiveTab = Value
			End Set
		End Property

		<EnumCategoryAttribute(eCategories.Layout)> _
		<DisplayName("Contents Padding")> _
		Public Property ContentsPadding() As ScrollableControl.DockPaddingEdges
			Get
				Return TabbedControl.TabPages.DockPadding
			End Get
			Set(ByVal Value As ScrollableControl.DockPaddingEdges)
				' All is assigned first, since it overwrites every edge; the four edges then set
				' their own values.
				TabbedControl.TabPages.DockPadding.All = value.All
				TabbedControl.TabPages.DockPadding.Left = value.Left
				TabbedControl.TabPages.DockPadding.Top = value.Top
				TabbedControl.TabPages.DockPadding.Right = value.Right
				TabbedControl.TabPages.DockPadding.Bottom = value.Bottom
			End Set
		End Property

		<EnumCategoryAttribute(eCategories.Data), System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), DontSaveAttribute()> _
		Public Property Tabs() As Integer
			Get
				Return TabbedControl.TabPages.Controls.Count
			End Get
			Set(ByVal Value As Integer)
				' Grows with AddPage and shrinks with RemovePage, never below zero pages. Not
				' saved, since it only reflects the page count.
				Do Until Value <= TabbedControl.TabPages.Controls.Count
					TabbedControl.AddPage()
				Loop
				Do Until Value >= TabbedControl.TabPages.Controls.Count OrElse TabbedControl.TabPages.Controls.Count = 0
					TabbedControl.RemovePage()
				Loop
			End Set
		End Property

		<System.ComponentModel.Browsable(False)> _
		Public Property TabNames() As String
			Get
				Dim Result As New ArrayList

				' Serialises only the IDs, e.g. entries with IDs 5, 0, 7 give "5,0,7".
				For I As Integer = 0 To _TabNamesArray.Length - 1
					Result.Add(_TabNamesArray(I).ID.ToString)
				Next
				Return String.Join(",", CType(Result.ToArray(GetType(String)), String()))
			End Get
			Set(ByVal Value As String)
				' Text with a line feed is read as one tab text per line. Otherwise it is a comma
				' list of IDs, and parts that fail CInt become 0, so "3,x" gives IDs 3 and 0.
				If Value.ToLower.IndexOf(ControlChars.Lf) >= 0 Then
					Dim Part() As String = Value.Split(ControlChars.Lf)
					ReDim _TabNamesArray(Part.Length - 1)
					For I As Integer = 0 To Part.Length - 1
						_TabNamesArray(I).Text = Part(I)
					Next
				Else
					Dim Part() As String = Value.Split(","c)
					ReDim _TabNamesArray(Part.Length - 1)
					For I As Integer = 0 To Part.Length - 1
						Try : _TabNamesArray(I).ID = CInt(Part(I))
						Catch : _TabNamesArray(I).ID = 0 : End Try
					Next
				End If
			End Set
		End Property

		WithEvents ColorNormal As Evvono.Drawing.UIColor

		Dim _TabNamesArray() As Entry = {}
		<EnumCategoryAttribute(eCategories.Contents), DontSaveAttribute()> _
		<DisplayName("Tab Buttons Text")> _
		<System.ComponentModel.Editor(GetType(StringtableStringsObjectEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		Public Property TabNamesArray() As Entry()
			Get
				Return _TabNamesArray
			End Get
			Set(ByVal Value As Entry())
				' ez kell mert esetenként listaként kezeljük ezt a tömböt
				Dim Entries As New ArrayList(Value)
				' Pads with empty entries up to the tab count, e.g. three tabs and one entry give
				' three entries. A longer array is kept whole, and buttons past its end keep their
				' text.
				Dim Empty As Entry : Empty.ID = 0
				Do While Entries.Count < Tabs
					Entries.Add(Empty)
				Loop
				_TabNamesArray = Entries.ToArray(Empty.GetType)

				For Each T As TabButton In TabbedControl.TabButtons.Controls
					If T.Index - 1 < _TabNamesArray.Length Then
						T.Text = _TabNamesArray(T.Index - 1).Text
					End If
				Next
			End Set
		End Property

		Dim _ButtonWidth As Integer = 75
		<DisplayName("Buttons Width")> _
		<EnumCategoryAttribute(eCategories.Layout)> _
		Public Property ButtonsWidth() As Integer
			Get
				Return _ButtonWidth
			End Get
			Set(ByVal Value As Integer)
				' Stored before the loop so buttons created later by GetBtn use the new width too.
				_ButtonWidth = Value

				For Each T As TabButton In TabbedControl.TabButtons.Controls
					T.ButtonWidth = Value
				Next
			End Set
		End Property

		Dim _ButtonsDistance As Integer = 2
		<EnumCategoryAttribute(eCategories.Layout)> _
		<DisplayName("Buttons Distance")> _
		Public Property ButtonsDistance() As Integer
			Get
				Return _ButtonsDistance
			End Get
			Set(ByVal Value As Integer)
				_ButtonsDistance = Value

				For Each T As TabButton In TabbedControl.TabButtons.Controls
					T.SeparatorWidth = Value
				Next
			End Set
		End Property

		<EnumCategoryAttribute(eCategories.Layout)> _
		<DisplayName("Buttons Offset Left")> _
		Public Property ButtonsOffsetLeft() As Integer
			Get
				Return TabbedControl.TabButtons.DockPadding.Left
			End Get
			Set(ByVal Value As Integer)
				TabbedControl.TabButtons.DockPadding.Left = Value
			End Set
		End Property

		<EnumCategoryAttribute(eCategories.Layout)> _
		<DisplayName("Frame Offset Top")> _
		Public Property FrameOffsetTop() As Integer
			Get
				' The gap between the bottom of the button strip and the top of the pages, e.g.
				' pages at 30 under a 24-high strip give 6.
				Return TabbedControl.TabPages.Top - TabbedControl.TabButtons.Height
			End Get
			Set(ByVal Value As Integer)
				TabbedControl.TabPages.Top = TabbedControl.TabButtons.Height + Value
			End Set
		End Property

		<EnumCategoryAttribute(eCategories.Layout)> _
		<DisplayName("Buttons Height")> _
		Public Property ButtonsHeight() As Integer
			Get
				Return TabbedControl.TabButtons.Height
			End Get
			Set(ByVal Value As Integer)
				' The gap is read before the height changes and restored after, so the pages move
				' down with the strip. Their height is then fitted to the remaining client area.
				Dim FrameOffset As Integer = FrameOffsetTop
				TabbedControl.TabButtons.Height = Value
				FrameOffsetTop = FrameOffset

				TabbedControl.TabPages.Height = TabbedControl.ClientSize.Height - TabbedControl.TabPages.Top
			End Set
		End Property

		Dim _ButtonType As Embedded.Toggle = Nothing
		<EnumCategoryAttribute(eCategories.Appearance), DisplayName("Tab Buttons"), BaseObjectWanted(eBaseTypes.Toggle)> _
		Public Overridable Property ButtonType() As Embedded.Toggle
			Get
				Return _ButtonType
			End Get
			Set(ByVal Value As Embedded.Toggle)
				_ButtonType = Value

				' kicseréljüka kapcsolókat
				For Each Button As TabButton In TabbedControl.TabButtons.Controls
					Button.ButtonType = _ButtonType
				Next
			End Set
		End Property

		Public Overrides Property Color_Normal() As Evvono.Drawing.UIColor
			Get
				Return MyBase.Color_Normal
			End Get
			Set(ByVal Value As Evvono.Drawing.UIColor)
				' Assigning the WithEvents field also rewires OnColorChanged to the new colour;
				' each page gets the colour now.
				MyBase.Color_Normal = Value
				ColorNormal = Value

				For Each T As Control In TabbedControl.TabPages.Controls
					If TypeOf T Is TabPage Then CType(DirectCast(T, TabPage).Properties, PicturedControl.IClassProperties).Color_Normal = Value
				Next
			End Set
		End Property

		''' <summary>
		''' Covers a colour object changed in place, which the Color_Normal setter would not see.
		''' </summary>
		Private Sub OnColorChanged(ByVal sender As Evvono.Drawing.UIColor) Handles ColorNormal.ColorChanged
			For Each T As Control In TabbedControl.TabPages.Controls
				If TypeOf T Is TabPage Then CType(DirectCast(T, TabPage).Properties, PicturedControl.IClassProperties).Color_Normal = sender
			Next
		End Sub

		Public Overrides Sub ResumeLayout()
			MyBase.ResumeLayout()
			' Reapplies the names and the active tab stored while layout was suspended, so buttons
			' and pages catch up.
			TabNamesArray = _TabNamesArray
			ActiveTab = _ActiveTab
		End Sub

	End Class

	Friend Class DrawnPanel
	Inherits Panel

		Public Sub New()
			MyBase.New()
			' These flags route all painting through Paint into a back buffer, which keeps redraws
			' free of flicker.
			SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
		End Sub

	End Class

End Class

End Namespace
