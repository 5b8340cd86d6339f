' Designer-facing Windows Forms controls: a list box, a label, a horizontal scrollbar, a frame and
' a list item built on the frame. Each control creates a nested ClassProperties object in its
' constructor and exposes it through Properties. OnPaint reads borders, picture and colours from
' that object and draws through ImageLib. A mouse press runs the base handler and then raises
' DesignMouseDown, while the mouse-up and click overrides are empty. The list box fills itself
' with Label rows in RefreshItems, which its constructor, its resize handler and the setters for
' item type, item height and item text all call.
Namespace DLG.Base
    ''' <summary>
    ''' An item type that is a Frame with nothing added, so it is a panel that reports it can hold
    ''' child controls. RefreshItems builds no rows while Item_Type is an embedded ListItem.
    ''' </summary>
    Public Class ListItem
        Inherits DLG.Base.Frame

        Public Sub New(ByVal BaseType As String)
            MyBase.New(BaseType)
        End Sub

    End Class

#Region "ListBox Class"
    ''' <summary>
    ''' Panel that shows one Label child per visible item. The rows and scrollbars are built by
    ''' ClassProperties, and this class only paints the background and forwards mouse presses.
    ''' </summary>
    Public Class ListBox
        Inherits System.Windows.Forms.Panel
        Implements Base.Object

        ''' <summary>
        ''' Raised from OnMouseDown with the same arguments the base handler received.
        ''' </summary>
        Event DesignMouseDown As Base.Object.DesignMouseDownEventHandler Implements Base.Object.DesignMouseDown

        Public Sub New(ByVal BaseType As String)
            ' With these three styles every paint goes through OnPaint into an off-screen buffer,
            ' and the control does no separate background erase.
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)

            ' The ClassProperties constructor already builds rows once, so the properties object
            ' exists before the first Resize event reaches BaseListBox_Resize.
            _Properties = New ClassProperties(Me, BaseType)
            BackColor = System.Drawing.SystemColors.Window

        End Sub

#Region "ClassProperties Interface"
        Private _Properties As ClassProperties
        Public ReadOnly Property Properties() As Base.Object.IClassProperties Implements Base.Object.Properties
            Get
                Return _Properties
            End Get
        End Property

        ''' <summary>
        ''' The list box may sit inside a container, but it reports that it cannot hold controls
        ''' itself.
        ''' </summary>
        Public ReadOnly Property CanBeChild() As Boolean Implements Base.Object.CanBeChild
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property CanBeContainer() As Boolean Implements Base.Object.CanBeContainer
            Get
                Return False
            End Get
        End Property

#End Region

#Region "IObject Interface"

        ''' <summary>
        ''' The base handler runs first, so ordinary MouseDown subscribers see the press before the
        ''' design event is raised.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub

        ''' <summary>
        ''' The override is empty and never calls MyBase.OnMouseUp, so the MouseUp event is not
        ''' raised for this control.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub

        ''' <summary>
        ''' The override is empty and never calls MyBase.OnClick, so the Click event is not raised.
        ''' </summary>
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Required by Base.Object. A mouse-up notification does nothing here.
        ''' </summary>
        Public Sub NotifyMouseUp() Implements Base.Object.NotifyMouseUp

        End Sub

        ''' <summary>
        ''' Draws only the background. The item text comes from the Label children. IIf returns
        ''' Object and evaluates both colours, so the chosen colour is cast back to UIColor, and
        ''' Enabled picks between the normal and disabled colour.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _
                                             _Properties.Picture_Normal_Img, ClientSize, _
                                             CType(IIf(_Properties.Enabled, _Properties.Color_Normal, _Properties.Color_Disabled), Evvono.Drawing.UIColor))
        End Sub
#End Region

        ''' <summary>
        ''' The number of rows depends on the panel height, so every resize tears the rows down and
        ''' builds them again.
        ''' </summary>
        Private Sub BaseListBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            _Properties.RefreshItems()
        End Sub

#Region "Class Properties"
        ''' <summary>
        ''' Editable settings of the list box. It owns the rows in ListItems and the two embedded
        ''' scrollbars, and rebuilds the rows whenever a setting that changes them is assigned.
        ''' </summary>
        Public Class ClassProperties
            Inherits ScrollableContents.IClassProperties

            Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
                MyBase.new(BaseObject, BaseType)
                ' Both bars are created with their default type names. Assigning through the
                ' overridden ScrollBarV and ScrollBarH setters also runs the Show_VScroll and
                ' Show_HScroll rules.
                ScrollBarV = ScrollableContents.Helper.VScrollBarByDef( _
                    New Embedded.VScrollbar(Evvono.ComponentModel.BaseTypes.DefaultTypeStr(Evvono.ComponentModel.BaseTypes.eBaseTypes.VScrollbar)))
                ScrollBarH = ScrollableContents.Helper.HScrollBarByDef( _
                    New Embedded.HScrollbar(Evvono.ComponentModel.BaseTypes.DefaultTypeStr(Evvono.ComponentModel.BaseTypes.eBaseTypes.HScrollbar)))
                ' These match the defaults already applied by the setters: Show makes the vertical
                ' bar visible, and Auto keeps the horizontal bar hidden.
                ScrollBarV.Visible = True
                ScrollBarH.Visible = False
                ' The rows show from the start, as a resize or a reload builds them.
                RefreshItems()
            End Sub

            ''' <summary>
            ''' Removes the previous rows from the panel, then creates one Label row for each item
            ''' that fits in the height, starting at item 0. Only the first count items ever get a
            ''' row.
            ''' </summary>
            Friend Sub RefreshItems()
                If Not ListItems Is Nothing Then
                    For Each ctrl As Base.Label In ListItems
                        BaseControl.Controls.Remove(ctrl)
                    Next
                End If

                ' Rows are built when Item_Type is Nothing or anything other than an embedded
                ' ListItem, because TypeOf on Nothing is False. The item array must also hold at
                ' least one entry. Otherwise the old rows are removed and none are added.
                If Not TypeOf Item_Type Is Embedded.ListItem AndAlso Not _Items Is Nothing AndAlso _Items.Length > 0 Then
                    Dim def As String
                    Dim count As Integer
                    ' An embedded Label type supplies its own definition name through ToString.
                    ' Any other type falls back to the default Label definition.
                    If TypeOf Item_Type Is Embedded.Label Then
                        def = _ItemType.ToString
                    Else
                        def = Evvono.ComponentModel.BaseTypes.DefaultTypeStr(Evvono.ComponentModel.BaseTypes.eBaseTypes.Label)
                    End If
                    ' VB's / divides as floating point, so a partial last row still gets a row.
                    ' For example, a height of 100 with Item_Height 16 gives 6.25, rounded up to 7
                    ' rows. With only 3 items the count is clamped to 3.
                    count = CInt(Math.Ceiling(BaseControl.Height / Item_Height))
                    If count > _Items.Length Then count = _Items.Length
                    ' Replaces the array, so ListItems holds only the rows of this build for the
                    ' next call to remove.
                    ReDim ListItems(count - 1)
                    For i As Integer = 0 To count - 1
                        ' Each row is created and initialised from the same definition name, so
                        ' every row shares the item type's settings.
                        ListItems(i) = CType(Instancer.GetNew(def), Base.Label)
                        Instancer.InitObject(ListItems(i), Instancer.Defs(def), False, False)
                        Dim lblprop As Base.Label.ClassProperties = CType(ListItems(i).Properties, Base.Label.ClassProperties)
                        ' Rows are stacked without gaps. With Item_Height 16, row 2 starts at 32
                        ' and ends at 48.
                        ListItems(i).Top = i * Item_Height
                        ListItems(i).Height = Item_Height
                        ' This Width is the ClassProperties member, not a Label property.
                        ListItems(i).Width = Width
                        ListItems(i).Left = 0
                        ListItems(i).Visible = True
                        ' Row i shows item i passed through STR.Tool.GetID. There is no scroll
                        ' offset here, so the rows always begin at the first item.
                        lblprop.Text = STR.Tool.GetID(_Items(i))
                        lblprop._ReadOnly = True
                    Next
                    ' All rows are added in one call after they are built.
                    BaseControl.Controls.AddRange(ListItems)
                    ' Keeps the scrollbars above the newly added rows in the z-order, so the rows
                    ' never cover them.
                    If Not ScrollBarH Is Nothing Then ScrollBarH.BringToFront()
                    If Not ScrollBarV Is Nothing Then ScrollBarV.BringToFront()
                End If
            End Sub

#Region " ListBox Specific "

#Region "ItemType specific"
            Dim _ItemsObj() As Base.Object
            ''' <summary>
            ''' Backing field of Item_Type. It is read by RefreshItems and by the Items and Lines
            ''' accessors.
            ''' </summary>
            Dim _ItemType As Embedded.IEmbedded

            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Misc), _
            Evvono.ComponentModel.BaseObjectWantedAttribute(Evvono.ComponentModel.BaseTypes.eBaseTypes.Label), _
            Evvono.ComponentModel.BaseObjectWantedAttribute(Evvono.ComponentModel.BaseTypes.eBaseTypes.ListItem), _
            Evvono.ComponentModel.DisplayName("Item Type"), ComponentModel.TypeConverter(GetType(Embedded.TypeConverter))> _
            Public Property Item_Type() As Embedded.IEmbedded
                Get
                    Return _ItemType
                End Get
                Set(ByVal Value As Embedded.IEmbedded)
                    ' The field is stored first so RefreshItems sees the new type. Switching to an
                    ' embedded ListItem leaves the panel with no rows.
                    _ItemType = Value
                    RefreshItems()
                End Set
            End Property
            ''' <summary>
            ''' Height of one row in pixels. It is also the divisor for the row count and the
            ''' vertical scroll rule.
            ''' </summary>
            Dim _Item_Height As Integer = 16
            <Evvono.ComponentModel.DisplayName("Item Height"), _
            Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Layout)> _
            Public Property Item_Height() As Integer
                Get
                    Return _Item_Height
                End Get
                Set(ByVal Value As Integer)
                    ' Zero or a negative value is rejected before it is stored, so the divisions
                    ' in RefreshItems and Show_VScroll never divide by zero or give a negative row
                    ' count.
                    If Value < 1 Then Throw New ArgumentException("Item Height must be greater than zero")
                    _Item_Height = Value
                    RefreshItems()
                End Set
            End Property

#Region "Not visible base properties"
            ' Make all scrollbar properties unreachable 
            <ComponentModel.BrowsableAttribute(False)> _
            Public Overrides Property Picture_Disabled() As Integer
                Get
                End Get
                Set(ByVal Value As Integer)
                End Set
            End Property

            ''' <summary>
            ''' Hidden from the property grid. Assigning the same Show_VScroll value again reruns
            ''' its setter, so a newly assigned bar gets the current visibility rule and is brought
            ''' to the front.
            ''' </summary>
            <Evvono.ComponentModel.DontSave(), System.ComponentModel.BrowsableAttribute(False)> _
            Public Overrides Property ScrollBarV() As VScrollbar
                Get
                    Return MyBase.ScrollBarV
                End Get
                Set(ByVal Value As VScrollbar)
                    MyBase.ScrollBarV = Value
                    Show_VScroll = Show_VScroll
                End Set
            End Property

            ''' <summary>
            ''' Same pattern as ScrollBarV: reassigning Show_HScroll applies the horizontal
            ''' visibility rule to the new bar.
            ''' </summary>
            <Evvono.ComponentModel.DontSave(), System.ComponentModel.BrowsableAttribute(False)> _
            Public Overrides Property ScrollBarH() As HScrollbar
                Get
                    Return MyBase.ScrollBarH
                End Get
                Set(ByVal Value As HScrollbar)
                    MyBase.ScrollBarH = Value
                    Show_HScroll = Show_HScroll
                End Set
            End Property
#End Region
            ''' <summary>
            ''' The three item pictures are only stored. Setting them neither rebuilds nor repaints
            ''' the rows.
            ''' </summary>
            Dim _Picture_NormalItem As Integer = 0
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            Evvono.ComponentModel.DisplayName("Item Normal Picture"), System.ComponentModel.DefaultValueAttribute(0), _
            System.ComponentModel.TypeConverter(GetType(Evvono.ComponentModel.Design.ImageResourceTypeConverter)), _
            System.ComponentModel.Editor(GetType(Evvono.ComponentModel.Design.ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
            Public Overridable Property Picture_NormalItem() As Integer
                Get
                    Return _Picture_NormalItem
                End Get
                Set(ByVal Value As Integer)
                    _Picture_NormalItem = Value
                End Set
            End Property
            Dim _Picture_DisabledItem As Integer = 0
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            Evvono.ComponentModel.DisplayName("Item Disabled Picture"), System.ComponentModel.DefaultValueAttribute(0), _
            System.ComponentModel.TypeConverter(GetType(Evvono.ComponentModel.Design.ImageResourceTypeConverter)), _
            System.ComponentModel.Editor(GetType(Evvono.ComponentModel.Design.ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
            Public Overridable Property Picture_DisabledItem() As Integer
                Get
                    Return _Picture_DisabledItem
                End Get
                Set(ByVal Value As Integer)
                    _Picture_DisabledItem = Value
                End Set
            End Property
            Dim _Picture_HighItem As Integer = 0
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            Evvono.ComponentModel.DisplayName("Item Highlighted Picture"), System.ComponentModel.DefaultValueAttribute(0), _
            System.ComponentModel.TypeConverter(GetType(Evvono.ComponentModel.Design.ImageResourceTypeConverter)), _
            System.ComponentModel.Editor(GetType(Evvono.ComponentModel.Design.ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
            Public Overridable Property Picture_HighItem() As Integer
                Get
                    Return _Picture_HighItem
                End Get
                Set(ByVal Value As Integer)
                    _Picture_HighItem = Value
                End Set
            End Property

            ''' <summary>
            ''' The item colours all start transparent. Their setters store Value.CloneValue and
            ''' rebuild nothing.
            ''' </summary>
            Dim _Color_DisabledItem As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Disabled Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_DisabledItem() As Evvono.Drawing.UIColor
                Get
                    Return _Color_DisabledItem
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_DisabledItem = Value.CloneValue
                End Set
            End Property
            Dim _Color_HighlightItem As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Highlighted Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_HighlightItem() As Evvono.Drawing.UIColor
                Get
                    Return _Color_HighlightItem
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_HighlightItem = Value.CloneValue
                End Set
            End Property
            Dim _Color_SelectedItem As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Selected Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Multimedia), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_SelectedItem() As Evvono.Drawing.UIColor
                Get
                    Return _Color_SelectedItem
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_SelectedItem = Value.CloneValue
                End Set
            End Property

            Dim _Color_DisabledItemText As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Text Disabled Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Lang), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_DisabledItemText() As Evvono.Drawing.UIColor
                Get
                    Return _Color_DisabledItemText
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_DisabledItemText = Value.CloneValue
                End Set
            End Property
            Dim _Color_HighlightItemText As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Text Highlighted Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Lang), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_HighlightItemText() As Evvono.Drawing.UIColor
                Get
                    Return _Color_HighlightItemText
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_HighlightItemText = Value.CloneValue
                End Set
            End Property
            Dim _Color_SelectedItemText As New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Transparent)
            <Evvono.ComponentModel.DisplayName("Item Text Selected Color"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Lang), _
            System.ComponentModel.DefaultValueAttribute(GetType(Evvono.Drawing.UIColor), "")> _
            Public Overridable Property Color_SelectedItemText() As Evvono.Drawing.UIColor
                Get
                    Return _Color_SelectedItemText
                End Get
                Set(ByVal Value As Evvono.Drawing.UIColor)
                    _Color_SelectedItemText = Value.CloneValue
                End Set
            End Property
#End Region
            ''' <summary>
            ''' Only stored. RefreshItems does not read it, so a partial last row is still created
            ''' when this is True.
            ''' </summary>
            Dim _Integral_Height As Boolean = True
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Layout), Evvono.ComponentModel.DisplayName("Integral Height")> _
            Public Property Integral_Height() As Boolean
                Get
                    Return _Integral_Height
                End Get
                Set(ByVal Value As Boolean)
                    _Integral_Height = Value
                End Set
            End Property

            ''' <summary>
            ''' Only stored. Items keep the order in which they were assigned.
            ''' </summary>
            Dim _Sorted As Boolean = False
            <Evvono.ComponentModel.DisplayName("Sorted"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Lang)> _
            Public Property Sorted() As Boolean
                Get
                    Return _Sorted
                End Get
                Set(ByVal Value As Boolean)
                    _Sorted = Value
                End Set
            End Property

            ''' <summary>
            ''' Only stored, with a default of one selected item.
            ''' </summary>
            Dim _Selection_Mode As SelectionMode = SelectionMode.One
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), Evvono.ComponentModel.DisplayName("Selection Mode")> _
            Public Property Selection_Mode() As SelectionMode
                Get
                    Return _Selection_Mode
                End Get
                Set(ByVal Value As SelectionMode)
                    _Selection_Mode = Value
                End Set
            End Property

            ''' <summary>
            ''' SizeGripStyle acts as a three-way switch. Only Show makes the horizontal bar
            ''' visible, while Auto and Hide both hide it. The value is kept even while ScrollBarH
            ''' is Nothing.
            ''' </summary>
            Dim _Show_HScroll As SizeGripStyle = SizeGripStyle.Auto
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), Evvono.ComponentModel.DisplayName("Show HScroll")> _
            Public Property Show_HScroll() As SizeGripStyle
                Get
                    Return _Show_HScroll
                End Get
                Set(ByVal Value As SizeGripStyle)
                    _Show_HScroll = Value
                    If Not ScrollBarH Is Nothing Then
                        Select Case Value
                            Case SizeGripStyle.Auto
                                ScrollBarH.Visible = False
                            Case SizeGripStyle.Hide 'Never
                                ScrollBarH.Visible = False
                            Case SizeGripStyle.Show
                                ScrollBarH.Visible = True
                        End Select
                        ScrollBarH.BringToFront()
                    End If
                End Set
            End Property

            Dim _Show_VScroll As SizeGripStyle = SizeGripStyle.Show
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Behavior), Evvono.ComponentModel.DisplayName("Show VScroll")> _
            Public Property Show_VScroll() As SizeGripStyle
                Get
                    Return _Show_VScroll
                End Get
                Set(ByVal Value As SizeGripStyle)
                    ' Unlike Show_HScroll, the value is stored only when a vertical bar exists. An
                    ' assignment made before ScrollBarV is set is dropped.
                    If Not ScrollBarV Is Nothing Then
                        _Show_VScroll = Value
                        Select Case Value
                            Case SizeGripStyle.Auto 'When needed
                                ' Visible when the items outnumber the rows that fit. With a
                                ' height of 100 and Item_Height 16, 6.25 rows fit: 7 items show
                                ' the bar and 6 items hide it. Nothing as the item array also
                                ' hides it.
                                ScrollBarV.Visible = Not _Items Is Nothing AndAlso _Items.Length > (BaseControl.Height / Item_Height)
                            Case SizeGripStyle.Hide 'Never
                                ScrollBarV.Visible = False
                            Case SizeGripStyle.Show
                                ScrollBarV.Visible = True
                        End Select
                        ScrollBarV.BringToFront()
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Starts as one empty item, so a new list box builds one blank row and Items returns
            ''' an empty string.
            ''' </summary>
            Dim _Items() As String = New String() {""}

            <System.ComponentModel.BrowsableAttribute(False)> _
            Public Property Items() As String
                Get
                    ' The joined text is returned only when Item_Type is Nothing or an embedded
                    ' Label. Any other type reads as an empty string.
                    If Item_Type Is Nothing OrElse TypeOf Item_Type Is Embedded.Label Then
                        Return String.Join(vbLf, _Items)
                    Else
                        Return ""
                    End If
                End Get
                Set(ByVal Value As String)
                    ' Splitting on line feeds reverses the join in the getter. The round trip
                    ' gives the same array only while no item contains a line feed. An empty
                    ' string gives one empty item, and Nothing throws a NullReferenceException.
                    ' As with Lines, the rows are rebuilt.
                    _Items = Value.Split(vbLf)
                    RefreshItems()
                End Set
            End Property

            ''' <summary>
            ''' The same item array as Items, exposed as lines and shown as "Items". It carries
            ''' DontSave, while the hidden Items string does not.
            ''' </summary>
            <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Lang), _
            Evvono.ComponentModel.DontSave(), Evvono.ComponentModel.DisplayName("Items")> _
            Public Property Lines() As String()
                Get
                    ' For any item type other than Nothing or an embedded Label, the getter throws
                    ' instead of returning the array.
                    If Item_Type Is Nothing OrElse TypeOf Item_Type Is Embedded.Label Then Return _Items
                    Throw New ArgumentException("Can't specify for complex item type")
                End Get
                Set(ByVal Value As String())
                    ' Stores the given array reference itself, so later edits to that array change
                    ' the items without a rebuild. Nothing is accepted, and RefreshItems then
                    ' builds no rows.
                    _Items = Value
                    RefreshItems()
                End Set
            End Property
#End Region

            ''' <summary>
            ''' Rows from the last RefreshItems. It stays Nothing until the first build, and the
            ''' next refresh uses it to remove those rows from the panel.
            ''' </summary>
            Dim ListItems() As Base.Label
        End Class
#End Region
    End Class
#End Region

#Region "Basic Class"
    ''' <summary>
    ''' Text control used alone and as a list box row. It paints its own background and then its
    ''' text, and reports that it cannot hold child controls.
    ''' </summary>
    Public Class Label
        Inherits System.Windows.Forms.Label
        Implements Base.Object

        Event DesignMouseDown As Base.Object.DesignMouseDownEventHandler Implements Base.Object.DesignMouseDown

#Region "Design Panel Interface"
        Public Sub New(ByVal BaseType As String)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)
            ' AutoSize is off so the size set by RefreshItems or the designer stays fixed. Text is
            ' cleared before the properties object is created.
            Me.AutoSize = False
            Me.Text = ""
            _Properties = New ClassProperties(Me, BaseType)
            BackColor = System.Drawing.SystemColors.Window
        End Sub

        Private _Properties As ClassProperties
        Public ReadOnly Property Properties() As Base.Object.IClassProperties Implements Base.Object.Properties
            Get
                Return _Properties
            End Get
        End Property

        Public ReadOnly Property CanBeChild() As Boolean Implements Base.Object.CanBeChild
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property CanBeContainer() As Boolean Implements Base.Object.CanBeContainer
            Get
                Return False
            End Get
        End Property

#End Region

#Region "IObject Interface"

        ''' <summary>
        ''' The base handler runs first, then DesignMouseDown is raised with the same arguments.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub

        ''' <summary>
        ''' Empty, with no call to the base method, so neither MouseUp nor Click is raised for a
        ''' label.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Required by Base.Object. It does nothing here.
        ''' </summary>
        Public Sub NotifyMouseUp() Implements Base.Object.NotifyMouseUp

        End Sub

        ''' <summary>
        ''' Paints in two passes: the bordered background first, then the text over it. In each pass
        ''' Enabled picks the normal or disabled colour.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _
                                             _Properties.Picture_Normal_Img, ClientSize, _
                                             CType(IIf(_Properties.Enabled, _Properties.Color_Normal, _Properties.Color_Disabled), Evvono.Drawing.UIColor))
            ' ClientRectangle returns a copy, so shifting it by TextOffset moves only where the
            ' text is drawn, not the control.
            Dim cliRec As Rectangle = ClientRectangle
            cliRec.Offset(_Properties.TextOffset)
            ' Text is placed inside the borders, using the alignment and Multiline setting from
            ' the properties object.
            ImageLib.PaintBorderPositionedText(e.Graphics, Me.Text, Me.Font, _
                                             CType(IIf(_Properties.Enabled, _Properties.Text_Color_Normal, _Properties.Text_Color_Disabled), Evvono.Drawing.UIColor), _
                                             _Properties.TextAlign, _Properties.Borders, cliRec, _Properties.Multiline, True)
        End Sub
#End Region

#Region "Class Properties"
        Public Class ClassProperties
            Inherits TextControl.IClassProperties

            Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
                ' Labels default to vertically centred, left-aligned text, which is how list box
                ' rows show their item.
                TextAlign = ContentAlignment.MiddleLeft
            End Sub

        End Class
#End Region

    End Class
#End Region

#Region "Scroller Controls"
    ''' <summary>
    ''' Horizontal variant of the ScrollBar control with a default size. Its properties report a
    ''' fixed horizontal orientation.
    ''' </summary>
    Public Class HScrollbar
        Inherits ScrollBar

        Public Sub New(ByVal BaseType As String)

            _Properties = New ClassProperties(Me, BaseType)
            ' The default size of 100 by 17 is applied after the properties object exists.
            Size = New System.Drawing.Size(100, 17)
        End Sub

#Region "Class Properties"
        Public Class ClassProperties
            Inherits ScrollBar.IClassProperties

            Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
                MyBase.new(BaseObject, BaseType)
            End Sub


            ''' <summary>
            ''' Always horizontal, whatever other settings are made.
            ''' </summary>
            Public Overrides ReadOnly Property Orientation() As ScrollBar.IClassProperties.ScrollbarOrientation
                Get
                    Return ScrollBar.IClassProperties.ScrollbarOrientation.Horizontal
                End Get
            End Property
        End Class
#End Region


    End Class
#End Region

#Region "Zero Control"
    ''' <summary>
    ''' Plain panel that paints its background and, unlike the list box and the label, reports that
    ''' it can hold child controls. ListItem inherits all of this.
    ''' </summary>
    Public Class Frame
        Inherits System.Windows.Forms.Panel
        Implements Base.Object

        Event DesignMouseDown As Base.Object.DesignMouseDownEventHandler Implements Base.Object.DesignMouseDown

#Region "Design Panel Interface"

        Public Sub New(ByVal BaseType As String)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)
            ' Unlike ListBox and Label, the constructor leaves BackColor at the panel default.
            _Properties = New ClassProperties(Me, BaseType)
        End Sub

        Private _Properties As ClassProperties
        Public ReadOnly Property Properties() As Base.Object.IClassProperties Implements Base.Object.Properties
            Get
                Return _Properties
            End Get
        End Property

        Public ReadOnly Property CanBeChild() As Boolean Implements Base.Object.CanBeChild
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property CanBeContainer() As Boolean Implements Base.Object.CanBeContainer
            Get
                Return True
            End Get
        End Property

#End Region

#Region "IObject Interface"

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
        End Sub

        Public Sub NotifyMouseUp() Implements Base.Object.NotifyMouseUp

        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _
                                             _Properties.Picture_Normal_Img, ClientSize, _
                                             CType(IIf(_Properties.Enabled, _Properties.Color_Normal, _Properties.Color_Disabled), Evvono.Drawing.UIColor))
        End Sub
#End Region

#Region "Class Properties"

        ''' <summary>
        ''' Adds nothing to ScrollableContents.IClassProperties apart from passing the owner and
        ''' type name to the base constructor.
        ''' </summary>
        Public Class ClassProperties
            Inherits ScrollableContents.IClassProperties

            Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
                MyBase.new(BaseObject, BaseType)
            End Sub

        End Class
#End Region
    End Class
#End Region

End Namespace
