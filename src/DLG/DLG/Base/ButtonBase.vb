' Base class for image-and-color buttons built on a Label. It tracks Pushed and Highlighted as
' flag bits in CurrentState, and every change to that state repaints the control. Mouse enter and
' leave toggle Highlighted, while Pushed comes from Checked or from the derived class's mouse down
' and up handlers. Per-state pictures and colors live in the nested IClassProperties, which the
' designer reaches through the InheritedProperties wrapper. OnPaint starts from the normal look,
' lets the state-specific settings override it, then draws the background, a bevel when there is
' no picture, and the text.
Option Strict On
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports Evvono.ComponentModel
Imports Evvono.ComponentModel.Design

Namespace DLG.Base
Public MustInherit Class ButtonBase
    Inherits System.Windows.Forms.Label
    Implements DLG.Base.Object


    ''' <summary>
    ''' Marked as flags so Pushed and Highlighted combine: 3 means pushed with the pointer over the
    ''' button, and Normal (0) means neither bit is set.
    ''' </summary>
    <Flags()> _
    Public Enum BaseButtonState As Integer
        Normal = 0
        Pushed = 1
        Highlighted = 2
    End Enum

    ''' <summary>
    ''' Raised at the end of OnMouseDown, after the Pushed change, with the same mouse arguments.
    ''' </summary>
    Public Event DesignMouseDown As DLG.Base.Object.DesignMouseDownEventHandler Implements DLG.Base.Object.DesignMouseDown

#Region "Properties"
    ''' <summary>
    ''' Designer-facing view of the button pictures. Each property only forwards to the owning
    ''' ButtonBase.IClassProperties, so the cast throws if _BaseProperties holds any other type.
    ''' IClassProperties builds this wrapper on itself, which keeps that pairing.
    ''' </summary>
    Public Class InheritedProperties
        Inherits TextControl.InheritedProperties

        Sub New(ByVal BaseProperties As TextControl.IClassProperties)
            MyBase.New(BaseProperties)
        End Sub
        ''' <summary>
        ''' These attributes repeat on all four picture properties: the number is edited through
        ''' ImageResourceEditor, and 0 is the declared DefaultValue.
        ''' </summary>
        <DefaultValue(0)> _
        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <Evvono.ComponentModel.DisplayName("Down Picture")> _
        Public Overloads Property Picture_Down() As Integer
            Get
                ' No copy is kept in the wrapper; the value always comes from the owner.
                Return CType(_BaseProperties, IClassProperties).Picture_Down
            End Get
            Set(ByVal Value As Integer)
                ' Writing goes through the owner's setter, which also loads the matching bitmap.
                CType(_BaseProperties, IClassProperties).Picture_Down = Value
            End Set
        End Property

        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <Evvono.ComponentModel.DisplayName("Highlight Picture")> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <DefaultValue(0)> _
        Public Overloads Property Picture_High() As Integer
            Get
                Return CType(_BaseProperties, IClassProperties).Picture_High
            End Get
            Set(ByVal Value As Integer)
                CType(_BaseProperties, IClassProperties).Picture_High = Value
            End Set
        End Property

        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <DefaultValue(0)> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <Evvono.ComponentModel.DisplayName("Disabled Down Picture")> _
        Public Overloads Property Picture_Disabled_Down() As Integer
            Get
                Return CType(_BaseProperties, IClassProperties).Picture_Disabled_Down
            End Get
            Set(ByVal Value As Integer)
                CType(_BaseProperties, IClassProperties).Picture_Disabled_Down = Value
            End Set
        End Property

        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <Evvono.ComponentModel.DisplayName("High Down Picture")> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <DefaultValue(0)> _
        Public Overloads Property Picture_High_Down() As Integer
            Get
                Return CType(_BaseProperties, IClassProperties).Picture_High_Down
            End Get
            Set(ByVal Value As Integer)
                CType(_BaseProperties, IClassProperties).Picture_High_Down = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds per-state picture numbers, the bitmaps loaded from them, and the per-state background
    ''' and text colors that OnPaint reads. The base type string is passed straight through to
    ''' TextControl.IClassProperties.
    ''' </summary>
    Public MustInherit Class IClassProperties
        Inherits TextControl.IClassProperties

        Sub New(ByVal BaseObject As DLG.Base.Object, ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
            ' Assigned after MyBase.New, so this button wrapper replaces any wrapper the base
            ' constructor sets.
            _InheritedProperties = New ButtonBase.InheritedProperties(Me)
        End Sub


        ''' <summary>
        ''' The decoded bitmaps are hidden from the grid and not saved. They are normally filled by
        ''' the matching number setter and are read by OnPaint.
        ''' </summary>
        <Browsable(False)> _
            <DontSave()> _
        Public Property Picture_High_Img() As Bitmap
            Get
                Return _Picture_High_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_High_Img = Value
            End Set
        End Property


        <Browsable(False)> _
            <DontSave()> _
        Public Property Picture_Down_Img() As Bitmap
            Get
                Return _Picture_Down_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_Down_Img = Value
            End Set
        End Property

        <Browsable(False)> _
            <DontSave()> _
        Public Property Picture_Disabled_Down_Img() As Bitmap
            Get
                Return _Picture_Disabled_Down_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_Disabled_Down_Img = Value
            End Set
        End Property

        <Browsable(False)> _
            <DontSave()> _
        Public Property Picture_High_Down_Img() As Bitmap
            Get
                Return _Picture_High_Down_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_High_Down_Img = Value
            End Set
        End Property


        'Document
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <Evvono.ComponentModel.DisplayName("Down Picture")> _
        <DefaultValue(0)> _
        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        Public Overloads Property Picture_Down() As Integer
            Get
                Return _Picture_Down
            End Get
            Set(ByVal Value As Integer)
                ' The current field and the new number go to IMG.Tool.GetImage, and the returned
                ' bitmap becomes Picture_Down_Img for OnPaint. _Picture_Down is not assigned
                ' directly in this setter, so the number the getter reports depends on that call.
                Picture_Down_Img = IMG.Tool.GetImage(_Picture_Down, Value)
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <DefaultValue(0)> _
        <TypeConverter(GetType(ImageResourceTypeConverter))> _
       <Evvono.ComponentModel.DisplayName("Highlight Picture")> _
        Public Overloads Property Picture_High() As Integer
            Get
                Return _Picture_High
            End Get
            Set(ByVal Value As Integer)
                ' Same pattern as Picture_Down, feeding Picture_High_Img for the highlighted,
                ' not-pushed look.
                Picture_High_Img = IMG.Tool.GetImage(_Picture_High, Value)
            End Set
        End Property


        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <DefaultValue(0)> _
        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <Evvono.ComponentModel.DisplayName("Disabled Down Picture")> _
        Public Overloads Property Picture_Disabled_Down() As Integer
            Get
                Return _Picture_Disabled_Down
            End Get
            Set(ByVal Value As Integer)
                ' Same pattern, feeding the bitmap OnPaint uses when the button is pushed and
                ' disabled.
                Picture_Disabled_Down_Img = IMG.Tool.GetImage(_Picture_Disabled_Down, Value)
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
        <DefaultValue(0)> _
        <TypeConverter(GetType(ImageResourceTypeConverter))> _
        <Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <Evvono.ComponentModel.DisplayName("High Down Picture")> _
        Public Overloads Property Picture_High_Down() As Integer
            Get
                Return _Picture_High_Down
            End Get
            Set(ByVal Value As Integer)
                ' Same pattern, feeding the bitmap OnPaint uses when the button is pushed, enabled
                ' and highlighted.
                Picture_High_Down_Img = IMG.Tool.GetImage(_Picture_High_Down, Value)
            End Set
        End Property


#Region "Members"

        ''' <summary>
        ''' Picture numbers start at the declared DefaultValue of 0. The bitmaps start as Nothing,
        ''' so OnPaint keeps the normal picture until a bitmap is loaded.
        ''' </summary>
        Private _Picture_High As Integer = 0
        Private _Picture_Down As Integer = 0
        Private _Picture_Disabled_Down As Integer = 0
        Private _Picture_High_Down As Integer = 0
        Private _Picture_High_Img As Bitmap
        Private _Picture_Down_Img As Bitmap
        Private _Picture_Disabled_Down_Img As Bitmap
        Private _Picture_High_Down_Img As Bitmap

        ''' <summary>
        ''' All colors start as Auto, which AssignColor treats as no override, so each state falls
        ''' back to Color_Normal and Text_Color_Normal until it is given a concrete color. Because
        ''' the field is WithEvents, assigning a new instance moves any Handles binding to that
        ''' instance.
        ''' </summary>
        Private WithEvents _Color_High As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private _Color_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private _Color_Disabled_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private WithEvents _Color_High_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private WithEvents _Text_Color_High As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private _Text_Color_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private _Text_Color_Disabled_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)
        Private WithEvents _Text_Color_High_Down As Evvono.Drawing.UIColor = New Evvono.Drawing.UIColor(Evvono.Drawing.UIColor.eColorType.Auto)

#End Region

        ''' <summary>
        ''' Repaints when one of the two high-down colors changes in place rather than being
        ''' replaced. The repaint is skipped when no object or control is attached.
        ''' </summary>
        Private Sub ColorChanged(ByVal sender As Evvono.Drawing.UIColor) Handles _Color_High_Down.ColorChanged, _Text_Color_High_Down.ColorChanged
            If Not BaseObject Is Nothing AndAlso Not BaseControl Is Nothing Then
                BaseControl.Refresh()
            End If
        End Sub

        ' Document
        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
             <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
             <Evvono.ComponentModel.DisplayName("Highlight Color")> _
        Public Overloads Property Color_High() As Evvono.Drawing.UIColor
            Get
                Return _Color_High
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                ' The color setters repaint unconditionally, so they expect BaseControl to be set.
                ' A value of Nothing is stored, and AssignColor later treats it as no override.
                _Color_High = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
             <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
             <Evvono.ComponentModel.DisplayName("High Down Color")> _
        Public Overloads Property Color_High_Down() As Evvono.Drawing.UIColor
            Get
                Return _Color_High_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                ' Reassigning this WithEvents field moves the ColorChanged handler to the new
                ' instance, so in-place changes to the new color still repaint.
                _Color_High_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
             <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
             <Evvono.ComponentModel.DisplayName("Down Color")> _
        Public Overloads Property Color_Down() As Evvono.Drawing.UIColor
            Get
                Return _Color_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Color_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Visual)> _
             <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
             <Evvono.ComponentModel.DisplayName("Disabled Down Color")> _
        Public Overloads Property Color_Disabled_Down() As Evvono.Drawing.UIColor
            Get
                Return _Color_Disabled_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Color_Disabled_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
            <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
            <Evvono.ComponentModel.DisplayName("High Text Color")> _
        Public Overloads Property Text_Color_High() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_High
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Text_Color_High = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
            <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
            <Evvono.ComponentModel.DisplayName("High Down Text Color")> _
        Public Overloads Property Text_Color_High_Down() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_High_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                ' The same handler hand-over as Color_High_Down applies here.
                _Text_Color_High_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
            <Evvono.ComponentModel.DisplayName("Down Text Color")> _
            <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
        Public Overloads Property Text_Color_Down() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Text_Color_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
            <DefaultValue(GetType(Evvono.Drawing.UIColor), "")> _
            <Evvono.ComponentModel.DisplayName("Disabled Down Text Color")> _
        Public Overloads Property Text_Color_Disabled_Down() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_Disabled_Down
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Text_Color_Disabled_Down = Value
                BaseControl.Refresh()
            End Set
        End Property

    End Class
#End Region

    ''' <summary>
    ''' Create a new Button
    ''' </summary>
    Public Sub New()
        ' UserPaint with double buffering and AllPaintingInWmPaint sends all drawing through
        ' OnPaint and avoids flicker from a separate background erase.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        ' Both assignments go through their setters; Checked = False clears Pushed and triggers a
        ' Refresh.
        Text = ""
        Checked = False
    End Sub

#Region "Properties"
    Private _Checked As [Boolean]
    ''' <summary>
    ''' Mirrors the checked value into the Pushed bit without touching Highlighted. With the pointer
    ''' over the button (state 2), True gives 3 and False gives back 2.
    ''' </summary>
    Public Property Checked() As [Boolean]
        Get
            Return _Checked
        End Get
        Set(ByVal Value As [Boolean])
            _Checked = Value
            If _Checked Then
                CurrentState = CurrentState Or BaseButtonState.Pushed
            Else
                CurrentState = CurrentState And Not BaseButtonState.Pushed
            End If
        End Set
    End Property

    Private _CurrentState As BaseButtonState
    ''' <summary>
    ''' Every assignment repaints, even when the value is unchanged, so each mouse enter, leave,
    ''' down and up costs a full redraw.
    ''' </summary>
    Protected Property CurrentState() As BaseButtonState
        Get
            Return _CurrentState
        End Get
        Set(ByVal Value As BaseButtonState)
            _CurrentState = Value
            Refresh()
        End Set
    End Property
#End Region


#Region "Object"
    ''' <summary>
    ''' Typed as the interface's property class but backed by the button's IClassProperties. Derived
    ''' constructors must assign it before the first paint, because OnPaint reads it without a null
    ''' check.
    ''' </summary>
    Public Overridable ReadOnly Property Properties() As DLG.Base.Object.IClassProperties Implements DLG.Base.Object.Properties
        Get
            Return _Properties
        End Get
    End Property
    Protected _Properties As IClassProperties


    ' Button should not contain any object
    Public ReadOnly Property CanBeContainer() As Boolean Implements DLG.Base.Object.CanBeContainer
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanBeChild() As Boolean Implements DLG.Base.Object.CanBeChild
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ImageReplacement"
    ''' <summary>
    ''' NotifyMouseUp also implements DLG.Base.Object.NotifyMouseUp, so callers holding the interface can
    ''' invoke it without a real mouse event.
    ''' </summary>
    Protected MustOverride Sub NotifyMouseUp() Implements DLG.Base.Object.NotifyMouseUp
    ''' <summary>
    ''' Unlike NotifyMouseUp, this is not part of the interface; in this class it is reached only
    ''' through OnMouseDown.
    ''' </summary>
    Protected MustOverride Sub NotifyMouseDown()

    ''' <summary>
    ''' MouseDown subscribers run before the Pushed change and its repaint. DesignMouseDown is
    ''' raised last, after the state has changed.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        NotifyMouseDown()

        RaiseEvent DesignMouseDown(Me, e)

    End Sub

    ''' <summary>
    ''' MyBase.OnMouseUp is not called, so the control's MouseUp event is not raised; only the state
    ''' change happens.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        NotifyMouseUp()

    End Sub

    ''' <summary>
    ''' This empty override has no MyBase call, so the Click event from the Label base is not raised
    ''' by this control.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Sets the Highlighted bit and repaints. MouseEnter subscribers are not notified because the
    ''' base handler is not called; OnMouseLeave works the same way.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        CurrentState = CurrentState Or BaseButtonState.Highlighted
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        CurrentState = CurrentState And Not BaseButtonState.Highlighted
    End Sub

    Private Shared Sub SetImage(ByRef i As Bitmap, ByVal v As Bitmap)
        If Not v Is Nothing Then
            i = v
        End If
    End Sub

    ''' <summary>
    ''' Masks a single bit: state 3 And 2 gives 2, so a pushed and highlighted button still counts
    ''' as highlighted.
    ''' </summary>
    Private Function IsHighlighted() As Boolean
        Return ((CurrentState And BaseButtonState.Highlighted) = BaseButtonState.Highlighted)
    End Function

    Private Function IsPushed() As Boolean
        Return ((CurrentState And BaseButtonState.Pushed) = BaseButtonState.Pushed)
    End Function

    ''' <summary>
    ''' Overrides the fallback only with a concrete color; Nothing and Auto leave var unchanged. For
    ''' example, with Color_Down left on Auto, a pushed button keeps Color_Normal.
    ''' </summary>
    Private Sub AssignColor(ByRef var As Evvono.Drawing.UIColor, ByVal color As Evvono.Drawing.UIColor)
        If Not color Is Nothing AndAlso color.ColorType <> Evvono.Drawing.UIColor.eColorType.Auto Then
            var = color
        End If
    End Sub

    ''' <summary>
    ''' Keeps the fallback picture when the state's bitmap was never loaded.
    ''' </summary>
    Private Sub AssignPicture(ByRef var As Bitmap, ByVal picture As Bitmap)
        If Not picture Is Nothing Then var = picture
    End Sub

    ''' <summary>
    ''' Chooses one of six looks from Pushed, Enabled and Highlighted. It then paints the
    ''' background, the optional bevel and the text in that order, so the text lands on top.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' select the good picture
        Dim img As Bitmap = _Properties.Picture_Normal_Img
        ' Obtain_RGB_color_Of_color
        Dim ColorNormal As Evvono.Drawing.UIColor = _Properties.Color_Normal
        ' Because painting starts from the normal values, any state setting left empty or on Auto
        ' shows the normal look instead.
        Dim TextColor As Evvono.Drawing.UIColor = _Properties.Text_Color_Normal
        Dim text_client As Rectangle

        'START: Obtain_Styled_picture_and_color
        If IsPushed() Then 'the button is down
            ' Enabled is read from the properties object, not from the control's own Enabled
            ' property. A disabled button ignores Highlighted in both branches.
            If _Properties.Enabled Then ' the button is enabled
                If IsHighlighted() Then
                    AssignColor(ColorNormal, _Properties.Color_High_Down)
                    AssignColor(TextColor, _Properties.Text_Color_High_Down)
                    AssignPicture(img, _Properties.Picture_High_Down_Img)
                Else
                    AssignColor(ColorNormal, _Properties.Color_Down)
                    AssignColor(TextColor, _Properties.Text_Color_Down)
                    AssignPicture(img, _Properties.Picture_Down_Img)
                End If
            Else 'the button is disabled
                AssignColor(ColorNormal, _Properties.Color_Disabled_Down)
                AssignColor(TextColor, _Properties.Text_Color_Disabled_Down)
                AssignPicture(img, _Properties.Picture_Disabled_Down_Img)
            End If
        Else ' the button is not down
            If _Properties.Enabled Then ' the button is enabled
                If IsHighlighted() Then
                    AssignColor(ColorNormal, _Properties.Color_High)
                    AssignColor(TextColor, _Properties.Text_Color_High)
                    AssignPicture(img, _Properties.Picture_High_Img)
                Else
                    ' These calls repeat the starting values, so the normal, enabled case changes
                    ' nothing.
                    AssignColor(ColorNormal, _Properties.Color_Normal)
                    AssignColor(TextColor, _Properties.Text_Color_Normal)
                    AssignPicture(img, _Properties.Picture_Normal_Img)
                End If
            Else 'the button is disabled
                AssignColor(ColorNormal, _Properties.Color_Disabled)
                AssignColor(TextColor, _Properties.Text_Color_Disabled)
                AssignPicture(img, _Properties.Picture_Disabled_Img)
            End If
        End If
        'END: Obtain_Styled_picture

        'START: DrawBackground
        ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, img, ClientSize, ColorNormal)
        ' With no picture, a two-pixel frame is drawn from the background color: a DarkDark outer
        ' frame and a Dark inner frame. On a 75 by 23 button, the outer rectangle spans pixels 0
        ' to 74 and 0 to 22, and the inner one spans 1 to 73 and 1 to 21.
        If img Is Nothing Then
            Dim BorderColor As Color = ColorNormal.RGBColor
            e.Graphics.DrawRectangle(New Pen(ControlPaint.Dark(BorderColor)), 1, 1, Me.Width - 3, Me.Height - 3)


            e.Graphics.DrawRectangle(New Pen(ControlPaint.DarkDark(BorderColor)), 0, 0, Me.Width - 1, Me.Height - 1)


            ' When the button is not pushed, light lines over the top and left edges turn the
            ' frame into a raised bevel. A pushed button keeps only the dark frame and looks
            ' sunken.
            If Not IsPushed() Then
                e.Graphics.DrawLine(New Pen(ControlPaint.Light(BorderColor)), 0, 0, Me.Width - 2, 0)
                e.Graphics.DrawLine(New Pen(ControlPaint.Light(BorderColor)), 0, 0, 0, Me.Height - 2)

                e.Graphics.DrawLine(New Pen(ControlPaint.LightLight(BorderColor)), 1, 1, Me.Width - 3, 1)
                e.Graphics.DrawLine(New Pen(ControlPaint.LightLight(BorderColor)), 1, 1, 1, Me.Height - 3)
            End If
        End If

        'END: DrawBackground

        'START: DrawText
        text_client = ClientRectangle
        ' TextOffset shifts the text first, and a pushed button moves it one more pixel right and
        ' down. For example, an offset of (2,0) becomes (3,1).
        text_client.Offset(_Properties.TextOffset)
        If IsPushed() Then
            text_client.Offset(1, 1)
        End If
        ' The text is drawn inside text_client, using the same Borders as the background and the
        ' text color chosen above.
        ImageLib.PaintBorderPositionedText(e.Graphics, Text, Font, TextColor, _Properties.TextAlign, _Properties.Borders, text_client, _Properties.Multiline, True)
        'END: DrawText

    End Sub
#End Region
End Class
End Namespace
