' Holds the design-time model for controls on an editing surface: an interface that each
' designable control implements, plus property objects that a property grid edits, which hold a
' control's name, tooltip string ID, custom properties, anchoring and layout. Layout is stored as
' numbers that are pixels or, where the Relativity flags say so, percentages of the parent's size.
' The Left, Top, Width and Height setters turn these numbers into pixels and write them to the
' control's bounds, or to its resize handles' client bounds when handles are attached, while
' RecalcRelativeValues reads the bounds back into stored numbers. Mouse and key events from the
' control drive selection through ResizeHandles and are passed on to the nearest Editor ancestor.
' For bulk assignment, SuspendLayout must come first and ResumeLayout last, so that the stored
' values are applied to the bounds only once.
Imports System.ComponentModel
Imports Evvono.Collections
Imports Evvono.Windows.Forms
Imports System.Text.RegularExpressions
Imports Evvono.ComponentModel

Namespace DLG.Base

  ''' <summary>
  ''' Contract for a designable control: its Properties object, whether it can hold or be placed in
  ''' other objects, and a design-time mouse event that IClassProperties handles through its
  ''' WithEvents field.
  ''' </summary>
  Public Interface [Object]

  Event DesignMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

  ReadOnly Property Properties As IClassProperties

  ReadOnly Property CanBeContainer As Boolean

  ReadOnly Property CanBeChild As Boolean

  Sub NotifyMouseUp()

  ''' <summary>
  ''' Base of the objects shown in the property grid; BaseType is fixed by the constructor and is
  ''' excluded from saving and from the grid.
  ''' </summary>
  MustInherit Class IAbstractProperties
    Inherits ITypeDescriptor

    ''' <summary>
    ''' Matched with IsMatch and IgnoreCase, so lower-case letters are accepted; the whole name must
    ''' match, so it needs at least two characters.
    ''' </summary>
    Protected Const NameRegex As String = "^[A-Z_][A-Z0-9_]+$"

    Public MustOverride Property Name As String

    Public Sub New(ByVal BaseType As String)
      _BaseType = BaseType
    End Sub

    Private _BaseType As String
    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property BaseType() As String
      Get
        Return _BaseType
      End Get
    End Property

    Public MustOverride ReadOnly Property BaseObject() As [Object]

    Public MustOverride ReadOnly Property BaseControl() As Control

    ''' <summary>
    ''' Nearest ancestor that matters to the designer: the walk starts at the control's parent and
    ''' stops at a control whose type name is "ContainerPanel" or that implements an interface named
    ''' "Object". Nothing comes back when no such ancestor exists, for example before the control
    ''' has been added to a form.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Parent() As Control
      Get
        Dim c As Control = BaseControl.Parent
        ' Both checks go by name, so any interface called Object stops the walk, not only this
        ' one.
        Do While Not c Is Nothing AndAlso _
          Not c.GetType.Name = "ContainerPanel" AndAlso _
          c.GetType.GetInterface("Object") Is Nothing

          c = c.Parent
        Loop
        Return c
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Read-only view of another IClassProperties: the name and the layout strings are passed through
  ''' for display only, while tooltip changes are written to the wrapped object.
  ''' </summary>
  MustInherit Class IInheritedProperties
    Inherits IAbstractProperties

    Protected _BaseProperties As IClassProperties

    Public Sub New(ByVal BaseProperties As IClassProperties)
      MyBase.New(BaseProperties.BaseType)
      _BaseProperties = BaseProperties
    End Sub

    <DontSave()> _
    <Browsable(False)> _
    Public Overrides Property Name() As String
      Get
        Return _BaseProperties.Name
      End Get
      Set(ByVal Value As String)
        ' Any rename through this view is refused; the name can only change on the wrapped object.
        Throw New ArgumentException("Can't modify the name of an inherited child control")
      End Set
    End Property

    <ParenthesizePropertyName(True)> _
    <EnumCategory(EnumCategoryAttribute.eCategories.Behavior)> _
    <Evvono.ComponentModel.DisplayName("Name")> _
    Public ReadOnly Property ShowName() As String
      Get
        Return _BaseProperties.Name
      End Get
    End Property

    ''' <summary>
    ''' Is ID for ToolTip string in StringTable
    ''' </summary>
    <Browsable(False)> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property ToolTipText() As Integer
      Get
        Return _BaseProperties.ToolTipText
      End Get
      Set(ByVal Value As Integer)
        _BaseProperties.ToolTipText = Value
      End Set
    End Property

    <Evvono.ComponentModel.DisplayName("ToolTip Text")> _
    <FromStringTable()> _
    <DontSave()> _
    <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
    Public Property ToolTipText_String() As String
      Get
        Return _BaseProperties.ToolTipText_String
      End Get
      Set(ByVal Value As String)
        _BaseProperties.ToolTipText_String = Value
      End Set
    End Property


    ''' <summary>
    ''' The four layout values are the wrapped object's formatted strings, so relative values show
    ''' here with their "%" suffix.
    ''' </summary>
    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> _
    <Evvono.ComponentModel.DisplayName("Location.Left")> _
    Public ReadOnly Property Left() As String
      Get
        Return _BaseProperties.LocationLeft
      End Get
    End Property

    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> _
    <Evvono.ComponentModel.DisplayName("Location.Top")> _
    Public ReadOnly Property Top() As String
      Get
        Return _BaseProperties.LocationTop
      End Get
    End Property

    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> _
    <Evvono.ComponentModel.DisplayName("Size.Width")> _
    Public ReadOnly Property Width() As String
      Get
        Return _BaseProperties.SizeWidth
      End Get
    End Property

    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> _
    <Evvono.ComponentModel.DisplayName("Size.Height")> _
    Public ReadOnly Property Height() As String
      Get
        Return _BaseProperties.SizeHeight
      End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property BaseObject() As [Object]
      Get
        Return _BaseProperties.BaseObject
      End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property BaseControl() As Control
      Get
        Return _BaseProperties.BaseControl
      End Get
    End Property

  End Class


  ''' <summary>
  ''' Full property set of one designable control; it is bound to the control both as [Object] and
  ''' as Control, and it keeps the stored layout numbers in step with the control's bounds.
  ''' </summary>
  MustInherit Class IClassProperties
    Inherits IAbstractProperties
#Region "Constructor/Destructor"
#End Region


    ''' <summary>
    ''' BaseObject is also stored as a Control, so it has to be a Control at run time or the
    ''' assignment fails with a cast error.
    ''' </summary>
    Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)

      MyBase.New(BaseType)

      ' These handlers are added for every instance, and no removal of them appears in this class.
      AddHandler GlobalOptions.WorkspaceDimensionChanged, AddressOf OnWorkspaceDimensionChanged

      AddHandler GlobalOptions.StandardGlobalOptionChanged, AddressOf OnGlobalOptionChanged

      _BaseObject = BaseObject

      _BaseControl = BaseObject

      ' Runs last because it reads Bounds, which needs _BaseControl to be set; a fresh instance
      ' has Relativity None, so plain pixel values are read.
      RecalcRelativeValues()

    End Sub

    ''' <summary>
    ''' The stored values are seeded from the current bounds first, so ResumeLayout gives back the
    ''' bounds for every value the definition leaves unset.
    ''' </summary>
    Public Sub SuspendLayout()
      RecalcRelativeValues()
      _LayoutSuspended = True
    End Sub

    ''' <summary>
    ''' Each self-assignment runs its setter again now that layout is no longer suspended, so the
    ''' stored numbers are turned into bounds in one pass.
    ''' </summary>
    Public Overridable Sub ResumeLayout()
      _LayoutSuspended = False
      ' Width and Height go first, then Top and Left. Left and Top have no effect on a first
      ' component. Relativity comes last; since its value is unchanged, only RecalcRelativeValues
      ' runs, which re-reads the stored numbers from the resulting bounds.
      Width = Width
      Height = Height
      Top = Top
      Left = Left
      Relativity = Relativity
    End Sub

    Private WithEvents _BaseObject As [Object]

#Region "Selection & Resize methods/handlers"

    ''' <summary>
    ''' Turns a design-time press on the control into selection changes, dragging or the editor's
    ''' context menu, depending on the mouse button and on the Shift and Ctrl keys.
    ''' </summary>
    Public Sub OnDesignMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _BaseObject.DesignMouseDown

      ' A read-only object hands the press to its designable parent, which has to implement
      ' [Object], and then ends the press on the original sender itself.
      If [ReadOnly] Then
        Dim c As [Object] = Parent
        c.Properties.OnDesignMouseDown(c, e)
        CType(sender, [Object]).NotifyMouseUp()
        Return
      End If

      If System.Windows.Forms.Control.MouseButtons = MouseButtons.Left Then
        ' Shift selects with True as the second argument.
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
          ResizeHandles.SelectObject(_BaseObject, True)
        ElseIf (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control Then
          If (_BaseObject.Properties.Anchored) Then
            ResizeHandles.DeselectObject(_BaseObject)
          Else
            ResizeHandles.SelectObject(_BaseObject, True)
          End If
        Else
          ' A plain left press selects with False and then begins a move through the handles of
          ' this object.
          ResizeHandles.SelectObject(_BaseObject, False)
          _BaseObject.Properties._ResizeHandles.StartMoving()
        End If
      ElseIf (System.Windows.Forms.Control.MouseButtons = MouseButtons.Right) Then

        ' A right press selects the object first unless it already has handles; DoEvents lets
        ' pending window messages run before the menu appears.
        If Not _BaseObject.Properties.Anchored Then
          ResizeHandles.SelectObject(_BaseObject, False)
          System.Windows.Forms.Application.DoEvents()
        End If

        Dim ed As Editor = Tool.CurrentEditor
        Dim c As Control = CType(sender, Control)
        ' The menu position is the press point converted from control coordinates to screen
        ' coordinates.
        ed.ShowContextMenu(c.PointToScreen(New Point(e.X, e.Y)))

        ' Releases the mouse capture that the press gave the control.
        c.Capture = False
      End If
    End Sub

    ''' <summary>
    ''' Ctrl plus an arrow key moves or resizes through the resize handles, with the Alt and Shift
    ''' states passed along. Every key, arrows included, is then reported to the nearest Editor
    ''' ancestor, and nothing is reported when there is none.
    ''' </summary>
    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _BaseControl.KeyDown
      Select Case e.KeyCode
        Case Keys.Down, Keys.Up, Keys.Left, Keys.Right
          If Anchored And (e.Modifiers And Keys.Control) = Keys.Control Then _ResizeHandles.KeyMove(e.KeyCode, (e.Modifiers And Keys.Alt) = Keys.Alt, (e.Modifiers And Keys.Shift) = Keys.Shift)
      End Select

      Dim c As Control = _BaseControl.Parent
      Do While Not (TypeOf c Is Editor Or c Is Nothing)
        c = c.Parent
      Loop

      If Not c Is Nothing Then CType(c, Editor).NotifyKeyMessage(e.KeyCode)
    End Sub

#End Region

#Region "Delegates"

    Delegate Sub NameChangedEventHandler(ByVal Sender As [Object])

    Public Event NameChanged As NameChangedEventHandler

    ''' <summary>
    ''' Every instance subscribes in its constructor and re-raises this shared event, so listeners
    ''' get it once per live instance.
    ''' </summary>
    Friend Sub OnWorkspaceDimensionChanged()
      RaiseEvent WorkspaceDimensionChanged()
    End Sub


    Friend Sub OnGlobalOptionChanged()
      RefreshAll()
    End Sub

#End Region

#Region "General properties"

    ''' <summary>
    ''' Nothing for objects that cannot be containers; otherwise the control's own child collection.
    ''' </summary>
    <DontSave()> _
    <Browsable(False)> _
    Public Overridable ReadOnly Property ControlContainer() As System.Windows.Forms.Control.ControlCollection

      Get
        If Not BaseObject.CanBeContainer Then Return Nothing

        Return BaseControl.Controls
      End Get
    End Property

    ''' <summary>
    ''' "Anchored" here means resize handles are attached, not the Anchor property.
    ''' </summary>
    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property Anchored() As Boolean

      Get
        Return Not _ResizeHandles Is Nothing
      End Get
    End Property

    ''' <summary>
    ''' An inherited object never moves. An object with handles asks the handles. Any other object
    ''' can move unless it sits directly in the container panel.
    ''' </summary>
    <DontSave()> _
    <Browsable(False)> _
    Public Overridable ReadOnly Property Moveable() As Boolean

      Get
        If Inherited Then Return False

        If Anchored Then Return _ResizeHandles.Moveable

        Return Not IsFirstComponent

      End Get
    End Property

    <DontSave()> _
    <Browsable(False)> _
    Public Overridable ReadOnly Property Sizeable() As Boolean
      Get
        If Inherited Then Return False
        Return True
      End Get
    End Property

    Private WithEvents _BaseControl As Control

    Protected _InheritedProperties As IInheritedProperties = Nothing

    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property InheritedProperties() As IInheritedProperties
      Get
        Return _InheritedProperties
      End Get
    End Property

    <DontSave()> _
    <Browsable(False)> _
    Public Overrides ReadOnly Property BaseObject() As [Object]
      Get
        Return _BaseObject
      End Get
    End Property

    ''' <summary>
    ''' Children are invalidated before their parent, down the whole tree; Invalidate only queues a
    ''' repaint.
    ''' </summary>
    Protected Sub RecursiveRefresh(ByVal c As Control)
      For Each child As Control In c.Controls
        RecursiveRefresh(child)
      Next
      c.Invalidate()
    End Sub


    ''' <summary>
    ''' Repaints everything under the Editor ancestor; nothing happens when the control is not
    ''' inside an Editor.
    ''' </summary>
    Protected Sub RefreshAll()

      Dim c As Control = BaseControl

      Do While Not (TypeOf c Is Editor Or c Is Nothing)
        c = c.Parent
      Loop

      If c IsNot Nothing Then RecursiveRefresh(c)

    End Sub

    <DontSave()> _
    <Browsable(False)> _
    Public Overrides ReadOnly Property BaseControl() As Control
      Get
        Return _BaseControl
      End Get
    End Property

    ''' <summary>
    ''' True only for the top-level object that sits directly in the container panel. Such an object
    ''' is not moved by Left or Top, its Name is checked against the other definitions, and its size
    ''' is limited to the workspace.
    ''' </summary>
    <Browsable(False)> _
    <DontSave()> _
    Public ReadOnly Property IsFirstComponent() As Boolean

      Get
        If Parent IsNot Nothing Then

          If Parent.GetType.Name = "ContainerPanel" Then
            Return True
          End If

        End If

        Return False


      End Get

    End Property

    Private _LayoutSuspended As Boolean = False
    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property LayoutSuspended As Boolean
      Get
        Return _LayoutSuspended
      End Get
    End Property

    ''' <summary>
    ''' String-table ID of the tooltip; 0 means no tooltip.
    ''' </summary>
    Private _ToolTipTextID As Integer

    <Browsable(False)> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Overridable Property ToolTipText As Integer
      Get
        Return _ToolTipTextID
      End Get
      Set(ByVal value As Integer)
        _ToolTipTextID = value
      End Set
    End Property

    <FromStringTable()> _
    <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
    <DontSave()> _
    <Evvono.ComponentModel.DisplayName("ToolTip Text")> _
    Public Overridable Property ToolTipText_String() As String
      Get
        ' With ID 0 the grid shows an empty string; otherwise the formatted ID comes first, then
        ' the table text.
        If ToolTipText = 0 Then Return ""
        Return STR.Tool.FormatID(ToolTipText, STR.Tool.IDFormat.BeginOfString) & STR.Tool.[String](ToolTipText)
      End Get
      Set(ByVal Value As String)
        ' Clearing the text resets the ID to 0, and any other text is looked up to get its ID.
        If Value = "" Then
          ToolTipText = 0
        Else
          ToolTipText = STR.Tool.GetID(Value)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents, so the Changed handler below follows whatever collection this field
    ''' currently holds.
    ''' </summary>
    Private WithEvents _CustomProperties As CustomPropertyCollection = New CustomPropertyCollection(Nothing)

    ''' <summary>
    ''' The grid's collection editor changes the collection in place, which Mono's grid does not
    ''' report as a changed value, so the editor is told here.
    ''' </summary>
    Private Sub CustomProperties_Changed() Handles _CustomProperties.Changed
      If Tool.CurrentEditor IsNot Nothing Then Tool.CurrentEditor.SetUnsaved()
    End Sub

    <EnumCategory(EnumCategoryAttribute.eCategories.Behavior)> _
    <Evvono.ComponentModel.DisplayName("Custom Properties")> _
    Public Property CustomProperties() As CustomPropertyCollection
      Get
        Return _CustomProperties
      End Get
      Set(ByVal Value As CustomPropertyCollection)
        ' A clone is stored, not the assigned collection; assigning the WithEvents field moves the
        ' Changed handler to that clone, so later edits to the caller's collection are not seen.
        _CustomProperties = Value.CloneCollection()
      End Set
    End Property

    Private __Inherited As Boolean

    <DontSave()> _
    <Browsable(False)> _
    Public Property _Inherited() As Boolean

      Get
        Return __Inherited
      End Get
      Set(ByVal Value As Boolean)
        __Inherited = Value
      End Set

    End Property

    ''' <summary>
    ''' Settable only inside the assembly; while set, Relativity is forced to None and mouse presses
    ''' go to the parent.
    ''' </summary>
    Private __ReadOnly As Boolean = False

    <DontSave()> _
    <Browsable(False)> _
    Friend Property _ReadOnly As Boolean
      Get
        Return __ReadOnly
      End Get
      Set(value As Boolean)
        __ReadOnly = value
      End Set
    End Property

    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property [ReadOnly]() As Boolean
      Get
        Return _ReadOnly
      End Get
    End Property

    <DontSave()> _
    <Browsable(False)> _
    Public ReadOnly Property Inherited() As Boolean

      Get
        Return _Inherited
      End Get

    End Property

    Public Enum eDefaultPosition

      Manual

      CenterScreen

      SystemPositionned

    End Enum


    Delegate Sub WorkspaceDimensionChangedEventHandler()

    ''' <summary>
    ''' Shared, so one subscription hears changes from every instance.
    ''' </summary>
    Public Shared Event WorkspaceDimensionChanged As WorkspaceDimensionChangedEventHandler


#End Region

    ''' <summary>
    ''' Renames the control after checking the name pattern; the check depends on whether the object
    ''' is the top-level object or sits inside a container.
    ''' </summary>
    <ParenthesizePropertyName(True)> <EnumCategory(EnumCategoryAttribute.eCategories.Behavior)> <DontSave()> _
    Public Overrides Property Name() As String

      Get
        Return _BaseControl.Name
      End Get
      Set(ByVal Value As String)

        If Regex.IsMatch(Value, NameRegex, RegexOptions.IgnoreCase) Then

          ' A top-level object is refused a new name while another definition depends on its
          ' current name, or when another definition already uses the new name.
          If IsFirstComponent Then

            Dim dependent As String = DefinitionDependenciesSorter.FindFirstDependentOf(Instancer.Defs, _BaseControl.Name)

            If dependent IsNot Nothing Then

              Throw New ArgumentException("The object """ & _BaseControl.Name & """ can't be renamed." & vbCrLf & _
              "At least one other object (" & dependent & ") depends on it.")

            End If

            If Instancer.Defs.Contains(Value) Then
              Throw New ArgumentException("This name is already used by another Dialog Resource.")
            End If

            _BaseControl.Name = Value

          Else

            ' A nested object takes the new name on trial: UniqueName may change it, and if the
            ' result differs from what was typed, the old name is put back and the user is told.
            Dim OldName As String = _BaseControl.Name
            _BaseControl.Name = Value

            Instancer.UniqueName(_BaseObject, False)

            If Not _BaseControl.Name = Value Then
              _BaseControl.Name = OldName
              Evvono.Windows.Forms.MessageBox.Show("The name you typed is already used by another object in this container, so it has been modified to be unique in this container.", _
              "Unique name", Evvono.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing, 0)
            End If

            ' Updates the grid so it shows the name the control actually ended up with.
            If _CurrentPropertyView IsNot Nothing Then _CurrentPropertyView.Refresh()

          End If


          ' Raised after every rename that gets through the pattern check, in both branches.
          RaiseEvent NameChanged(_BaseObject)


        Else
          Throw New ArgumentException("Invalid Name. The name must contain Alphanumeric characters and begin with a letter. Regex: /" & NameRegex & "/i")

        End If
      End Set
    End Property

    ''' <summary>
    ''' Kept only in this object and not copied to the control; Refresh just repaints it.
    ''' </summary>
    Private _Enabled As Boolean = True

    <DefaultValue(True)> <DontSaveOnDef()> <EnumCategory(EnumCategoryAttribute.eCategories.Appearance)> _
    Public Overridable Property Enabled() As Boolean

      Get
        Return _Enabled
      End Get
      Set(ByVal Value As Boolean)
        _Enabled = Value
        BaseControl.Refresh()
      End Set

    End Property

    ''' <summary>
    ''' Nothing happens when the value is unchanged. Otherwise any relative flag that the new anchor
    ''' makes impossible is cleared. Example: anchoring Left and Right together clears Width, and
    ''' anchoring Right clears Left.
    ''' </summary>
    <DontSaveOnDef()> <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <DefaultValue(GetType(System.Windows.Forms.AnchorStyles), _
               "Left,Top")> _
    Public Overridable Property Anchor() As System.Windows.Forms.AnchorStyles

      Get
        Return _BaseControl.Anchor
      End Get
      Set(ByVal Value As System.Windows.Forms.AnchorStyles)

        If Not _BaseControl.Anchor = Value Then
          _BaseControl.Anchor = Value

          If (Value And (AnchorStyles.Top Or AnchorStyles.Bottom)) = (AnchorStyles.Top Or AnchorStyles.Bottom) Then
            Relativity = Relativity And (Not RelativeDimensions.Height)
          End If

          If (Value And (AnchorStyles.Bottom)) = (AnchorStyles.Bottom) Then
            Relativity = Relativity And (Not RelativeDimensions.Top)
          End If

          If (Value And (AnchorStyles.Left Or AnchorStyles.Right)) = (AnchorStyles.Left Or AnchorStyles.Right) Then
            Relativity = Relativity And (Not RelativeDimensions.Width)
          End If

          If (Value And (AnchorStyles.Right)) = (AnchorStyles.Right) Then
            Relativity = Relativity And (Not RelativeDimensions.Left)
          End If
        End If
      End Set
    End Property

    Private _Left As Integer

    Private _Top As Integer
    Private _Width As Integer
    Private _Height As Integer

    Private _Relativity As RelativeDimensions = RelativeDimensions.None

    <DefaultValue(GetType(System.Windows.Forms.AnchorStyles), "0")> <Evvono.ComponentModel.DisplayName("Relative Dimensions")> <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <RefreshProperties(RefreshProperties.All)> _
    Public Overridable Property Relativity() As RelativeDimensions

      Get
        Return _Relativity
      End Get
      Set(ByVal Value As RelativeDimensions)

        ' A relative flag forces the anchor on the matching near edge and removes the far one.
        ' Example: Width needs Left without Right. The inequality checks here and in Anchor stop
        ' this from going back and forth forever, because each time round can only remove flags.
        If _Relativity <> Value Then

          If (Value And RelativeDimensions.Left) = RelativeDimensions.Left Then
            Anchor = (Anchor Or AnchorStyles.Left) And Not AnchorStyles.Right
          End If

          If (Value And RelativeDimensions.Top) = RelativeDimensions.Top Then
            Anchor = (Anchor Or AnchorStyles.Top) And Not AnchorStyles.Bottom
          End If

          If (Value And RelativeDimensions.Width) = RelativeDimensions.Width Then
            Anchor = (Anchor Or AnchorStyles.Left) And Not AnchorStyles.Right
          End If

          If (Value And RelativeDimensions.Height) = RelativeDimensions.Height Then
            Anchor = (Anchor Or AnchorStyles.Top) And Not AnchorStyles.Bottom
          End If

        End If

        ' A read-only object always ends up with None.
        If Not [ReadOnly] Then
          _Relativity = Value
        Else
          _Relativity = Nothing
        End If

        ' The bounds stay where they are, and the stored numbers are recomputed under the new
        ' flags. Example: a 150 px width in a 600 px parent becomes Width 25 once Width is made
        ' relative.
        If Not _LayoutSuspended Then RecalcRelativeValues()
      End Set

    End Property

    ''' <summary>
    ''' The stored number is a pixel count, or a percentage when Left is relative. It is written to
    ''' the bounds unless layout is suspended or the object is the top-level one.
    ''' </summary>
    <DontSaveOnDef()>
    <Browsable(False)>
    Public Property Left As Integer

      Get
        Return _Left
      End Get

      Set(ByVal Value As Integer)

        ' Percentages are capped at 100; pixel values are not capped.
        If IsRelativeTo(RelativeDimensions.Left) And Value > 100 Then
          Value = 100
        End If

        _Left = Value

        If Not IsFirstComponent And Not _LayoutSuspended Then

          If IsRelativeTo(RelativeDimensions.Left) Then
            ' Integer percentage to pixels. Example: 25 in a parent 400 px wide gives 25 * 400 \
            ' 100 = 100.
            Value = Value * ParentSize.Width \ 100
          End If

          Bounds = New Rectangle(New Point(Value, Bounds.Top), Bounds.Size)
        End If

      End Set

    End Property

    <DontSaveOnDef()>
    <Browsable(False)>
    Public Property Top As Integer

      Get
        Return _Top
      End Get

      Set(ByVal Value As Integer)

        If IsRelativeTo(RelativeDimensions.Top) And Value > 100 Then
          Value = 100
        End If

        _Top = Value

        If Not IsFirstComponent And Not _LayoutSuspended Then

          If IsRelativeTo(RelativeDimensions.Top) Then
            Value = Value * ParentSize.Height \ 100
          End If

          Bounds = New Rectangle(New Point(Bounds.Left, Value), Bounds.Size)

        End If

      End Set

    End Property

    ''' <summary>
    ''' Unlike Left and Top, the size is applied to the top-level object as well, against the
    ''' workspace dimensions.
    ''' </summary>
    <Browsable(False)>
    Public Property Width As Integer

      Get
        Return _Width
      End Get

      Set(ByVal Value As Integer)

        If IsRelativeTo(RelativeDimensions.Width) And Value > 100 Then
          Value = 100
        End If

        _Width = Value

        If Not _LayoutSuspended Then

          If IsRelativeTo(RelativeDimensions.Width) Then
            Value = Value * ParentSize.Width \ 100
          End If
          Bounds = New Rectangle(Bounds.Location, New Size(Value, Bounds.Height))

        End If

      End Set

    End Property

    <Browsable(False)>
    Public Property Height As Integer

      Get
        Return _Height
      End Get

      Set(ByVal Value As Integer)

        If IsRelativeTo(RelativeDimensions.Height) And Value > 100 Then
          Value = 100
        End If

        _Height = Value

        If Not _LayoutSuspended Then

          If IsRelativeTo(RelativeDimensions.Height) Then
            Value = Value * ParentSize.Height \ 100
          End If
          Bounds = New Rectangle(Bounds.Location, New Size(Bounds.Width, Value))

        End If

      End Set

    End Property


    ''' <summary>
    ''' Formats a stored number for the grid, adding "%" when that coordinate is relative.
    ''' </summary>
    Private Function GetLoc(ByVal Coord As RelativeDimensions, ByVal Loc As Integer, ByVal ThrowConditionMet As Boolean) As String
      Dim s As String = Loc.ToString
      If IsRelativeTo(Coord) Then s &= "%"
      Return s
    End Function

    Private Function GetSz(ByVal Coord As RelativeDimensions, ByVal Sz As Integer, ByVal ThrowConditionMet As Boolean) As String
      Dim s As String = Sz.ToString
      If IsRelativeTo(Coord) Then s &= "%"
      ' When the flag is set, for example on an object that is not Sizeable, the formatted text is
      ' thrown as an ArgumentException message instead of being returned.
      If ThrowConditionMet Then Throw New ArgumentException(s)
      Return s
    End Function

    ''' <summary>
    ''' Parses grid input: relative coordinates accept digits with an optional "%", absolute ones
    ''' accept digits only, so signs, spaces and decimals are rejected.
    ''' </summary>
    Private Function IntValue(ByVal Coord As RelativeDimensions, ByVal Value As String) As Integer
      If IsRelativeTo(Coord) Then
        If Not Regex.IsMatch(Value, "^\d+%?$") Then Throw New ArgumentException("Invalid value")
        ' Example: "150%" passes the pattern, Val gives 150, and the value becomes "100%", which
        ' parses to 100.
        If CInt(Val(Value)) > 100 Then Value = "100%"
      Else
        If Not Regex.IsMatch(Value, "^\d+$") Then Throw New ArgumentException("Invalid value")
      End If

      ' Val stops at the "%", so "25%" gives 25. A digit string beyond the Integer range makes
      ' CInt throw an OverflowException.
      Return CInt(Val(Value))
    End Function

    <DontSave()>
    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <Evvono.ComponentModel.DisplayName("Location.Left")>
    <RefreshProperties(RefreshProperties.All)>
    Public Overridable Property LocationLeft As String

      Get
        Return GetLoc(RelativeDimensions.Left, _Left, Not Moveable)
      End Get

      Set(ByVal Value As String)
        Left = IntValue(RelativeDimensions.Left, Value)
      End Set

    End Property

    <DontSave()>
    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <Evvono.ComponentModel.DisplayName("Location.Top")>
    Public Overridable Property LocationTop As String

      Get
        Return GetLoc(RelativeDimensions.Top, _Top, Not Moveable)
      End Get

      Set(ByVal Value As String)
        Top = IntValue(RelativeDimensions.Top, Value)
      End Set

    End Property

    <DontSave()>
    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <Evvono.ComponentModel.DisplayName("Size.Width")>
    Public Overridable Property SizeWidth As String

      Get
        Return GetSz(RelativeDimensions.Width, _Width, Not Sizeable)
      End Get
      Set(ByVal Value As String)
        Width = IntValue(RelativeDimensions.Width, Value)
      End Set

    End Property

    <DontSave()>
    <EnumCategory(EnumCategoryAttribute.eCategories.Layout)> <Evvono.ComponentModel.DisplayName("Size.Height")>
    Public Overridable Property SizeHeight As String

      Get
        Return GetSz(RelativeDimensions.Height, _Height, Not Sizeable)
      End Get
      Set(ByVal Value As String)
        Height = IntValue(RelativeDimensions.Height, Value)
      End Set

    End Property

    ''' <summary>
    ''' True only when every flag in coord is set in Relativity.
    ''' </summary>
    Public Function IsRelativeTo(ByVal coord As RelativeDimensions) As Boolean
      Return (Relativity And coord) = coord
    End Function

    ''' <summary>
    ''' Truncating integer percentage. Example: 100 px of 300 px gives 33. A zero reference gives 0
    ''' instead of dividing by zero.
    ''' </summary>
    Private Function RelativeValue(ByVal Value As Integer, ByVal Reference As Integer) As Integer
      If Reference = 0 Then Return 0
      Return Value * 100 \ Reference
    End Function


    ''' <summary>
    ''' When handles are attached, the handles' client bounds stand in for the control's bounds,
    ''' both when reading and when writing.
    ''' </summary>
    <DontSave()> _
    Protected Property Bounds() As Rectangle

      Get

        If Anchored Then
          Return _ResizeHandles.ClientBounds
        End If

        Return _BaseControl.Bounds

      End Get

      Set(ByVal Value As Rectangle)

        Dim r As Rectangle

        If Anchored Then
          r = _ResizeHandles.ClientBounds
        Else
          r = _BaseControl.Bounds
        End If

        ' A width below MinBounds.Width is not applied, and the old right edge stays: with X
        ' unchanged the previous width is kept; otherwise X is taken from the old right edge minus
        ' MinBounds.Width, which leaves the minimum width. The height follows the same rule.
        If Value.Width < MinBounds.Width Then
          If Not Value.X = r.X Then Value.X = r.Right - MinBounds.Width
          Value.Width = r.Right - Value.X
        End If

        If Value.Height < MinBounds.Height Then
          If Not Value.Y = r.Y Then Value.Y = r.Bottom - MinBounds.Height
          Value.Height = r.Bottom - Value.Y
        End If

        ' The top-level object can never be larger than the workspace in either direction.
        If IsFirstComponent Then
          If Value.Height > GlobalOptions.WorkspaceDimensions.Height Then Value.Height = GlobalOptions.WorkspaceDimensions.Height
          If Value.Width > GlobalOptions.WorkspaceDimensions.Width Then Value.Width = GlobalOptions.WorkspaceDimensions.Width
        End If

        If Anchored Then
          _ResizeHandles.ClientBounds = Value
        Else
          _BaseControl.Bounds = Value
        End If

        BaseControl.Refresh()

      End Set

    End Property

    ''' <summary>
    ''' Overridable lower limit used by Bounds; with 0 by 0 the limit never applies to a width or
    ''' height of 0 or more.
    ''' </summary>
    <DontSave()> _
    <Browsable(False)> _
    Public Overridable ReadOnly Property MinBounds() As Size

      Get
        Return New Size(0, 0)

      End Get

    End Property

    ''' <summary>
    ''' The reference size for percentages: the workspace for the top-level object, otherwise the
    ''' parent's client area. A Parent is required, or GetType fails on Nothing.
    ''' </summary>
    <DontSave()> <Browsable(False)> _
    Public ReadOnly Property ParentSize() As Size

      Get
        If Parent.GetType.Name = "ContainerPanel" Then Return GlobalOptions.WorkspaceDimensions
        Return Parent.ClientSize
      End Get

    End Property

    Public Sub RecalcRelativeValues()

      ' Without a designable parent there is no reference size, so percentages stay as they are;
      ' absolute values are still read from the bounds.
      If Parent Is Nothing AndAlso Relativity <> RelativeDimensions.None Then Return

      ' A read-only object loses its relativity here as well, so everything below reads pixels.
      If [ReadOnly] Then
        _Relativity = Nothing
      End If

      If IsRelativeTo(RelativeDimensions.Width) Then
        _Width = RelativeValue(Bounds.Width, ParentSize.Width)
      Else
        _Width = Bounds.Width
      End If

      If IsRelativeTo(RelativeDimensions.Height) Then
        _Height = RelativeValue(Bounds.Height, ParentSize.Height)
      Else
        _Height = Bounds.Height
      End If

      ' Left and Top are only re-read for objects that can move; for all others they keep their
      ' previous values.
      If Moveable Then

        If IsRelativeTo(RelativeDimensions.Left) Then
          _Left = RelativeValue(Bounds.Left, ParentSize.Width)
        Else
          _Left = Bounds.Left
        End If


        If IsRelativeTo(RelativeDimensions.Top) Then
          _Top = RelativeValue(Bounds.Top, ParentSize.Height)
        Else
          _Top = Bounds.Top
        End If

      End If

    End Sub


    ''' <summary>
    ''' Called when the container resizes: relative coordinates are set again through their setters,
    ''' which turns the same percentages into new pixels, while absolute ones are re-read from the
    ''' bounds. Read-only objects are skipped.
    ''' </summary>
    Public Sub RefreshAbsoluteValues()

      If Not [ReadOnly] Then

        If IsRelativeTo(RelativeDimensions.Height) Then
          Height = _Height
        Else
          _Height = Bounds.Height
        End If

        If IsRelativeTo(RelativeDimensions.Width) Then
          Width = _Width
        Else
          _Width = Bounds.Width
        End If

        If IsRelativeTo(RelativeDimensions.Left) Then
          Left = _Left
        Else
          _Left = Bounds.Left
        End If

        If IsRelativeTo(RelativeDimensions.Top) Then
          Top = _Top
        Else
          _Top = Bounds.Top
        End If

      End If

    End Sub

    ''' <summary>
    ''' Attached while the object has resize handles; Anchored, Moveable, Bounds and the key and
    ''' mouse handlers all depend on whether it is set.
    ''' </summary>
    Public _ResizeHandles As ResizeHandles

    Private Sub _BaseControl_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _BaseControl.KeyPress

    End Sub

    ''' <summary>
    ''' After a container resizes, each child recomputes its pixel bounds from its stored
    ''' percentages.
    ''' </summary>
    Private Sub _BaseControl_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles _BaseControl.Resize

      If _BaseObject.CanBeContainer Then
        For Each c As Control In _BaseObject.Properties.ControlContainer
          If TypeOf c Is [Object] Then
            CType(c, [Object]).Properties.RefreshAbsoluteValues()
          ElseIf TypeOf c Is ResizeHandles Then
            ' A child can be wrapped in its resize handles; the object they hold is refreshed in
            ' that case.
            CType(c, ResizeHandles).CurrentAnchoredObject.Properties.RefreshAbsoluteValues()
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Refreshed after a nested rename, so the grid shows the name that was finally applied.
    ''' </summary>
    Public _CurrentPropertyView As PropertyGrid

  End Class

  End Interface

End Namespace
