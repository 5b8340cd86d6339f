' Draws a single- or multi-line text box for the design surface on top of a Label, which stores
' the text while OnPaint does all the drawing. The nested ClassProperties, built on the scrollable
' text control's property set, holds the text options and keeps them consistent. Turning Multiline
' off clears WordWrap and MaxLength, and the Text_String setter enforces MaxLength for single-line
' boxes. OnPaint reads those properties to paint the bordered background image, mask or recase the
' text, and fit it into the space left by any scroll bars.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Imports Evvono.Drawing
Imports DLG.Instancer
Imports Evvono.ComponentModel.DisplayNameAttribute
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports Evvono.ComponentModel.BaseTypes

Namespace DLG.Base

''
' Implements the base EditBox DLG Control
' 
' A Label is used so letter rendering will not need to be designed..
' It also helps that the Label class is NOT sealed :)
'
' @see ScrollableTextControl.Base
Public Class EditBox : Inherits Windows.Forms.Label : Implements DLG.Base.Object

#Region "Main"

    Public Class ClassProperties : Inherits DLG.ScrollableTextControl.IClassProperties

#Region "Main"

        Sub New(ByVal BaseObject As [Object], ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
            ' This alignment is the property-set value that OnPaint uses; the Label's own
            ' TextAlign is set separately in the control constructor.
            TextAlign = Drawing.ContentAlignment.TopLeft
        End Sub

#End Region


#Region "Properties"

        <Evvono.ComponentModel.DisplayName("CharacterCasing"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text)> _
        Public Property CharacterCasing() As CharacterCasing
            Get
                Return _CharacterCasing
            End Get
            Set(ByVal Value As CharacterCasing)
                _CharacterCasing = Value
                ' Casing is applied only when painting, so a refresh is needed to show it; the
                ' stored text keeps its original case.
                Me.BaseControl.Refresh()
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text), Evvono.ComponentModel.DisplayName("HideSelection")> _
        Public Property HideSelection() As Boolean
            Get
                Return _HideSelection
            End Get
            Set(ByVal Value As Boolean)
                _HideSelection = Value
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text), Evvono.ComponentModel.DisplayName("MaxLength")> _
        Public Property MaxLength() As Integer
            Get
                Return _MaxLength
            End Get
            Set(ByVal Value As Integer)
                ' The value is stored in either mode; the single-line branch also repaints the
                ' control.
                If Multiline Then
                    _MaxLength = Value
                Else
                    _MaxLength = Value
                    If MaxLength > 0 Then
                        Text = 0
                    End If
                    Me.BaseControl.Refresh()
                End If
            End Set
        End Property

        <Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text), Evvono.ComponentModel.DisplayName("ReadOnly")> _
        Public Property Locked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal Value As Boolean)
                _Locked = Value
            End Set
        End Property

        <DefaultValue(Chr(0)), Evvono.ComponentModel.DisplayName("PasswordChar"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text)> _
        Public Property PasswordChar() As Char
            Get
                Return _PasswordChar
            End Get
            Set(ByVal Value As Char)
                _PasswordChar = Value
            End Set
        End Property

        <Evvono.ComponentModel.DisplayName("WordWrap"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text)> _
        Public Property WordWrap() As Boolean
            Get
                Return _WordWrap
            End Get
            Set(ByVal Value As Boolean)
                ' Word wrap needs multiple lines, so setting True while Multiline is False stores
                ' False.
                If Value And Not Multiline Then
                    Value = False
                End If
                _WordWrap = Value
                Me.BaseControl.Refresh()
            End Set
        End Property

        <Evvono.ComponentModel.DisplayName("Multiline"), Evvono.ComponentModel.EnumCategory(Evvono.ComponentModel.EnumCategoryAttribute.eCategories.Text)> _
        Public Overrides Property Multiline() As Boolean
            Get
                Return MyBase.Multiline
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Multiline = Value
                ' Leaving multi-line mode drops the options that depend on it; MaxLength 0 then
                ' means no length limit for the single-line box.
                If Not Value Then
                    WordWrap = False
                End If
                If Not Value Then
                    MaxLength = 0
                End If
            End Set
        End Property

        Public Overrides Property Text_String() As String
            Get
                Return MyBase.Text_String
            End Get
            Set(ByVal Value As String)
                ' Length is checked only for single-line boxes with a positive MaxLength: with
                ' MaxLength 5, a 6-character value throws before the base stores it, while
                ' MaxLength 0 or multi-line mode accepts any length.
                If Not Multiline And MaxLength > 0 And Len(Value) > MaxLength Then
                    Throw New ApplicationException("The specified text is too long for the specified MaxLength")
                End If
                MyBase.Text_String = Value
            End Set
        End Property

        Private _CharacterCasing As CharacterCasing
        Private _Locked As Boolean
        Private _HideSelection As Boolean

        ''' <summary>
        ''' Zero means no limit, as Text_String only checks positive values.
        ''' </summary>
        Private _MaxLength As Integer
        ''' <summary>
        ''' Chr(0) means no masking; OnPaint masks only when this differs from Chr(0).
        ''' </summary>
        Private _PasswordChar As Char = Chr(0)

        Private _WordWrap As Boolean

#End Region

    End Class

    Public Sub New(ByVal BaseType As String)
        Me.SetStyle(Windows.Forms.ControlStyles.DoubleBuffer, True)
        Me.SetStyle(Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.ResizeRedraw, True)
        _Properties = New ClassProperties(Me, BaseType)
        ' Starts empty; the Label's alignment here is separate from the TextAlign that OnPaint
        ' reads from the property set.
        Me.Text = ""
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.TextAlign = Drawing.ContentAlignment.MiddleLeft
    End Sub

#End Region

#Region "IDesignable"

    Private _Properties As ClassProperties

    Public ReadOnly Property Properties() As [Object].IClassProperties Implements [Object].Properties
        Get
            Return _Properties
        End Get
    End Property

    Public ReadOnly Property CanBeChild() As Boolean Implements [Object].CanBeChild
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeContainer() As Boolean Implements [Object].CanBeContainer
        Get
            Return False
        End Get
    End Property

    Public Event DesignMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements [Object].DesignMouseDown

    ''' <summary>
    ''' Forwards the press to the designer after the base handling, as the other DLG controls do.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        RaiseEvent DesignMouseDown(Me, e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' Does Nothing, overrides possibility for generating a Click event
    End Sub
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Will not generate a Click event
    End Sub

    Public Sub NotifyMouseUp() Implements [Object].NotifyMouseUp
        ' We want this control NOT to notify Mouse_Up appropriately,
        ' we want it to do nothing!
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Text As String = Me.Text
        Dim bounds As Rectangle = Me.ClientRectangle()

        ' The background is a border-resized image tinted with the normal or disabled colour,
        ' depending on Enabled.
        ImageLib.PaintBorderResizedImage(e.Graphics, _Properties.Borders, _Properties.Picture_Normal_Img, Me.ClientSize, IIf(_Properties.Enabled, _Properties.Color_Normal, _Properties.Color_Disabled))
        ' Masking wins over casing: with PasswordChar '*' the text 'abc' paints as '***' whatever
        ' CharacterCasing is.
        If _Properties.PasswordChar = Chr(0) Then
            If _Properties.CharacterCasing = Windows.Forms.CharacterCasing.Upper Then
                Text = Text.ToUpper
            End If
            If _Properties.CharacterCasing = Windows.Forms.CharacterCasing.Lower Then
                Text = Text.ToLower
            End If
        Else
            Text = New String(_Properties.PasswordChar, Text.Length)
        End If
        ' Text is kept clear of scroll bars: a 100-pixel-wide client with a 16-pixel vertical bar
        ' leaves 84 pixels before TextOffset shifts the box.
        If _Properties.ScrollBarV IsNot Nothing Then bounds.Width -= _Properties.ScrollBarV.Properties.Width
        If _Properties.ScrollBarH IsNot Nothing Then bounds.Height -= _Properties.ScrollBarH.Properties.Height
        bounds.Offset(_Properties.TextOffset)
        ' Wrapping and alignment come from the property set, and MyBase.OnPaint is not called, so
        ' the Label's own text drawing is not used.
        ImageLib.PaintBorderPositionedText(e.Graphics, Text, Me.Font, IIf(_Properties.Enabled, _Properties.Text_Color_Normal, _Properties.Text_Color_Disabled), _Properties.TextAlign, _Properties.Borders, bounds, _Properties.Multiline, _Properties.WordWrap)
    End Sub

#End Region

End Class

End Namespace
