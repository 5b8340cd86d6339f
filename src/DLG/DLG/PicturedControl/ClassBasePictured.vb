' Holds the appearance settings of a pictured control and presents them to the property grid.
' IClassProperties keeps picture resource ids, the bitmaps loaded for those ids, the normal and
' disabled colors, an alpha level and the border edges, and most of its setters ask BaseControl to
' repaint after storing a change. Its constructor builds an InheritedProperties view over itself;
' that view forwards picture ids to the owner's setters and reports the colors as read-only text.
' The color objects are watched through WithEvents, so an in-place color edit also causes a
' repaint while an owner object and control are attached.
Imports Evvono.ComponentModel
Imports Evvono.ComponentModel.Design
Imports Evvono.Windows.Forms
Imports Evvono.ComponentModel.BaseObjectWantedAttribute
Imports System.Windows.Forms
Imports Evvono.Drawing
Imports Microsoft.VisualBasic
Imports Evvono

Namespace DLG.PicturedControl
    ''' <summary>
    ''' Every member casts _BaseProperties back to IClassProperties, so the wrapped object must be
    ''' of that type or the cast raises InvalidCastException.
    ''' </summary>
    Public Class InheritedProperties : Inherits Base.Object.IInheritedProperties

        ''' <summary>
        ''' IClassProperties.New passes itself here, so reads and writes on this view act on that
        ''' same instance.
        ''' </summary>
        Public Sub New(ByVal BaseProperties As IClassProperties)
            MyBase.New(BaseProperties)
        End Sub

        <EnumCategory(EnumCategoryAttribute.eCategories.Appearence), _
         DisplayNameAttribute("Disabled Color")> _
        Public Overridable ReadOnly Property Color_Disabled() As String
            Get
                ' The color is shown as its ToString text and cannot be edited from this view; the
                ' owner's Color_Disabled is the editable form.
                Return CType(_BaseProperties, IClassProperties).Color_Disabled.ToString
            End Get
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         DisplayName("Normal Color")> _
        Public Overridable ReadOnly Property Color_Normal() As String
            Get
                Return CType(_BaseProperties, IClassProperties).Color_Normal.ToString
            End Get
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         System.ComponentModel.DefaultValue(0), _
         DisplayName("Normal Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_Normal() As Integer
            Get
                ' Returns the owner's resource id, not a bitmap; 0 means no picture and matches
                ' the DefaultValue attribute.
                Return CType(_BaseProperties, IClassProperties).Picture_Normal
            End Get
            Set(ByVal Value As Integer)
                ' Writes through the owner's setter, so a change made here also loads the matching
                ' bitmap and repaints, the same as editing the owner directly.
                CType(_BaseProperties, IClassProperties).Picture_Normal = Value
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         System.ComponentModel.DefaultValue(0), _
         DisplayName("Disabled Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_Disabled() As Integer
            Get
                Return CType(_BaseProperties, IClassProperties).Picture_Disabled
            End Get
            Set(ByVal Value As Integer)
                ' Same forwarding as Picture_Normal; the owner's setter turns the id into a cached
                ' bitmap.
                CType(_BaseProperties, IClassProperties).Picture_Disabled = Value
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.DefaultValue(0), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         DisplayName("AlphaMap Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_AlphaMap() As Integer
            Get
                Return CType(_BaseProperties, IClassProperties).Picture_AlphaMap
            End Get
            Set(ByVal Value As Integer)
                ' The owner's setter can throw NotSupportedException for an 8-bit indexed image,
                ' and that exception reaches the caller of this setter unchanged.
                CType(_BaseProperties, IClassProperties).Picture_AlphaMap = Value
            End Set
        End Property

    End Class
    Public MustInherit Class IClassProperties
        Inherits Base.Object.IClassProperties

        ''' <summary>
        ''' Shared handler for in-place changes to either background color. The null checks let a
        ''' change arrive while no owner object or control is attached without failing; otherwise
        ''' the control repaints.
        ''' </summary>
        Private Sub ColorChanged(ByVal sender As Evvono.Drawing.UIColor) Handles _Color_Normal.ColorChanged, _Color_Disabled.ColorChanged
            If Not (BaseObject Is Nothing) AndAlso Not (BaseControl Is Nothing) Then
                BaseControl.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Resource ids of the three pictures; 0 (Nothing for an Integer) is the unset value that
        ''' DefaultValue(0) reports to the designer.
        ''' </summary>
        Private _Picture_Normal As Integer = Nothing
        Private _Picture_Disabled As Integer = Nothing
        ''' <summary>
        ''' Assigning a new UIColor to a WithEvents field rebinds ColorChanged to the new instance,
        ''' so the handler always follows whichever color object is currently stored.
        ''' </summary>
        Private WithEvents _Color_Normal As UIColor = WhiteColor()
        Private WithEvents _Color_Disabled As New UIColor
        ''' <summary>
        ''' Bitmaps produced from the resource ids. Their properties carry DontSave and are hidden
        ''' from the grid, while the id properties are the browsable ones.
        ''' </summary>
        Private _Picture_Normal_Img As Bitmap
        Private _Picture_Disabled_Img As Bitmap
        Private _Picture_AlphaMap As Integer = Nothing
        Private _Borders As Evvono.Windows.Forms.BorderEdges
        Private _Picture_AlphaMap_Img As Bitmap
        ''' <summary>
        ''' Opacity as a Byte, 0 to 255; 255 is also the declared DefaultValue.
        ''' </summary>
        Private _Alpha As Byte = 255

        Public Sub New(ByVal BaseObject As Base.Object, ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
            ' Installs the property-grid view for this object. A derived constructor that assigns
            ' _InheritedProperties again after MyBase.New replaces this view, because the later
            ' assignment wins.
            _InheritedProperties = New InheritedProperties(Me)
        End Sub

        ''' <summary>
        ''' Cached bitmap for Picture_Normal, filled by that property's setter; setting it directly
        ''' changes neither the id nor the display.
        ''' </summary>
        <System.ComponentModel.BrowsableAttribute(False), _
         DontSave()> _
        Public Overridable Property Picture_Normal_Img() As Bitmap
            Get
                Return _Picture_Normal_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_Normal_Img = Value
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False), _
         DontSave()> _
        Public Overridable Property Picture_Disabled_Img() As Bitmap
            Get
                Return _Picture_Disabled_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_Disabled_Img = Value
            End Set
        End Property

        <System.ComponentModel.BrowsableAttribute(False), _
         DontSave()> _
        Public Overridable Property Picture_AlphaMap_Img() As Bitmap
            Get
                Return _Picture_AlphaMap_Img
            End Get
            Set(ByVal Value As Bitmap)
                _Picture_AlphaMap_Img = Value
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         System.ComponentModel.DefaultValue(0), _
         DisplayName("Normal Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_Normal() As Integer
            Get
                Return _Picture_Normal
            End Get
            Set(ByVal Value As Integer)
                ' Resolves the new id through IMG.Tool.GetImage, which also receives the current
                ' backing field, and caches the bitmap it returns. The repaint that follows needs
                ' BaseControl to be set.
                Picture_Normal_Img = IMG.Tool.GetImage(_Picture_Normal, Value)
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         System.ComponentModel.DefaultValue(0), _
         DisplayName("Disabled Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_Disabled() As Integer
            Get
                Return _Picture_Disabled
            End Get
            Set(ByVal Value As Integer)
                ' Same lookup as Picture_Normal, storing the result in the disabled-picture cache.
                Picture_Disabled_Img = IMG.Tool.GetImage(_Picture_Disabled, Value)
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         System.ComponentModel.TypeConverter(GetType(ImageResourceTypeConverter)), _
         System.ComponentModel.DefaultValue(0), _
         DisplayName("AlphaMap Picture"), _
         System.ComponentModel.Editor(GetType(ImageResourceEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property Picture_AlphaMap() As Integer
            Get
                Return _Picture_AlphaMap
            End Get
            Set(ByVal Value As Integer)
                ' Loads the alpha map for the new id before its format is checked.
                Picture_AlphaMap_Img = IMG.Tool.GetImage(_Picture_AlphaMap, Value)
                ' An 8-bit indexed bitmap is rejected. The cache is first reloaded with id 0, so
                ' the refused image is not left in Picture_AlphaMap_Img when NotSupportedException
                ' reaches the caller. A Nothing result passes the check and stays cached.
                If Not Picture_AlphaMap_Img Is Nothing AndAlso Picture_AlphaMap_Img.PixelFormat = System.Drawing.Imaging.PixelFormat.Format8bppIndexed Then
                    Picture_AlphaMap_Img = IMG.Tool.GetImage(_Picture_AlphaMap, 0)
                    Throw New NotSupportedException("The image must be grayscale")
                End If
            End Set
        End Property

        <System.ComponentModel.DefaultValue(GetType(UIColor), "RGB:255,255,255"), _
         Evvono.Drawing.Design.AllowedColorType(Evvono.Drawing.Design.UIColorEditor.eColorTypeFlags.RGB Or Evvono.Drawing.Design.UIColorEditor.eColorTypeFlags.System), _
         EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         DisplayName("Normal Color")> _
        Public Overridable Property Color_Normal() As UIColor
            Get
                Return _Color_Normal
            End Get
            Set(ByVal Value As UIColor)
                ' The Equals check skips the work when an equal color is assigned again, so there
                ' is no needless repaint. The stored object is Value.CloneValue rather than Value,
                ' and storing it in the WithEvents field moves the ColorChanged subscription onto
                ' that stored object.
                If Not _Color_Normal.Equals(Value) Then
                    _Color_Normal = Value.CloneValue
                    BaseControl.Refresh()
                End If
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         DisplayNameAttribute("Disabled Color"), _
         System.ComponentModel.DefaultValue(GetType(UIColor), "")> _
        Public Overridable Property Color_Disabled() As UIColor
            Get
                Return _Color_Disabled
            End Get
            Set(ByVal Value As UIColor)
                ' Same compare, store and repaint sequence as Color_Normal.
                If Not _Color_Disabled.Equals(Value) Then
                    _Color_Disabled = Value.CloneValue
                    BaseControl.Refresh()
                End If
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Appearence), _
         DisplayName("Alpha"), _
         System.ComponentModel.DefaultValue(255)> _
        Public Overridable Property Alpha() As Byte
            Get
                Return _Alpha
            End Get
            Set(ByVal Value As Byte)
                ' Any Byte is accepted, and the repaint runs even when the value is unchanged.
                _Alpha = Value
                BaseControl.Refresh()
            End Set
        End Property

        <EnumCategoryAttribute(EnumCategoryAttribute.eCategories.Behaviour), _
        DisplayName("Borders")> _
        Public Overridable Property Borders() As BorderEdges
            Get
                Return _Borders
            End Get
            Set(ByVal Value As BorderEdges)
                ' Stores the border edge set and repaints; the new value is not compared with the
                ' previous one.
                _Borders = Value
                BaseControl.Refresh()
            End Set
        End Property

    End Class

End Namespace
