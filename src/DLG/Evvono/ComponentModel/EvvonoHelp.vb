' Provides the shared design-time and lookup support for the dialog objects. Entry wraps a numeric
' string-table ID. Through EntryConverter, it converts to and from its integer ID or a display
' string built by STR.Tool. StringtableStringsObjectEditor and SequenceFileName plug into the
' property grid as type editors. The dictionaries store PropertyValue and DLG.Definition objects
' by name, and CustomPropertyCollection holds CustomProperty name/value pairs, passes each
' inserted name through DLG.Instancer.UniqueName and raises Changed. The BaseTypes module keeps
' one table of built-in base types, filled on first use, that maps between eBaseTypes values, type
' strings, display texts, object types and properties types, and falls back to DLG.Instancer.Defs
' for user definitions.
Option Strict On

Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Evvono.ComponentModel

    ''' <summary>
    ''' Entry is a value type whose only instance state is ID; ID 0 means no entry, and both Text
    ''' and ToString then give an empty string.
    ''' </summary>
    <FromStringTable()> _
    <System.ComponentModel.TypeConverter(GetType(EntryConverter))> _
    Public Structure Entry
        Public ID As Integer
        ''' <summary>
        ''' Shared by every Entry, not held per value: it is True only while GetID runs in the
        ''' setter, so any Text assignment reached during that call exits without effect instead of
        ''' recursing.
        ''' </summary>
        Private Shared AlreadyHere As Boolean

        <FromStringTable(), EnumCategory(EnumCategoryAttribute.eCategories.General)> Public Property Text() As String
            Get
                If ID = 0 Then
                    Return ""
                End If
                ' The display form is STR.Tool.FormatID of the ID in its BeginOfString format,
                ' followed by the table string for that ID; ToString builds the same text.
                Return STR.Tool.FormatID(ID, STR.Tool.IDFormat.BeginOfString) & STR.Tool.[String](ID)
            End Get
            Set(ByVal Value As String)
                ' An empty string clears the entry to ID 0 and also resets the shared guard.
                If Value = "" Then
                    ID = 0
                    AlreadyHere = False
                ElseIf AlreadyHere Then
                    Exit Property
                Else
                    AlreadyHere = True
                    ' The guard is raised around GetID so that a nested Text assignment exits
                    ' early; if GetID throws, the guard stays True and later non-empty assignments
                    ' are skipped until an empty string is assigned.
                    ID = STR.Tool.GetID(Value)
                    AlreadyHere = False
                End If
            End Set

        End Property

        ''' <summary>
        ''' Kept in step with the Text getter, so the converter's string output matches what is
        ''' shown for Text.
        ''' </summary>
        Public Overrides Function ToString() As String
            If ID = 0 Then Return ""
            Return STR.Tool.FormatID(ID, STR.Tool.IDFormat.BeginOfString) & STR.Tool.[String](ID)
        End Function
    End Structure

    ''' <summary>
    ''' Lets designers convert Entry values to and from Integer (the raw ID) and String (the display
    ''' text).
    ''' </summary>
    Public Class EntryConverter
        Inherits System.ComponentModel.TypeConverter

        Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            Return sourceType Is GetType(Integer) Or sourceType Is GetType(String)
        End Function

        Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            Return destinationType Is GetType(Integer) Or destinationType Is GetType(String)
        End Function

        ''' <summary>
        ''' Result starts as a default Entry with ID 0. An Integer becomes the ID directly, while a
        ''' String goes through the Text setter, so an empty string yields ID 0 and other text is
        ''' resolved by STR.Tool.GetID. Any other source type throws ArgumentException.
        ''' </summary>
        Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            Dim Result As Entry
            If TypeOf value Is Integer Then
                Result.ID = CType(value, Integer)
            ElseIf TypeOf value Is String Then
                Result.Text = CType(value, String)
            Else
                Throw New ArgumentException()
            End If
            Return Result
        End Function

        ''' <summary>
        ''' value must be a boxed Entry or the CType fails. Integer gives the ID and String gives
        ''' ToString, so ID 0 converts to an empty string; other destination types throw
        ''' ArgumentException.
        ''' </summary>
        Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType Is GetType(Integer) Then
                Return CType(value, Entry).ID
            ElseIf destinationType Is GetType(String) Then
                Return CType(value, Entry).ToString
            End If
            Throw New ArgumentException()
        End Function
    End Class

    ''' <summary>
    ''' Array editor whose element type is Entry; returning None from GetEditStyle means the
    ''' property grid offers no drop-down or dialog button for it.
    ''' </summary>
    Public Class StringtableStringsObjectEditor
        Inherits ArrayEditor

        Public Sub New()
            MyBase.New(GetType(Entry))
        End Sub

        Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return UITypeEditorEditStyle.None
        End Function
    End Class

    Public Class SequenceFileName
        Inherits System.Windows.Forms.Design.FileNameEditor

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The filter is a list of description|pattern pairs giving four choices: the first covers
        ''' .avi, .mpg and .mpeg together, and the last matches any file.
        ''' </summary>
        Protected Overrides Sub InitializeDialog(ByVal openFileDialog As System.Windows.Forms.OpenFileDialog)
            openFileDialog.Title = "Select Sequence File"
            openFileDialog.Filter = "All supported video files|*.avi;*.mpg;*.mpeg|AVI files|*.avi|MPEG files|*.mpg;*.mpeg|All Files|*.*"
        End Sub

    End Class
End Namespace

Namespace Evvono.Collections
    ''' <summary>
    ''' Stores PropertyValue objects under their Name; the Shadows members narrow the base's
    ''' object-typed API to PropertyValue.
    ''' </summary>
    Public Class PropertyValueDictionary
        Inherits INoCaseUnsortedDictionaryBase

        ''' <summary>
        ''' Each element of initial is added through Add in array order; a Nothing array leaves the
        ''' dictionary empty.
        ''' </summary>
        Public Sub New(Optional ByVal initial() As ComponentModel.PropertyValue = Nothing)
            If initial IsNot Nothing Then
                Dim i As Integer
                For i = 0 To initial.Length - 1
                    Add(initial(i))
                Next
            End If
        End Sub

        Public Shadows Function Add(ByVal PropertyValue As ComponentModel.PropertyValue) As Boolean
            ' Returns the base's result. The key is taken from the value, so Name must be set
            ' before adding.
            Return MyBase.Add(PropertyValue.Name, PropertyValue)
        End Function

        Public Shadows Sub Remove(ByVal PropertyName As String)
            MyBase.Remove(PropertyName)
        End Sub

        Public Shadows Function Contains(ByVal PropertyName As String) As Boolean
            Contains = MyBase.Contains(PropertyName)
        End Function

        Public Overloads Default Property PropertyValue(ByVal PropertyName As String) As ComponentModel.PropertyValue
            Get
                ' A missing name gives Nothing here, whatever the base indexer would do for an
                ' unknown key.
                If Not MyBase.Contains(PropertyName) Then
                    Return Nothing
                End If
                Return CType(MyBase.Item(PropertyName), ComponentModel.PropertyValue)
            End Get
            Set(ByVal Value As ComponentModel.PropertyValue)
                ' The setter stores under PropertyName as given, which need not match Value.Name.
                MyBase.Item(PropertyName) = Value
            End Set
        End Property

        Public ReadOnly Property PropertyNames() As ICollection
            Get
                Return MyBase.Names
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as PropertyValueDictionary, for DLG.Definition keyed by Definition.Name; only
    ''' code in the same assembly can construct it.
    ''' </summary>
    Public Class DefinitionDictionary
        Inherits INoCaseUnsortedDictionaryBase

        Friend Sub New(Optional ByVal initial() As DLG.Definition = Nothing)
            If initial IsNot Nothing Then
                Dim i As Integer
                For i = 0 To initial.Length - 1
                    Add(initial(i))
                Next
            End If
        End Sub

        Public Shadows Function Add(ByVal Definition As DLG.Definition) As Boolean
            Return MyBase.Add(Definition.Name, Definition)
        End Function

        Public Shadows Sub Remove(ByVal DefinitionName As String)
            MyBase.Remove(DefinitionName)
        End Sub

        Public Shadows Function Contains(ByVal DefinitionName As String) As Boolean
            Contains = MyBase.Contains(DefinitionName)
        End Function

        Public Overloads Default Property Definition(ByVal DefinitionName As String) As DLG.Definition
            Get
                ' Unlike PropertyValueDictionary, there is no Contains check: an unknown name gets
                ' whatever the base indexer returns or throws.
                Return CType(MyBase.Item(DefinitionName), DLG.Definition)
            End Get
            Set(ByVal Value As DLG.Definition)
                MyBase.Item(DefinitionName) = Value
            End Set
        End Property

        Public ReadOnly Property DefinitionNames() As ICollection
            Get
                Return MyBase.Names
            End Get
        End Property
    End Class
End Namespace

Namespace Evvono.ComponentModel
    ''' <summary>
    ''' Name and Type are fixed at construction and only Value can change later; nothing checks that
    ''' Value is of Type.
    ''' </summary>
    Public Class PropertyValue
        Private _Name As String
        Private _Value As Object
        Private _Type As Type

        Public Sub New(ByVal n As String, ByVal t As Type, ByVal v As Object)
            _Name = n
            _Type = t
            _Value = v
        End Sub

        Public ReadOnly Property Type() As Type
            Get
                Return _Type
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal Value As Object)
                _Value = Value
            End Set
        End Property
    End Class

    '**
    '* A marker which tells me that the property can
    '* be/is taken directly from the Stringtables.
    '**
    <AttributeUsage(AttributeTargets.Struct Or AttributeTargets.Property)> _
    Public Class FromStringTableAttribute
        Inherits Attribute

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    '**
    '* A marker for a property that should be saved
    '* only if it is different than its default value.
    '**
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class DontSaveOnDefAttribute
        Inherits Attribute

        Public Sub New()
            MyBase.New()
        End Sub
    End Class


    '**
    '* A marker which tells me that the property should
    '* never be saved.
    '**
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class DontSaveAttribute
        Inherits Attribute

        Public Sub New()
            MyBase.New()
        End Sub
    End Class


    '**
    '* A class which contains only two strings -> Name & Value
    '**
    Public Class CustomProperty
        Implements ICloneable

        ' instance variables
        Private _Name As String
        Private _Value As String

        ' constructor
        Public Sub New(ByVal n As String, ByVal v As String)
            _Name = n
            _Value = v
        End Sub

        ''' <summary>
        ''' Gives the default name CustomProperty1, the same name CustomPropertyCollection assigns
        ''' to an unnamed item on insert, and an empty value.
        ''' </summary>
        Public Sub New()
            _Name = "CustomProperty1"
            _Value = ""
        End Sub

        ' Properties
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal Value As String)
                _Value = Value
            End Set
        End Property

        ' Methods
        Public Overloads Overrides Function ToString() As String
            ' An empty name shows as CustomProperty, so the item never displays as blank text.
            If _Name = "" Then
                Return "CustomProperty"
            End If

            Return _Name
        End Function

        Public Function CloneValue() As CustomProperty
            ' Clone is called on both fields, so neither may be Nothing here; strings are
            ' immutable, so the copy shares no mutable state with the original.
            Return New CustomProperty(CStr(_Name.Clone), CStr(_Value.Clone))
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CloneValue()
        End Function
    End Class
End Namespace

Namespace Evvono.Collections
    ''' <summary>
    ''' Holds CustomProperty items in insertion order, plus a separate Names list used to make each
    ''' inserted name unique.
    ''' </summary>
    Public Class CustomPropertyCollection
        Inherits CollectionBase
        Implements ICloneable

        ''' <summary>
        ''' Raised when the collection is cleared or an item is added, as the grid's collection
        ''' editor does when it refills the collection in place.
        ''' </summary>
        Public Event Changed()

        ''' <summary>
        ''' Each initial item is copied with CloneValue before insertion, so the new collection
        ''' never shares items with the array; every insert passes through OnInsert.
        ''' </summary>
        Public Sub New(Optional ByVal initial() As ComponentModel.CustomProperty = Nothing)
            If initial IsNot Nothing Then
                Dim i As Integer
                For i = 0 To initial.Length - 1
                    List.Add(initial(i).CloneValue)
                Next
            End If
        End Sub

        Public Function Add(ByVal Value As ComponentModel.CustomProperty) As Boolean
            ' Matching is by name, ignoring case. An existing item keeps its object and name and
            ' only takes over Value; otherwise Value itself, not a copy, is appended.
            Dim Pos As Integer = IndexOf(Value.Name)
            If Pos = -1 Then
                List.Add(Value)
            Else
                CType(List(Pos), ComponentModel.CustomProperty).Value = Value.Value
            End If
        End Function

        Public Overloads Sub Remove(ByVal value As ComponentModel.CustomProperty)
            List.Remove(value)
        End Sub

        Public Overloads Function Contains(ByVal value As ComponentModel.CustomProperty) As Boolean
            Contains = List.Contains(value)
        End Function

        Public Function IndexOf(ByVal PropName As String) As Integer
            ' Both sides are lowered with ToLower, so Width and WIDTH match; PropName must not be
            ' Nothing. Returns -1 when no item has the name.
            Dim key As String = PropName.ToLower
            Dim i As Integer
            For i = 0 To List.Count - 1
                If CType(List(i), ComponentModel.CustomProperty).Name.ToLower = key Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Default Public Overloads Property Item(ByVal index As Integer) As ComponentModel.CustomProperty
            Get
                Return CType(List(index), ComponentModel.CustomProperty)
            End Get
            Set(ByVal Value As ComponentModel.CustomProperty)
                ' Replacing an item here goes through CollectionBase's set path rather than
                ' OnInsert, so the new name is not made unique, not added to Names, and Changed is
                ' not raised.
                List(index) = Value
            End Set
        End Property

        ' The array name collection
        Private Names As New ArrayList
        ' Overridden to store name in array
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
            ' Add to name collection
            If CType(value, ComponentModel.CustomProperty).Name = "" Then CType(value, ComponentModel.CustomProperty).Name = "CustomProperty1"
            ' An empty name is first set to CustomProperty1, then the name and the names already
            ' inserted go to DLG.Instancer.UniqueName. Names only grows here and is emptied on
            ' clear; removing an item does not take its name out.
            DLG.Instancer.UniqueName(CType(value, ComponentModel.CustomProperty).Name, Names.ToArray)
            Names.Add(CType(value, ComponentModel.CustomProperty).Name)
            MyBase.OnInsert(index, value)
            ' CollectionBase calls OnInsert before the item is stored, so Changed handlers run
            ' while the list does not yet hold the new item.
            RaiseEvent Changed()
        End Sub

        ' Overridden to empty name array
        Protected Overrides Sub OnClearComplete()
            ' Clear empties the list first and then calls this, so Names is reset together with
            ' the items and listeners are told once.
            Names.Clear()
            RaiseEvent Changed()
        End Sub

        Public Overridable Overloads Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            List.CopyTo(array, index)
        End Sub

        Public Overridable Overloads Function ToArray() As ComponentModel.CustomProperty()
            ' The upper bound is Count - 1, so an empty collection gives a zero-length array
            ' (bound -1), and three items give bounds 0 to 2.
            Dim pValues(List.Count - 1) As ComponentModel.CustomProperty
            List.CopyTo(pValues, 0)
            Return pValues
        End Function

        Public Function CloneCollection() As CustomPropertyCollection
            ' Goes through the constructor, which clones every item, so the copy shares no
            ' CustomProperty objects with this collection.
            Return New CustomPropertyCollection(ToArray)
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CloneCollection()
        End Function
    End Class
End Namespace

'//////////////////////////////////////////////////////////////////////////////
'///
'/// NOTE - Here the base types are defined
'///
'//////////////////////////////////////////////////////////////////////////////
Namespace Evvono.ComponentModel
    Public Module BaseTypes
        ''' <summary>
        ''' Five parallel ArrayLists hold, at the same index, one base type's enum value, type
        ''' string, object type, properties type and display text; every lookup finds an index in
        ''' one list and reads another at that index.
        ''' </summary>
        Private Class BaseTypesConverterInternal

            Private Sub New()
                _t = New ArrayList
                _s = New ArrayList
                _o = New ArrayList
                _p = New ArrayList
                _d = New ArrayList
                ' Registration order fixes the order that t() returns, and so the order in which
                ' AddDefaultDefinitions adds definitions; Invalid_Type and the Begin_ markers are
                ' never registered.
                Add("g_def_frame", eBaseTypes.Frame, GetType(DLG.Base.Frame), GetType(DLG.Base.Frame.ClassProperties))
                Add("g_def_label", eBaseTypes.Label, GetType(DLG.Base.Label), GetType(DLG.Base.Label.ClassProperties))
                Add("g_def_buttn", eBaseTypes.Button, GetType(DLG.Base.Button), GetType(DLG.Base.Button.ClassProperties))
                Add("g_def_toggl", eBaseTypes.Toggle, GetType(DLG.Base.Toggle), GetType(DLG.Base.Toggle.ClassProperties))
                Add("g_def_edtbx", eBaseTypes.EditBox, GetType(DLG.Base.EditBox), GetType(DLG.Base.EditBox.ClassProperties))
                Add("g_def_lstbx", eBaseTypes.ListBox, GetType(DLG.Base.ListBox), GetType(DLG.Base.ListBox.ClassProperties))
                Add("g_def_combo", eBaseTypes.ComboBox, GetType(DLG.Base.ComboBox), GetType(DLG.Base.ComboBox.ClassProperties))
                Add("g_def_seqbx", eBaseTypes.SequenceBox, GetType(DLG.Base.SequenceBox), GetType(DLG.Base.SequenceBox.ClassProperties))
                Add("g_def_picbx", eBaseTypes.PictureBox, GetType(DLG.Base.PictureBox), GetType(DLG.Base.PictureBox.ClassProperties))
                Add("g_def_hscrl", eBaseTypes.HScrollbar, GetType(DLG.Base.HScrollbar), GetType(DLG.Base.HScrollbar.ClassProperties))
                Add("g_def_vscrl", eBaseTypes.VScrollbar, GetType(DLG.Base.VScrollbar), GetType(DLG.Base.VScrollbar.ClassProperties))
                Add("g_def_litem", eBaseTypes.ListItem, GetType(DLG.Base.ListItem), GetType(DLG.Base.Frame.ClassProperties))
                Add("g_def_uicnt", eBaseTypes.Container, GetType(DLG.Base.Container), GetType(DLG.Base.Container.ClassProperties))
                Add("g_def_tabbd", eBaseTypes.Tabbed, GetType(DLG.Base.Tabbed), GetType(DLG.Base.Tabbed.ClassProperties))
                Add("g_def_tabpg", eBaseTypes.TabPage, GetType(DLG.Base.TabPage), GetType(DLG.Base.TabPage.ClassProperties))
            End Sub

            Private Sub Add(ByVal s As String, ByVal t As eBaseTypes, ByVal o As Type, ByVal p As Type)
                _t.Add(t)
                _s.Add(s)
                _o.Add(o)
                _p.Add(p)
                ' The display text comes from the enum name, so eBaseTypes.Frame gives < Default
                ' Frame >.
                _d.Add("< Default " & System.Enum.GetName(GetType(eBaseTypes), t) & " >")
            End Sub
            Private Shared _t, _s, _o, _p, _d As ArrayList
            ''' <summary>
            ''' Initialising this shared field runs the private constructor once, filling the shared
            ''' lists before any shared function reads them; _t to _d have no initialisers of their
            ''' own that could reset them.
            ''' </summary>
            Private Shared bct As BaseTypesConverterInternal = New BaseTypesConverterInternal

            Public Shared Function t(ByVal s As String) As eBaseTypes
                ' The argument is first normalised through s(String), which accepts display text
                ' or a type string. An unknown string yields Nothing, IndexOf gives -1, and the
                ' result is Invalid_Type.
                Dim i As Integer = _s.IndexOf(BaseTypesConverterInternal.s(s))
                If i >= 0 Then
                    Return CType(_t.Item(i), eBaseTypes)
                End If
                Return eBaseTypes.Invalid_Type
            End Function

            Public Shared Function t() As eBaseTypes()
                Return CType(_t.ToArray(GetType(eBaseTypes)), eBaseTypes())
            End Function

            Public Shared Function t(ByVal o As Type) As eBaseTypes
                ' Lookups by Type use Equals, so only the exact registered class matches. An
                ' unregistered one reaches Item(-1), which throws ArgumentOutOfRangeException;
                ' BaseType2Type, BaseType2PropertiesType, Type2BaseType and BaseType2String catch
                ' that for the functions without a -1 check.
                Return CType(_t.Item(_o.IndexOf(o)), eBaseTypes)
            End Function

            Public Shared Function s(ByVal o As Type) As String
                Return CStr(_s.Item(_o.IndexOf(o)))
            End Function

            ''' <summary>
            ''' Display text is tried first, then the type string itself. Comparisons are exact and
            ''' case-sensitive, so both &lt; Default Label &gt; and g_def_label give g_def_label.
            ''' </summary>
            Public Shared Function s(ByVal d As String) As String
                Dim i As Integer = _d.IndexOf(d)
                If i < 0 Then
                    i = _s.IndexOf(d)
                End If
                If i < 0 Then Return Nothing
                Return CStr(_s.Item(i))
            End Function

            Public Shared Function s(ByVal t As eBaseTypes) As String
                Return CStr(_s.Item(_t.IndexOf(t)))
            End Function

            Public Shared Function o(ByVal t As eBaseTypes) As Type
                Return CType(_o.Item(_t.IndexOf(t)), Type)
            End Function

            Public Shared Function d(ByVal t As eBaseTypes) As String
                Return CStr(_d.Item(_t.IndexOf(t)))
            End Function

            Public Shared Function o(ByVal s As String) As Type
                Return CType(_o.Item(_s.IndexOf(BaseTypesConverterInternal.s(s))), Type)
            End Function

            Public Shared Function p(ByVal t As eBaseTypes) As Type
                Return CType(_p.Item(_t.IndexOf(t)), Type)
            End Function

            Public Shared Function p(ByVal s As String) As Type
                Return CType(_p.Item(_s.IndexOf(BaseTypesConverterInternal.s(s))), Type)
            End Function

            Public Shared Function p(ByVal o As Type) As String
                Return CStr(_p.Item(_o.IndexOf(o)))
            End Function
        End Class

        ''' <summary>
        ''' Members take consecutive values from 0, so the Begin_ markers sit at 1, 5, 16 and 18 and
        ''' split the real types into ranges: Container to Tabbed are 2-4, Label to VScrollbar 6-15,
        ''' ListItem 17, and TabPage 19.
        ''' </summary>
        Public Enum eBaseTypes
            Invalid_Type
            Begin_ContainerObjects
            Container
            Frame
            Tabbed
            Begin_ChildObjects
            Label
            Button
            Toggle
            EditBox
            ComboBox
            ListBox
            PictureBox
            SequenceBox
            HScrollbar
            VScrollbar
            Begin_EmbeddedOnlyObjects
            ListItem
            Begin_EndHere
            TabPage
        End Enum

        ''' <summary>
        ''' Any failure, such as a marker value with no table row, becomes Nothing.
        ''' </summary>
        Function BaseType2Type(ByVal baseType As eBaseTypes) As Type
            Try
                Return BaseTypesConverterInternal.o(baseType)

            Catch
                Return Nothing
            End Try
        End Function

        Function BaseType2PropertiesType(ByVal baseType As eBaseTypes) As Type
            Try
                Return BaseTypesConverterInternal.p(baseType)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Maps the object's exact runtime type; a Nothing object or an unregistered subclass is
        ''' caught and gives Invalid_Type.
        ''' </summary>
        Function Type2BaseType(ByVal BaseObj As DLG.Base.Object) As eBaseTypes
            Try
                Return BaseTypesConverterInternal.t(BaseObj.GetType)
            Catch
                Return eBaseTypes.Invalid_Type
            End Try
        End Function

        Function String2BaseType(ByVal TypeString As String) As eBaseTypes
            ' Built-in type strings and display texts are tried first. Only when both fail is the
            ' string looked up as a user definition in DLG.Instancer.Defs, whose Base is returned.
            Dim Result As eBaseTypes = BaseTypesConverterInternal.t(TypeString)
            If Result = eBaseTypes.Invalid_Type Then
                If DLG.Instancer.Defs.Contains(TypeString) Then
                    Return DLG.Instancer.Defs(TypeString).Base
                End If
                Return eBaseTypes.Invalid_Type
            End If
            Return Result
        End Function

        Function BaseType2String(ByVal BaseType As eBaseTypes) As String
            Try
                Return BaseTypesConverterInternal.s(BaseType)
            Catch
                ' Unlike the converters above, this one returns no fallback value; any lookup
                ' failure is rethrown as a plain Exception.
                Throw New System.Exception("Unsupported type")
            End Try
        End Function

        Public Sub AddDefaultDefinitions()
            For Each bt As eBaseTypes In BaseTypesConverterInternal.t()
                Try
                    ' Each registered base type gets its own Definition; an exception from one,
                    ' such as a failed Add, is swallowed so the rest are still added.
                    DLG.Instancer.Defs.Add(New DLG.Definition(bt))
                Catch
                End Try
            Next

        End Sub

        ''' <summary>
        ''' There is no catch here: a value without a table row, such as a Begin_ marker, throws
        ''' from the Item(-1) lookup.
        ''' </summary>
        Public Function DefaultTypeStr(ByVal type As eBaseTypes) As String
            Return BaseTypesConverterInternal.d(type)
        End Function

        Public Function BaseTypeStr(ByVal d As String) As String
            Return BaseTypesConverterInternal.s(d)
        End Function

        Public Function DefaultTypeStr(ByVal s As String) As String
            ' Normalises s to a type string, then back to the enum, then out to display text, so
            ' g_def_buttn gives < Default Button >. An unknown s ends in Invalid_Type, which has
            ' no row, so d throws.
            Return BaseTypesConverterInternal.d(BaseTypesConverterInternal.t(BaseTypeStr(s)))
        End Function


        ''' <summary>
        ''' Walks the definition chain through each Definition's Type, comparing names without case.
        ''' It returns False when ObjToTest is not a definition, or when a definition's Type equals
        ''' its own name; that check comes before the match, so such a definition never matches
        ''' itself, while any other ObjToTest counts when it equals PotentialAncestor.
        ''' </summary>
        Public Function IsSomewhatAncestorOf(ByRef PotentialAncestor As String, ByVal ObjToTest As String) As Boolean
            If Not DLG.Instancer.Defs.Contains(ObjToTest) Then Return False
            Dim Def As DLG.Definition = DLG.Instancer.Defs(ObjToTest)
            If Def.Type = ObjToTest Then Return False
            If ObjToTest.ToLower = PotentialAncestor.ToLower Then Return True
            Return IsSomewhatAncestorOf(PotentialAncestor, Def.Type)
        End Function

    End Module

    ''' <summary>
    ''' AllowMultiple lets one property carry several of these, one for each base type it accepts.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True)> _
    Public Class BaseObjectWantedAttribute
        Inherits Attribute

        Public Sub New(ByVal BOW As eBaseTypes)
            _BaseObjectWanted = BOW
        End Sub

        Private _BaseObjectWanted As eBaseTypes
        Public Property BaseObjectWanted() As eBaseTypes
            Get
                Return _BaseObjectWanted
            End Get
            Set(ByVal Value As eBaseTypes)
                _BaseObjectWanted = Value
            End Set
        End Property
    End Class
End Namespace
