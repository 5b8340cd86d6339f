' Layers text settings on the pictured control properties: a string-table text id, normal and
' disabled text colors, text alpha, alignment, offset, font and the multiline flag. Most setters
' store the value and ask BaseControl to repaint. Text and Font also write straight into the
' control's Text and Font. The designer edits the text as a formatted string through Text_String
' and the font through the single Font property. FontName, FontSize and FontStyle each rebuild a
' font and route it through Font, which keeps the stored SimpleFont and the control in step.
Imports Evvono
Imports Evvono.ComponentModel
Imports Evvono.Windows.Forms
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports System.Windows.Forms
Imports Evvono.Drawing
Imports Microsoft.VisualBasic

Namespace DLG.TextControl
    Public MustInherit Class IClassProperties
        Inherits PicturedControl.IClassProperties

        ''' <summary>
        ''' As WithEvents fields, these keep ColorChanged attached to whichever text color object is
        ''' stored.
        ''' </summary>
        Private WithEvents _Text_Color_Normal As UIColor = BlackColor()
        Private WithEvents _Text_Color_Disabled As UIColor = GreyColor()
        Private _TextOffset As Point
        Private _TextAlpha As Byte = 255
        Private _TextAlign As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Private _Multiline As Boolean
        Private _TextID As Integer

        ''' <summary>
        ''' Repaints on in-place text color changes, but only once an owner object and control
        ''' exist.
        ''' </summary>
        Private Sub ColorChanged(ByVal sender As Evvono.Drawing.UIColor) Handles _Text_Color_Normal.ColorChanged, _Text_Color_Disabled.ColorChanged
            If Not BaseObject Is Nothing AndAlso Not (BaseControl Is Nothing) Then
                BaseControl.Refresh()
            End If
        End Sub

        Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)

            ' Runs after MyBase.New, so BaseControl is available. Seeding from the control's
            ' current font means _Font is set before the FontName, FontSize and FontStyle getters
            ' read it.
            Font = New SimpleFont(BaseControl.Font)

            ' The owning object must be a Label, or this cast throws InvalidCastException. With
            ' UseMnemonic set to False, an ampersand in the text is drawn literally instead of
            ' marking an access key.
            CType(BaseObject, System.Windows.Forms.Label).UseMnemonic = False

            ' Replaces the view installed by the base constructor, because this assignment runs
            ' later.
            _InheritedProperties = New InheritedProperties(Me)
        End Sub

        'Allows only Language resourced strings on this property
        <System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.All), _
         System.ComponentModel.Browsable(False)> _
        Public Overridable Property Text() As Integer
            Get
                Return _TextID
            End Get
            Set(ByVal Value As Integer)
                ' Value is a string-table id; the control shows STR.Tool.String of that id, so the
                ' displayed text comes from the table and is not stored here.
                _TextID = Value
                BaseControl.Text = STR.Tool.String(Value)
            End Set
        End Property

        <FromStringTable(), _
         DisplayName("Text"), _
         DontSave(), _
         EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
        Public Overridable Property Text_String() As String
            Get
                ' Nothing compares equal to 0 for an Integer, so an id of 0 is shown as an empty
                ' string.
                If Text = Nothing Then
                    Return ""
                End If
                ' Otherwise the grid shows the id formatted by STR.Tool.FormatID followed by the
                ' looked-up string; the setter reads an id back out with STR.Tool.GetID.
                Return STR.Tool.FormatID(Text, STR.Tool.IDFormat.BeginOfString) & STR.Tool.String(Text)
            End Get
            Set(ByVal Value As String)
                ' An empty string, or Nothing, which VB compares equal to "", resets the id to 0.
                If Value = "" Then
                    Text = Nothing
                Else
                    Text = STR.Tool.GetID(Value)
                End If
            End Set
        End Property

        <EnumCategory(EnumCategoryAttribute.eCategories.Text), _
        DisplayName("Disabled Text Color"), _
        System.ComponentModel.DefaultValue(GetType(Evvono.Drawing.UIColor), "RGB: 192, 192, 192")> _
        Public Property Text_Color_Disabled() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_Disabled
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                ' Unlike the background colors, there is no equality check: every assignment
                ' stores Value.CloneValue and repaints.
                _Text_Color_Disabled = Value.CloneValue
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Text), _
        DisplayName("Normal Text Color"), _
        System.ComponentModel.DefaultValue(GetType(Evvono.Drawing.UIColor), "RGB: 0, 0, 0")> _
        Public Property Text_Color_Normal() As Evvono.Drawing.UIColor
            Get
                Return _Text_Color_Normal
            End Get
            Set(ByVal Value As Evvono.Drawing.UIColor)
                _Text_Color_Normal = Value.CloneValue
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Text), _
         DisplayName("Text Alpha"), _
         System.ComponentModel.DefaultValue(255)> _
        Public Property TextAlpha() As Byte
            Get
                Return _TextAlpha
            End Get
            Set(ByVal Value As Byte)
                _TextAlpha = Value
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Text), _
        DisplayName("Text Alignment"), _
        System.ComponentModel.DefaultValue(GetType(System.Drawing.ContentAlignment), "MiddleCenter")> _
        Public Overridable Property TextAlign() As System.Drawing.ContentAlignment
            Get
                Return _TextAlign
            End Get
            Set(ByVal Value As System.Drawing.ContentAlignment)
                _TextAlign = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Text), _
         DisplayName("Text Offset")> _
        Public Property TextOffset() As Point
            Get
                Return _TextOffset
            End Get
            Set(ByVal Value As Point)
                _TextOffset = Value
                BaseControl.Refresh()
            End Set
        End Property

        Private _Font As SimpleFont

        <DontSave(), _
         EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Text)> _
        Public Property Font() As SimpleFont
            Get
                Return _Font
            End Get
            Set(ByVal Value As SimpleFont)
                _Font = Value
                ' _Font is assigned before ToFont runs, so a Nothing value is stored and then
                ' raises NullReferenceException. Otherwise the control's font and _Font agree
                ' after each assignment.
                BaseControl.Font = _Font.ToFont
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property FontName() As String
            Get
                Return _Font.Name
            End Get
            Set(ByVal Value As String)
                ' Size and style come from BaseControl.Font, and the unit is pixels. Example: with
                ' a 12-unit bold control font, setting FontName to N yields New Font(N, 12, Bold,
                ' Pixel).
                Font = New SimpleFont(New System.Drawing.Font(Value, BaseControl.Font.Size, BaseControl.Font.Style, GraphicsUnit.Pixel))
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property FontSize() As Single
            Get
                Return _Font.Size
            End Get
            Set(ByVal Value As Single)
                ' Name and style come from the control's font, and Value becomes the size in
                ' pixels.
                Font = New SimpleFont(New System.Drawing.Font(BaseControl.Font.Name, Value, BaseControl.Font.Style, GraphicsUnit.Pixel))
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Property FontStyle() As FontStyle
            Get
                Return _Font.Style
            End Get
            Set(ByVal Value As FontStyle)
                ' Replaces only the style; routing through Font updates the control as well.
                Font = New SimpleFont(New System.Drawing.Font(BaseControl.Font.Name, BaseControl.Font.Size, Value, GraphicsUnit.Pixel))
            End Set
        End Property

        <DisplayNameAttribute("Multiline"), _
        EnumCategory(EnumCategoryAttribute.eCategories.Behaviour)> _
        Public Overridable Property Multiline() As Boolean
            Get
                Return _Multiline
            End Get
            Set(ByVal Value As Boolean)
                ' The scrollable text properties override this and also drop both scroll bars when
                ' the flag becomes False.
                _Multiline = Value
                BaseControl.Refresh()
            End Set
        End Property

    End Class
End Namespace
