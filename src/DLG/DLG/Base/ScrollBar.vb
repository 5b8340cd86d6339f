' A skinned scrollbar built from four child buttons: two end buttons, a tracker zone filling the
' client area, and a cursor that is placed by hand. The abstract outer Panel forwards mouse-down
' to the designer and leaves its property set to be assigned by a derived class. The nested
' IClassProperties owns the buttons, the range values Minimum, Maximum, SmallChange, LargeChange
' and Value, and the layout. Every setter of a button or range value, and every Resize of the base
' control, ends in ResizeHandler, which sizes the end buttons and recomputes the cursor's length
' and offset. Derived classes supply Orientation, which picks the axis of that layout.
Imports Evvono.ComponentModel

Imports IInheritedProperties = DLG.Base.[Object].IInheritedProperties
Imports DLG.Embedded
Namespace DLG.Base


    Public MustInherit Class ScrollBar
        Inherits Panel
        Implements [Object]

#Region "Ctor"
        ''' <summary>
        ''' The scrollbar cannot take focus, and the base control does not raise Click or
        ''' DoubleClick on its own.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.Selectable, False)
            SetStyle(ControlStyles.StandardClick, False)
            SetStyle(ControlStyles.StandardDoubleClick, False)
        End Sub
#End Region

#Region "Properties"
        '//////////////////////////////////////////
        '/////////////// PROPERTIES ///////////////
        '//////////////////////////////////////////
        Protected _Properties As IClassProperties

        ''' <summary>
        ''' _Properties is never assigned in this class, so this returns Nothing until a derived
        ''' class sets it.
        ''' </summary>
        Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
            Get
                Return _Properties
            End Get
        End Property

        Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Events"
        '//////////////////////////////////////////
        '/////////////// EVENTS ///////////////////
        '//////////////////////////////////////////

        Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
            Get
                Return True
            End Get
        End Property

        Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        End Sub
        ''' <summary>
        ''' Base handling runs first, then the designer gets the same arguments through
        ''' DesignMouseDown.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent DesignMouseDown(Me, e)
        End Sub
        ''' <summary>
        ''' None of these overrides calls MyBase, so MouseUp, MouseMove and Click are not raised
        ''' from here; only mouse-down reaches the designer.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub
        Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        End Sub
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
        End Sub

        '//////////////////////////////////////////
        Public Event DesignMouseDown As [Object].DesignMouseDownEventHandler Implements [Object].DesignMouseDown
#End Region

#Region "IInheritedProperties"
        ''' <summary>
        ''' Adds nothing of its own and only hands the property set to its base.
        ''' </summary>
        Public Class InheritedProperties
            Inherits IInheritedProperties
            Public Sub New(ByVal BaseProperties As [Object].IClassProperties)
                MyBase.New(BaseProperties)
            End Sub
        End Class
#End Region

#Region "IClassProperties"
        Public MustInherit Class IClassProperties
            Inherits [Object].IClassProperties

            ''' <summary>
            ''' Decides whether ResizeHandler lays the buttons out along the width (Horizontal) or
            ''' the height (Vertical).
            ''' </summary>
            Public MustOverride ReadOnly Property Orientation() As ScrollbarOrientation

            ''' <summary>
            ''' Returns Nothing when the button's BaseType is Nothing or is not a key of
            ''' Instancer.Defs; otherwise it returns a new Embedded.Button built from that BaseType
            ''' string.
            ''' </summary>
            Protected Shared Function GetDef(ByVal btn As [Object]) As Embedded.Button
                If Not btn.Properties.BaseType Is Nothing AndAlso _
                        Instancer.Defs.Contains(btn.Properties.BaseType) Then
                    Return New Embedded.Button(btn.Properties.BaseType)
                Else
                    Return Nothing
                End If
            End Function

#Region "Ctor"
            ''' <summary>
            ''' Each ButtonXX assignment runs its setter, which swaps a field placeholder for a new
            ''' generic button parented to BaseControl and reruns ResizeHandler. Resize is hooked
            ''' only after all four buttons exist, and then later size changes relayout too.
            ''' </summary>
            Public Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
                MyBase.New(BaseObject, BaseType)
                ButtonLT = ButtonByDef(Nothing)
                ButtonRB = ButtonByDef(Nothing)
                ButtonCur = ButtonByDef(Nothing)
                ButtonTr = ButtonByDef(Nothing)
                AddHandler BaseControl.Resize, AddressOf ResizeHandler
                _InheritedProperties = New ScrollBar.InheritedProperties(Me)
            End Sub
#End Region

#Region "Buttons"
            ''' <summary>
            ''' Field initializers run before the constructor body, so these placeholders keep every
            ''' button non-null while the first setters call ResizeHandler.
            ''' </summary>
            Private _ButtonLT As New Button(Nothing)
            Private _ButtonRB As New Button(Nothing)
            Private _ButtonTr As New Button(Nothing)
            Private _ButtonCur As New Button(Nothing)
            Private _LinkedEdit As [Object]

            ''' <summary>
            ''' Natural size of a button: the size of its normal picture, or 16 by 16 when the
            ''' button, its properties or the picture is Nothing.
            ''' </summary>
            Private Shared Function GetDefaultSize(ByVal btn As ButtonBase) As System.Drawing.Size
                Dim btnProperties As Button.ClassProperties
                Dim img As System.Drawing.Bitmap
                If Not btn Is Nothing Then
                    btnProperties = CType(btn.Properties, Button.ClassProperties)
                    If Not btnProperties Is Nothing Then
                        img = btnProperties.Picture_Normal_Img
                        If Not img Is Nothing Then
                            Return img.Size
                        End If
                    End If
                End If
                Return New System.Drawing.Size(16, 16)
            End Function

            ''' <summary>
            ''' Worked example, horizontal, 16-pixel pictures, Width and client width 200, range 0
            ''' to 100, LargeChange 10, Value 50. The end buttons stay 16 wide and EffectiveSize is
            ''' 168. The cursor length is CInt(168 / (100 / 10) * 0.95) = 16 and cursorOffset is
            ''' CInt((168 - 16) * 50 / 100) = 76, so the cursor's Left is 76 + 16 = 92.
            ''' </summary>
            Private Sub ResizeHandler(ByVal sender As Object, ByVal e As EventArgs)
                Dim ButtonCurSize As Integer
                Dim EffectiveSize As Integer
                Dim cursorOffset As Integer = 0
                Dim offsetSize As Integer = 0
                Dim Available As Integer = (Maximum - Minimum)

                Select Case Me.Orientation
                    Case IClassProperties.ScrollbarOrientation.Horizontal
                        ButtonCurSize = GetDefaultSize(_ButtonCur).Width
                        _ButtonCur.Height = BaseControl.Height
                        _ButtonLT.Width = GetDefaultSize(_ButtonLT).Width
                        ' A bar narrower than two end buttons first halves the button width, then
                        ' grows Width if it is still too small. With 16-pixel buttons, Width 20
                        ' gives 8-pixel buttons, and Width 10 gives 8-pixel buttons and Width 16.
                        If Width < 2 * _ButtonLT.Width Then
                            _ButtonLT.Width \= 2
                        End If
                        If Width < 2 * _ButtonLT.Width Then
                            Width = 2 * _ButtonLT.Width
                        End If
                        _ButtonRB.Width = _ButtonLT.Width
                        ' Track length left between the two end buttons; the cursor's length and
                        ' travel must fit inside it.
                        EffectiveSize = BaseControl.ClientSize.Width - 2 * _ButtonLT.Width
                    Case IClassProperties.ScrollbarOrientation.Vertical
                        ButtonCurSize = GetDefaultSize(_ButtonCur).Height
                        _ButtonCur.Width = BaseControl.Width
                        _ButtonLT.Height = GetDefaultSize(_ButtonLT).Height
                        ' Same shrink-then-grow rule as the horizontal case, applied to heights.
                        If Height < 2 * _ButtonLT.Height Then
                            _ButtonLT.Height \= 2
                        End If
                        If Height < 2 * _ButtonLT.Height Then
                            Height = 2 * _ButtonLT.Height
                        End If
                        _ButtonRB.Height = _ButtonLT.Height

                        EffectiveSize = BaseControl.ClientSize.Height - 2 * _ButtonLT.Height
                End Select
                Try
                    ' The cursor length is proportional to LargeChange's share of the range,
                    ' scaled by 0.95 and never shorter than the natural cursor size. The division
                    ' is done in Double, so when Maximum equals Minimum the result is infinite or
                    ' NaN and CInt throws into the Catch.
                    offsetSize = (CInt(EffectiveSize / ((Maximum - Minimum) / LargeChange) * 0.95))
                    If offsetSize < ButtonCurSize Then
                        offsetSize = ButtonCurSize
                    End If
                Catch
                    ' Fallback length: twice the natural cursor size, capped at the track length.
                    offsetSize = 2 * ButtonCurSize
                    If offsetSize > EffectiveSize Then
                        offsetSize = EffectiveSize
                    End If
                End Try

                ' An Integer used as a Boolean is true for any nonzero range. A zero range hides
                ' the cursor and disables both end buttons.
                If Available Then
                    ' Maps Value onto the track left over after the cursor length. Value = Minimum
                    ' puts the cursor at 0, and Value = Maximum puts it at EffectiveSize -
                    ' offsetSize.
                    cursorOffset = (CInt(((EffectiveSize - offsetSize) * (Value - Minimum)) / Available))
                    Select Case Me.Orientation
                        Case IClassProperties.ScrollbarOrientation.Horizontal
                            ' The cursor is shown only when there is room for both end buttons
                            ' plus its natural size.
                            _ButtonCur.Visible = (Width > 2 * _ButtonLT.Width + ButtonCurSize)
                            If Width >= 2 * _ButtonLT.Width Then
                                _ButtonCur.Width = offsetSize
                                _ButtonCur.Left = cursorOffset + _ButtonLT.Width
                            End If
                        Case IClassProperties.ScrollbarOrientation.Vertical
                            _ButtonCur.Visible = (Height > 2 * _ButtonLT.Height + ButtonCurSize)
                            If Height >= 2 * _ButtonLT.Height Then
                                _ButtonCur.Height = offsetSize
                                _ButtonCur.Top = cursorOffset + _ButtonLT.Height
                            End If
                    End Select
                    ' The end buttons follow Enabled only while the range is nonzero.
                    _ButtonLT.Enabled = Enabled
                    _ButtonRB.Enabled = Enabled
                Else
                    _ButtonCur.Visible = False
                    _ButtonLT.Enabled = False
                    _ButtonRB.Enabled = False
                End If
            End Sub

            ''' <summary>
            ''' Pushes the new state to all four buttons; a later ResizeHandler run disables the end
            ''' buttons again if the range is zero.
            ''' </summary>
            Public Overrides Property Enabled() As Boolean
                Get
                    Return MyBase.Enabled
                End Get
                Set(ByVal value As Boolean)
                    MyBase.Enabled = value
                    _ButtonLT.Enabled = value
                    _ButtonTr.Enabled = value
                    _ButtonRB.Enabled = value
                    _ButtonCur.Enabled = value
                End Set
            End Property

            ''' <summary>
            ''' ByRef, so the caller's field is replaced. The old button leaves
            ''' BaseControl.Controls, and the new one is parented to BaseControl and marked
            ''' read-only.
            ''' </summary>
            Private Sub InitButton(ByRef btn As Button, ByVal NewVal As Button)
                If Not btn Is Nothing Then BaseControl.Controls.Remove(btn)
                btn = NewVal
                btn.Parent = BaseControl
                btn.Properties._ReadOnly = True
            End Sub

            ''' <summary>
            ''' Docks Left when BaseControl is an HScrollbar and Top otherwise, and comes to the
            ''' front so it draws over the tracker zone.
            ''' </summary>
            Protected Property ButtonLT() As Button
                Get
                    Return _ButtonLT
                End Get
                Set(ByVal Value As Button)
                    InitButton(_ButtonLT, Value)
                    If TypeOf BaseControl Is HScrollbar Then
                        Value.Dock = DockStyle.Left
                    Else
                        Value.Dock = DockStyle.Top
                    End If
                    Value.BringToFront()
                    ResizeHandler(Me, Nothing)
                End Set
            End Property
            ''' <summary>
            ''' Mirror of ButtonLT, docked Right or Bottom.
            ''' </summary>
            Protected Property ButtonRB() As Button
                Get
                    Return _ButtonRB
                End Get
                Set(ByVal Value As Button)
                    InitButton(_ButtonRB, Value)
                    If TypeOf BaseControl Is HScrollbar Then
                        Value.Dock = DockStyle.Right
                    Else
                        Value.Dock = DockStyle.Bottom
                    End If
                    Value.BringToFront()
                    ResizeHandler(Me, Nothing)
                End Set
            End Property
            ''' <summary>
            ''' The tracker zone fills the client area, is shown in its checked state and is sent to
            ''' the back so the end buttons and cursor draw over it.
            ''' </summary>
            Protected Property ButtonTr() As Button
                Get
                    Return _ButtonTr
                End Get
                Set(ByVal Value As Button)
                    InitButton(_ButtonTr, Value)
                    _ButtonTr.Dock = DockStyle.Fill
                    _ButtonTr.Checked = True
                    _ButtonTr.SendToBack()
                    ResizeHandler(Me, Nothing)
                End Set
            End Property
            ''' <summary>
            ''' The cursor is anchored rather than docked, so ResizeHandler can set its position and
            ''' length. Its size across the axis is copied from BaseControl.
            ''' </summary>
            Protected Property ButtonCur() As Button
                Get
                    Return _ButtonCur
                End Get
                Set(ByVal Value As Button)
                    InitButton(_ButtonCur, Value)
                    If TypeOf BaseControl Is HScrollbar Then
                        Value.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
                        Value.Height = BaseControl.Height
                    Else
                        Value.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                        Value.Width = BaseControl.Width
                    End If
                    Value.BringToFront()
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            ''' <summary>
            ''' With no definition, a plain button of the generic Button base type is created.
            ''' Otherwise def.ToString is the base-type key: the button is instantiated from it, and
            ''' the stored definition in Instancer.Defs is applied.
            ''' </summary>
            Protected Function ButtonByDef(ByVal def As Embedded.Button) As Button
                Dim btnBasetype As String
                If def Is Nothing Then
                    btnBasetype = Evvono.ComponentModel.BaseTypes.BaseType2String(BaseTypes.eBaseTypes.Button)
                Else
                    btnBasetype = def.ToString
                End If
                ButtonByDef = CType(Instancer.GetNew(btnBasetype), Button)
                If Not def Is Nothing Then Instancer.InitObject(ButtonByDef, Instancer.Defs(btnBasetype), False, False)
            End Function

            '//////////////////////////////////////////
            '/////////////// PROPERTIES ///////////////
            '//////////////////////////////////////////
            <DisplayName("Button Left/Top")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Appearance)> _
            <BaseObjectWanted(BaseTypes.eBaseTypes.Button)> _
            Public Overridable Property Button1() As Embedded.Button
                Get
                    ' Get reports the current definition through GetDef. Set builds a button from
                    ' the definition, and the ButtonLT setter swaps it in and relayouts; the three
                    ' properties below work the same way.
                    Return GetDef(ButtonLT)
                End Get
                Set(ByVal Value As Embedded.Button)
                    ButtonLT = ButtonByDef(Value)
                End Set
            End Property
            <DisplayName("Button Right/Bottom")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Appearance)> _
            <BaseObjectWanted(BaseTypes.eBaseTypes.Button)> _
            Public Overridable Property Button2() As Embedded.Button
                Get
                    Return GetDef(ButtonRB)
                End Get
                Set(ByVal Value As Embedded.Button)
                    ButtonRB = ButtonByDef(Value)
                End Set
            End Property
            <DisplayName("TrackerZone")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Appearance)> _
            <BaseObjectWanted(BaseTypes.eBaseTypes.Button)> _
            Public Property ButtonTracker() As Embedded.Button
                Get
                    Return GetDef(ButtonTr)
                End Get
                Set(ByVal Value As Embedded.Button)
                    ButtonTr = ButtonByDef(Value)
                End Set
            End Property
            <DisplayName("Cursor")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Appearance)> _
            <BaseObjectWanted(BaseTypes.eBaseTypes.Button)> _
            <System.ComponentModel.TypeConverter(GetType(Embedded.TypeConverter))> _
            Public Property Cursor() As Embedded.Button
                Get
                    Return GetDef(ButtonCur)
                End Get
                Set(ByVal Value As Embedded.Button)
                    ButtonCur = ButtonByDef(Value)
                End Set
            End Property
            Private _MinCursorSize As Integer = 8
            <DisplayName("Minimum Cursor Size")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.Behaviour)> _
            <System.ComponentModel.Description("")> _
            Public Property MinCursorSize() As Integer
                Get
                    Return _MinCursorSize
                End Get
                Set(ByVal Value As Integer)
                    _MinCursorSize = Value
                End Set
            End Property

#End Region

            Private _Minimum As Integer = 0
            <EnumCategory(EnumCategoryAttribute.eCategories.DataSource)> _
            <DisplayName("Minimum")> _
            <System.ComponentModel.Description("")> _
            Public Property Minimum() As Integer
                Get
                    Return _Minimum
                End Get
                Set(ByVal Value As Integer)
                    ' Rejects a Minimum above Maximum. It then fits LargeChange, SmallChange and
                    ' Value to the new range before storing it, so their setters still check
                    ' against the old, wider range. Example: range 0 to 100, LargeChange 10, Value
                    ' 0, new Minimum 95 gives LargeChange 5 and Value 95.
                    If Value > Me.Maximum Then
                        Throw New ArgumentException("Minimum must be smaller than Maximum")
                    End If

                    If Me.LargeChange > Me.Maximum - Value Then
                        Me.LargeChange = Me.Maximum - Value
                    End If

                    If Me.SmallChange > Me.Maximum - Value Then
                        Me.SmallChange = Me.Maximum - Value
                    End If

                    If Me.Value < Value Then
                        Me.Value = Value
                    End If
                    _Minimum = Value
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            Private _Maximum As Integer = 100
            <DisplayName("Maximum")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.DataSource)> _
            <System.ComponentModel.Description("")> _
            Public Property Maximum() As Integer
                Get
                    Return _Maximum
                End Get
                Set(ByVal Value As Integer)
                    ' Mirror of the Minimum setter. Example: range 0 to 100, LargeChange 10, Value
                    ' 50, new Maximum 5 gives LargeChange 5 and Value 5, and only then is the
                    ' range stored.
                    If Me.Minimum > Value Then
                        Throw New ArgumentException("Maximum must be larger than Minimum")
                    End If

                    If Me.LargeChange > Value - Me.Minimum Then
                        Me.LargeChange = Value - Me.Minimum
                    End If

                    If Me.SmallChange > Value - Me.Minimum Then
                        Me.SmallChange = Value - Me.Minimum
                    End If

                    If Me.Value > Value Then
                        Me.Value = Value
                    End If
                    _Maximum = Value
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            Private _SmallChange As Integer = 1
            <System.ComponentModel.Description("")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.DataSource)> _
            <DisplayName("SmallChange")> _
            Public Property SmallChange() As Integer
                Get
                    Return _SmallChange
                End Get
                Set(ByVal Value As Integer)
                    ' SmallChange must lie between 1 and Maximum - Minimum; the same rule holds
                    ' for LargeChange.
                    If Value > Me.Maximum - Me.Minimum Then
                        Throw New ArgumentException("SmallChange can't be bigger than (Maximum-Minimum)")
                    End If
                    If value <= 0 Then
                        Throw New ArgumentException("SmallChange must be greater than zero")
                    End If
                    _SmallChange = Value
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            Private _LargeChange As Integer = 10
            <System.ComponentModel.Description("")> _
            <DisplayName("LargeChange")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.DataSource)> _
            Public Property LargeChange() As Integer
                Get
                    Return _LargeChange
                End Get
                Set(ByVal Value As Integer)
                    If Value > Me.Maximum - Me.Minimum Then
                        Throw New ArgumentException("LargeChange can't be bigger than (Maximum-Minimum)")
                    End If
                    If value <= 0 Then
                        Throw New ArgumentException("LargeChange must be greater than zero")
                    End If
                    _LargeChange = Value
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            Private _Value As Integer = 0
            <DisplayName("Value")> _
            <EnumCategory(EnumCategoryAttribute.eCategories.DataSource)> _
            <System.ComponentModel.Description("")> _
            Public Property Value() As Integer
                Get
                    Return _Value
                End Get
                Set(ByVal Value As Integer)
                    ' Value must lie between Minimum and Maximum, and each accepted value reruns
                    ' the layout so the cursor moves.
                    If Value > Me.Maximum Then
                        Throw New ArgumentException("Value can't be bigger than Maximum")
                    End If
                    If Value < Me.Minimum Then
                        Throw New ArgumentException("Value can't be smaller than Minimum")
                    End If
                    _Value = Value
                    ResizeHandler(Me, Nothing)
                End Set
            End Property

            Enum ScrollbarOrientation
                Horizontal = 0
                Vertical = 1
            End Enum

        End Class
#End Region

    End Class

End Namespace
