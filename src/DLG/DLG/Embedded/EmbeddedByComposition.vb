' Wraps references to named definitions in Instancer.Defs as small value objects, so a property
' can hold one definition name and be edited as a drop-down of matching definitions. The shared
' TypeConverter builds that list from the BaseObjectWantedAttribute entries on the edited property
' and turns names to and from strings. It rebuilds a wrapper by picking the class in this
' namespace named after the definition's base type. IEmbedded keeps only the name and looks the
' definition up again on each use. Toggle and Button read picture settings from it, while
' ScrollBar forwards its range properties by reflection to an orientation-prefixed property on a
' ScrollableContents.Provider.
Option Explicit On 
Option Strict On

Imports DLG.ScrollableContents
Imports DLG.Base.ScrollBar.IClassProperties
Imports Evvono
Imports System.Reflection
Imports Evvono.ComponentModel

Namespace DLG.Embedded
    ''' <summary>
    ''' Converter shared by every wrapper class here: it lets the property grid offer definition
    ''' names as a fixed drop-down and turns the chosen name back into a wrapper object.
    ''' </summary>
    Public Class TypeConverter
        Inherits System.ComponentModel.ExpandableObjectConverter

        ''' <summary>
        ''' Collects the base types allowed for the edited property from its
        ''' BaseObjectWantedAttribute entries, found by property name on the runtime type of the
        ''' edited instance. When there are none, it returns a one-element array holding
        ''' Invalid_Type. The context, its Instance and its PropertyDescriptor must not be Nothing,
        ''' and the property must exist on that type, or this throws.
        ''' </summary>
        Private Shared Function GetBaseTypeWanted(ByVal context As System.ComponentModel.ITypeDescriptorContext) As BaseTypes.eBaseTypes()
            Dim objType As Type = context.Instance.GetType()

            Dim pi As PropertyInfo = objType.GetProperty(context.PropertyDescriptor.Name)
            Dim attr() As Object = pi.GetCustomAttributes(GetType(BaseObjectWantedAttribute), False)
            Dim BaseObjectWanted() As BaseObjectWantedAttribute = CType(attr, BaseObjectWantedAttribute())
            If BaseObjectWanted.Length = 0 Then
                Return New BaseTypes.eBaseTypes() {BaseTypes.eBaseTypes.Invalid_Type}
            End If

            Dim TypesWanted As New ArrayList()
            For Each bowa As BaseObjectWantedAttribute In BaseObjectWanted
                TypesWanted.Add(bowa.BaseObjectWanted)
            Next
            Return CType(TypesWanted.ToArray(GetType(BaseTypes.eBaseTypes)), BaseTypes.eBaseTypes())
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            ' Checking only the first element is enough because Invalid_Type is returned only as
            ' the sole entry when no attribute is present.
            If GetBaseTypeWanted(context)(0) = BaseTypes.eBaseTypes.Invalid_Type Then Return False
            Return True
        End Function

        ''' <summary>
        ''' True limits the grid to the listed names, with no free text.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Builds "(none)" plus the matching names for each wanted type, then sorts them all
        ''' together, so "(none)" takes its place by sort order. For example, wanted type Button
        ''' with top-level Button definitions OK and Cancel gives those two names and "(none)",
        ''' sorted. A type named by two attributes adds its names twice.
        ''' </summary>
        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim TypesWanted() As BaseTypes.eBaseTypes = GetBaseTypeWanted(context)
            Dim names As ArrayList = New ArrayList()
            names.Add("(none)")
            Dim i As Integer
            For i = 0 To TypesWanted.Length - 1
                names.AddRange(GetStandardValues(TypesWanted(i)))
            Next
            names.Sort()
            Return New StandardValuesCollection(names)
        End Function

        ''' <summary>
        ''' Keeps the names of top-level definitions whose base equals TypeWanted, in
        ''' DefinitionNames order; a definition that is not top-level is left out even when its base
        ''' matches.
        ''' </summary>
        Public Overloads Shared Function GetStandardValues(ByVal TypeWanted As BaseTypes.eBaseTypes) As ArrayList
            Dim output As New ArrayList()
            Dim s As String
            Dim Defs As Evvono.Collections.DefinitionDictionary = Instancer.Defs

            For Each s In Defs.DefinitionNames
                If Defs(s).TopLevel AndAlso Defs(s).Base = TypeWanted Then output.Add(Defs(s).Name)
            Next
            Return output
        End Function
        ''' <summary>
        ''' Nothing becomes "(none)" to match the list entry. Without a context, the name goes
        ''' through BaseTypeStr and that result is used when it is not Nothing; with a context, the
        ''' stored name is returned as is.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object
            If destType Is GetType(String) Then
                If value Is Nothing Then Return "(none)"
                If context Is Nothing Then
                    Dim Output As String = BaseTypes.BaseTypeStr(value.ToString)
                    If Output Is Nothing Then Return value.ToString
                    Return Output
                Else
                    Return value.ToString
                End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destType)
        End Function

        ''' <summary>
        ''' An empty string or "(none)" gives Nothing; any other string must name a definition in
        ''' Instancer.Defs.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then
                If (value Is Nothing) OrElse CType(value, String) = "" OrElse CType(value, String) = "(none)" Then
                    Return Nothing
                End If
                ' A default definition is written under its base type string (see ConvertTo), and
                ' read back under its default name.
                If BaseTypes.BaseTypeStr(CType(value, String)) IsNot Nothing Then value = BaseTypes.DefaultTypeStr(CType(value, String))
                Dim d As Definition = Instancer.Defs(CType(value, String))
                ' Finds the wrapper class by the name of the definition's base type. For example,
                ' base VScrollbar gives DLG.Embedded.VScrollbar, which needs a constructor taking
                ' one String; if the class or constructor is not found, t or c is Nothing and the
                ' following line throws.
                Dim t As Type = Type.GetType("DLG.Embedded." & System.Enum.GetName(GetType(BaseTypes.eBaseTypes), d.Base))
                Dim c As ConstructorInfo = t.GetConstructor(New Type() {GetType(String)})
                ' The one-argument constructor is used, so a ScrollBar built here has no provider.
                Return CType(c.Invoke(New Object() {value}), IEmbedded)
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
        ''' <summary>
        ''' Strings are accepted in both directions whatever the context.
        ''' </summary>
        Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal t As Type) As Boolean
            If t Is GetType(String) Then Return True
            Return MyBase.CanConvertFrom(context, t)
        End Function
        Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal t As Type) As Boolean
            If t Is GetType(String) Then Return True
            Return MyBase.CanConvertTo(context, t)
        End Function
    End Class

    ''' <summary>
    ''' Wrapper for a toggle definition; each picture property looks the definition up again by name
    ''' and returns "" when the setting or its value is missing.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class Toggle
        Inherits IEmbedded

        Public Sub New(ByVal ButtonName As String)
            MyBase.New(ButtonName)
        End Sub
        Public ReadOnly Property PictureNormal() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Normal")
            End Get
        End Property
        Public ReadOnly Property PictureDown() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Down")
            End Get
        End Property
        Public ReadOnly Property AlphaMap() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_AlphaMap")
            End Get
        End Property
        Public ReadOnly Property PictureDisabled() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Disabled")
            End Get
        End Property
        Public ReadOnly Property PictureHighlight() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_High")
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Wrapper for a scrollbar definition that also exposes the range settings of one axis of a
    ''' ScrollableContents.Provider.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
   Public Class ScrollBar
        Inherits IEmbedded
        Private _Provider As ScrollableContents.Provider
        ''' <summary>
        ''' Fixed at construction from the definition's base type; the wrapper's own class,
        ''' VScrollbar or HScrollbar, plays no part.
        ''' </summary>
        Private ReadOnly _Orientation As ScrollbarOrientation
        ''' <summary>
        ''' Prefix "V" or "H" put before each range property name when reflecting on the provider.
        ''' </summary>
        Private ReadOnly _FirstLetter As String
        ''' <summary>
        ''' The range properties below read and write through provider. The single-argument
        ''' constructor leaves it unset.
        ''' </summary>
        Public Sub New(ByVal ScrollbarName As String, ByVal provider As ScrollableContents.Provider)
            Me.New(ScrollbarName)
            _Provider = provider
        End Sub
        ''' <summary>
        ''' The definition must exist when this runs, because it is read here; any base other than
        ''' VScrollbar is treated as horizontal.
        ''' </summary>
        Public Sub New(ByVal ScrollbarName As String)
            MyBase.New(ScrollbarName)

            If Me.Definition().Base = BaseTypes.eBaseTypes.VScrollbar Then
                _Orientation = ScrollbarOrientation.Vertical
                _FirstLetter = "V"
            Else
                _Orientation = ScrollbarOrientation.Horizontal
                _FirstLetter = "H"
            End If

        End Sub
        Public ReadOnly Property Orientation() As ScrollbarOrientation
            Get
                Return _Orientation
            End Get
        End Property

        ''' <summary>
        ''' Finds the public instance property named by the prefix plus PropName on the provider
        ''' type, e.g. "V" and "SmallChange" give VSmallChange; Nothing comes back when no such
        ''' property exists.
        ''' </summary>
        Private Function GetProp(ByVal PropName As String) As PropertyInfo
            Return GetType(ScrollableContents.Provider).GetProperty(_FirstLetter + PropName, BindingFlags.Instance Or BindingFlags.Public)
        End Function

        ''' <summary>
        ''' Each range property reads or writes the matching provider property by reflection; with
        ''' no provider, GetValue and SetValue on that instance property throw.
        ''' </summary>
        Public Property SmallChange() As Integer
            Get
                Return CType(GetProp("SmallChange").GetValue(_Provider, Nothing), Integer)
            End Get
            Set(ByVal Value As Integer)
                GetProp("SmallChange").SetValue(_Provider, Value, Nothing)
            End Set
        End Property
        Public Property LargeChange() As Integer
            Get
                Return CType(GetProp("LargeChange").GetValue(_Provider, Nothing), Integer)
            End Get
            Set(ByVal Value As Integer)
                GetProp("LargeChange").SetValue(_Provider, Value, Nothing)
            End Set
        End Property
        Public Property Maximum() As Integer
            Get
                Return CType(GetProp("Maximum").GetValue(_Provider, Nothing), Integer)
            End Get
            Set(ByVal Value As Integer)
                GetProp("Maximum").SetValue(_Provider, Value, Nothing)
            End Set
        End Property
        Public Property Minimum() As Integer
            Get
                Return CType(GetProp("Minimum").GetValue(_Provider, Nothing), Integer)
            End Get
            Set(ByVal Value As Integer)
                GetProp("Minimum").SetValue(_Provider, Value, Nothing)
            End Set
        End Property
        ''' <summary>
        ''' Inside the setter, Value is the argument, which shadows the property's own name.
        ''' </summary>
        Public Property Value() As Integer
            Get
                Return CType(GetProp("Value").GetValue(_Provider, Nothing), Integer)
            End Get
            Set(ByVal Value As Integer)
                GetProp("Value").SetValue(_Provider, Value, Nothing)
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Gives ConvertFrom a class to find for the VScrollbar base type; it only passes its arguments
    ''' on.
    ''' </summary>
    Public Class VScrollbar
        Inherits ScrollBar
        Public Sub New(ByVal ScrollbarName As String, ByVal provider As ScrollableContents.Provider)
            MyBase.New(ScrollbarName, provider)
        End Sub
        Public Sub New(ByVal ScrollbarName As String)
            MyBase.New(ScrollbarName)
        End Sub
    End Class
    ''' <summary>
    ''' Passes its arguments on; orientation still comes from the definition, so it reports Vertical
    ''' if given a VScrollbar definition.
    ''' </summary>
    Public Class HScrollbar
        Inherits ScrollBar
        Public Sub New(ByVal ScrollbarName As String, ByVal provider As ScrollableContents.Provider)
            MyBase.New(ScrollbarName, provider)
        End Sub
        Public Sub New(ByVal ScrollbarName As String)
            MyBase.New(ScrollbarName)
        End Sub
    End Class
    ''' <summary>
    ''' ListItem, ListBox, Label and EditBox add only a constructor: they carry just a definition
    ''' name, and their separate classes let ConvertFrom build one per base type.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class ListItem
        Inherits IEmbedded
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub
    End Class
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class ListBox
        Inherits IEmbedded
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub

    End Class
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class Label
        Inherits IEmbedded
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub
    End Class

    ''' <summary>
    ''' Base of every wrapper. ToString returns the stored definition name, which the converter uses
    ''' as the text. MergableProperty(False) keeps properties of this type out of the grid when
    ''' several objects are selected at once.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TypeConverter)), System.ComponentModel.MergableProperty(False)> _
    Public Class IEmbedded
        Private _Name As String
        ''' <summary>
        ''' Returns "" for a Nothing property name, a property absent from the definition, or one
        ''' with no value; otherwise it returns CStr of the value. The def argument must not be
        ''' Nothing.
        ''' </summary>
        Protected Shared Function GetPropVal(ByVal def As Definition, ByVal prop As String) As String
            If prop Is Nothing Then Return ""
            Dim val As PropertyValue = def.Properties(prop)
            If val Is Nothing OrElse val.Value Is Nothing Then Return ""
            Return CStr(val.Value)
        End Function
        Public Sub New(ByVal DefName As String)
            _Name = DefName
        End Sub
        Public Overrides Function ToString() As String
            Return _Name
        End Function
        ''' <summary>
        ''' Two wrappers of one kind naming the same definition are the same value: each read of an
        ''' embedded property builds a new wrapper, and Mono's grid counts a value as set only when
        ''' it reads back equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return obj IsNot Nothing AndAlso obj.GetType Is Me.GetType AndAlso obj.ToString = _Name
        End Function
        ''' <summary>
        ''' Looks the definition up on every call, so changes to Instancer.Defs show through.
        ''' </summary>
        Protected Function Definition() As Definition
            Return Instancer.Defs(_Name)
        End Function
        Public Function IsValid() As Boolean
            Return Instancer.Defs.Contains(_Name)
        End Function
    End Class
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class EditBox
        Inherits IEmbedded
        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
        End Sub
    End Class

    ''' <summary>
    ''' Same picture properties as Toggle, read the same way from the definition.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TypeConverter))> _
    Public Class Button
        Inherits IEmbedded

        Public Sub New(ByVal ButtonName As String)
            MyBase.New(ButtonName)
        End Sub
        Public ReadOnly Property PictureNormal() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Normal")
            End Get
        End Property
        Public ReadOnly Property PictureDown() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Down")
            End Get
        End Property
        Public ReadOnly Property AlphaMap() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_AlphaMap")
            End Get
        End Property
        Public ReadOnly Property PictureDisabled() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_Disabled")
            End Get
        End Property
        Public ReadOnly Property PictureHighlight() As String
            Get
                Return MyBase.GetPropVal(Definition, "Picture_High")
            End Get
        End Property

    End Class
End Namespace
