' Loads UI object definitions from an XML file into the shared Defs dictionary, builds live
' control trees from them, and writes the dictionary back out. ReadXML fills Defs with top-level
' definitions and the workspace size. InitObject applies a definition to an object: first any
' definition named by its Type, then property values copied by reflection in InitProperties, then
' children that are created or reused. GetNew and the UniqueName overloads produce new objects
' whose names don't clash. WriteXML serializes Defs in dependency order through the recursive
' WriteObject, and XMLFile must be set before reading or writing.
Namespace DLG
Public Class Instancer
    ' shared settings
    Public Shared XMLFile As String
    Public Shared XMLPath As String
    ''' <summary>
    ''' Keyed by definition name. ReadXML adds only top-level definitions, InitObject looks up base
    ''' definitions here by Type, and GetNew avoids its names; the reference is ReadOnly but its
    ''' contents change.
    ''' </summary>
    Public Shared ReadOnly Defs As New Evvono.Collections.DefinitionDictionary(Nothing)

    ' properties' attributes types
    Private Shared ReadOnly BrowsableType As Type = GetType(ComponentModel.BrowsableAttribute)
    ''' <summary>
    ''' DontSave hides a property in every case, while DontSaveOnDef hides it only when the object
    ''' is top level; IsPropertyUsable reads both.
    ''' </summary>
    Private Shared ReadOnly DontSaveType As Type = GetType(Evvono.ComponentModel.DontSaveAttribute)
    Private Shared ReadOnly DontSaveOnDefType As Type = GetType(Evvono.ComponentModel.DontSaveOnDefAttribute)
    Private Shared ReadOnly FromStringTableType As Type = GetType(Evvono.ComponentModel.FromStringTableAttribute)

    ' private class members

    Private Shared Function ControlByName(ByVal name As String, ByVal Controls As System.Windows.Forms.Control.ControlCollection) As Base.Object
        ' Only the direct members of the collection are searched, not nested controls, and names
        ' are compared case-insensitively; the first match wins.
        For Each ctl As System.Windows.Forms.Control In Controls
            If ctl.Name.ToLower = name.ToLower Then Return ctl
        Next ctl

        Return Nothing
    End Function

    ''' <summary>
    ''' Values go onto the object's Properties object, not the control itself, matched by name
    ''' case-insensitively. Each value takes one of three paths: merge a CustomPropertyCollection,
    ''' assign directly, or convert with a TypeConverter. A failure skips only that property, and
    ''' layout is suspended so the batch of changes lays out once.
    ''' </summary>
    Private Shared Sub InitProperties(ByVal CurrentDefinition As Definition, ByVal ObjectToInit As Base.Object, ByVal TopLevel As Boolean)
        ObjectToInit.Properties.SuspendLayout()
        Dim ObjectTypeInfo As Type = ObjectToInit.Properties.GetType
        For Each PropName As String In CurrentDefinition.Properties.PropertyNames
            Dim TempPropInfo As System.Reflection.PropertyInfo = ObjectTypeInfo.GetProperty(CurrentDefinition.Properties(PropName).Name, _
                System.Reflection.BindingFlags.IgnoreCase + System.Reflection.BindingFlags.Instance + System.Reflection.BindingFlags.Public)
            If (TempPropInfo IsNot Nothing) AndAlso IsPropertyUsable(TempPropInfo, TopLevel) Then
                Try  'try you're PropertyValue
                    Dim ObjectPropertyType As Type
                    ' A null value leaves the type as Nothing, so neither check below matches it
                    ' and it falls through to the type converter branch.
                    If CurrentDefinition.Properties(PropName).Value Is Nothing Then
                        ObjectPropertyType = Nothing
                    Else
                        ObjectPropertyType = CurrentDefinition.Properties(PropName).Value.GetType()
                    End If

                    'Is a CustomPropertyCollection?
                    If ObjectPropertyType Is GetType(Evvono.Collections.CustomPropertyCollection) Then
                        ' Definition entries are appended to the object's existing collection, so
                        ' when a base definition was applied first its entries come before the
                        ' derived ones. If the object has no collection, the definition's own
                        ' collection instance is assigned to it.
                        Dim objectHTMLattributes As Evvono.Collections.CustomPropertyCollection = DirectCast(TempPropInfo.GetValue(ObjectToInit.Properties, Nothing), Evvono.Collections.CustomPropertyCollection)
                        Dim definitionHTMLattributes As Evvono.Collections.CustomPropertyCollection = DirectCast(CurrentDefinition.Properties(PropName).Value, Evvono.Collections.CustomPropertyCollection)
                        If objectHTMLattributes IsNot Nothing Then
                            If definitionHTMLattributes IsNot Nothing Then
                                For Each prop As Evvono.ComponentModel.CustomProperty In definitionHTMLattributes
                                    objectHTMLattributes.Add(prop)
                                Next prop
                            End If
                        Else
                            objectHTMLattributes = definitionHTMLattributes
                        End If
                        TempPropInfo.SetValue(ObjectToInit.Properties, objectHTMLattributes, Nothing)

                    ElseIf (ObjectPropertyType Is TempPropInfo.PropertyType) Or (TempPropInfo.PropertyType.IsAssignableFrom(ObjectPropertyType)) Then
                        TempPropInfo.SetValue(ObjectToInit.Properties, CurrentDefinition.Properties(PropName).Value, Nothing)
                    Else 'try with the type converter of the TempPropInfo.PropertyType        
                        Dim attr As Object() = TempPropInfo.GetCustomAttributes(GetType(System.ComponentModel.TypeConverterAttribute), True)
                        Dim converter As System.ComponentModel.TypeConverter

                        ' A TypeConverterAttribute on the property wins and is built by type name
                        ' through its parameterless constructor; otherwise the default converter
                        ' for the property type is used.
                        If attr.Length > 0 Then
                            converter = DirectCast(Type.GetType(DirectCast(attr(0), System.ComponentModel.TypeConverterAttribute).ConverterTypeName).GetConstructor(Type.EmptyTypes).Invoke(Nothing), Global.System.ComponentModel.TypeConverter)
                        Else
                            converter = System.ComponentModel.TypeDescriptor.GetConverter(TempPropInfo.PropertyType)
                        End If

                        ' with any luck this should work with every proper type converter
                        Dim descr As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(ObjectToInit.Properties.GetType)(TempPropInfo.Name)
                        ' The context carries the property descriptor and the instance, so a
                        ' converter that needs to know its target can see it; the culture argument
                        ' is Nothing.
                        Dim ret As Object = converter.ConvertFrom(New Evvono.ComponentModel.TypeDescrContext(descr, ObjectToInit.Properties), Nothing, CurrentDefinition.Properties(PropName).Value)
                        TempPropInfo.SetValue(ObjectToInit.Properties, ret, Nothing)
                    End If
                Catch
                    'do nothing; a standard property can't be read from the XML
                End Try
            End If
        Next PropName
        ObjectToInit.Properties.ResumeLayout()
    End Sub

    Public Shared Sub InitObject(ByVal ObjectToInit As Base.Object, ByVal DefinitionToInitObjectWith As Definition, Optional ByVal ChildInherited As Boolean = False, Optional ByVal IsRecursiveCall As Boolean = False)
        ' if we're a child, load the appropiate base definition recursively
        If (DefinitionToInitObjectWith.Type.ToLower <> Evvono.ComponentModel.BaseTypes.BaseType2String(DefinitionToInitObjectWith.Base).ToLower) AndAlso (Defs.Contains(DefinitionToInitObjectWith.Type)) Then
            ' When Type names another definition rather than the plain base type, that definition
            ' is applied first with ChildInherited True, so the derived values set afterwards
            ' override it. Example: "OkButton" with Type "MyButton" applies MyButton, then
            ' OkButton, and Name ends as OkButton.
            InitObject(ObjectToInit, Defs(DefinitionToInitObjectWith.Type), True, True)
        End If

        ' get the properites initialized
        CType(ObjectToInit, Control).Name = DefinitionToInitObjectWith.Name

        ' An object with no parent, or one sitting directly in a ContainerPanel, counts as top
        ' level, which hides DontSaveOnDef properties in InitProperties.
        Dim TopLevel As Boolean = ((CType(ObjectToInit, Control).Parent Is Nothing) OrElse CType(ObjectToInit, Control).Parent.GetType.Name = "ContainerPanel")
        ' Because And does not short-circuit, every part is evaluated. The result is passed down
        ' to newly created children and stored in their _Inherited flag.
        Dim Inherited As Boolean = ChildInherited OrElse (TopLevel And (DefinitionToInitObjectWith.Name <> DefinitionToInitObjectWith.Type) And (Evvono.ComponentModel.BaseTypes.String2BaseType(DefinitionToInitObjectWith.Type) <> DefinitionToInitObjectWith.Base))
        InitProperties(DefinitionToInitObjectWith, ObjectToInit, TopLevel)

        ' tie children 
        If DefinitionToInitObjectWith.Children IsNot Nothing Then
            ' Children are taken lowest ZOrder first and each is put at its saved index, so the
            ' siblings come back in their saved order.
            Dim ChildNames() As Object = New ArrayList(DefinitionToInitObjectWith.Children.DefinitionNames).ToArray, ZOrders(ChildNames.Length - 1) As Integer
            ' With no children the arrays are empty and nothing runs. Array.Sort reorders
            ' ChildNames along with the ZOrder keys, so A=2, B=0, C=1 gives B, C, A; ties have no
            ' guaranteed order.
            For i As Integer = 0 To ChildNames.Length - 1
                ZOrders(i) = DefinitionToInitObjectWith.Children(ChildNames(i)).ZOrder
            Next
            Array.Sort(ZOrders, ChildNames)
            For Each child As String In ChildNames
                ' A child already made by an earlier base definition is found by name and only
                ' gets its values reapplied, instead of being created a second time.
                Dim ctl As Base.Object = ControlByName(child, ObjectToInit.Properties.ControlContainer)
                If ctl Is Nothing Then 'Create a child
                    ctl = GetNew(DefinitionToInitObjectWith.Children(child).Type)
                    Try
                        ' The child is added before InitObject so that it has a parent when the
                        ' recursive call computes TopLevel.
                        ObjectToInit.Properties.ControlContainer.Add(ctl)
                        ctl.Properties._Inherited = Inherited
                        Instancer.InitObject(ctl, DefinitionToInitObjectWith.Children(child), Inherited, True)
                    Catch oEx As ApplicationException 'This happens when child is invisible to parent
                        MessageBox.Show(oEx.Message)    
                    End Try
                Else 'we already have a child
                    InitPropertiesRecursive(DefinitionToInitObjectWith.Children(child), ctl)
                End If
                ' The check skips a child that was not created or was not parented.
                If ctl IsNot Nothing AndAlso CType(ctl, Control).Parent IsNot Nothing Then CType(ctl, Control).Parent.Controls.SetChildIndex(CType(ctl, Control), DefinitionToInitObjectWith.Children(child).ZOrder)
            Next child
        End If
    End Sub

    ''' <summary>
    ''' Reapplies values down an existing child tree. Each nested child is looked up by name in its
    ''' parent's container; one the tree lacks (added by the derived definition) is created there.
    ''' </summary>
    Private Shared Sub InitPropertiesRecursive(ByVal CurrentDefinition As Definition, ByVal ObjectToInit As Base.Object)
        ' TopLevel is always False here, so DontSaveOnDef properties are applied too. Children are
        ' visited in dictionary order, without the ZOrder sort used in InitObject.
        InitProperties(CurrentDefinition, ObjectToInit, False)
        If CurrentDefinition.Children IsNot Nothing Then
            For Each child As String In CurrentDefinition.Children.DefinitionNames
                Dim ctl As Base.Object = ControlByName(child, ObjectToInit.Properties.ControlContainer)
                If ctl Is Nothing Then
                    ctl = GetNew(CurrentDefinition.Children(child).Type)
                    ObjectToInit.Properties.ControlContainer.Add(ctl)
                    InitObject(ctl, CurrentDefinition.Children(child), False, True)
                Else
                    InitPropertiesRecursive(CurrentDefinition.Children(child), ctl)
                End If
            Next child
        End If
    End Sub

    ''' <summary>
    ''' The name is resolved to a base type and then to a .NET type, and the result is Nothing if
    ''' there is no such type. If the name equals the default definition name for that base, the
    ''' reflection class name becomes the seed for the new name.
    ''' </summary>
    Public Shared Function GetNew(ByVal SubInstanceName As String) As Base.Object
        Dim Obj As Base.Object
        Dim NewName As String

        ' look for definition type
        Dim BaseType As Evvono.ComponentModel.BaseTypes.eBaseTypes = Evvono.ComponentModel.BaseTypes.String2BaseType(SubInstanceName)
        Dim ReflectionType As Type = Evvono.ComponentModel.BaseTypes.BaseType2Type(BaseType)

        ' check if such type exists
        If ReflectionType Is Nothing Then Return Nothing

        ' instance the basic object
        NewName = SubInstanceName
        If SubInstanceName = Evvono.ComponentModel.BaseTypes.DefaultTypeStr(BaseType) Then
            SubInstanceName = Evvono.ComponentModel.BaseTypes.BaseType2String(BaseType) 'this replaces the "Control" or "HTML" names with actual base names
            NewName = ReflectionType.Name
        End If
        ' The type must have a public constructor that takes one String, and it receives the
        ' resolved name.
        Obj = DirectCast(ReflectionType.GetConstructor(New Type() {GetType(String)}).Invoke(New Object() {SubInstanceName}), Base.Object)
        NewName = NewName & "1"
        ' Example: seed "Button" becomes "Button1"; if "button1" is already a definition name,
        ' IncrementName gives "Button2". Only definition names are checked, not sibling controls.
        UniqueName(NewName, Defs.DefinitionNames)
        CType(Obj, Control).Name = NewName
        Return Obj
    End Function


    ''' <summary>
    ''' A property is usable when it is writable, lacks DontSave, and either the object is not top
    ''' level or the property lacks DontSaveOnDef.
    ''' </summary>
    Public Shared Function IsPropertyUsable(ByVal PropertyToVerify As System.Reflection.PropertyInfo, ByVal TopLevel As Boolean) As Boolean
        If PropertyToVerify.CanWrite And Not Attribute.IsDefined(PropertyToVerify, DontSaveType) AndAlso (Not TopLevel OrElse Not Attribute.IsDefined(PropertyToVerify, DontSaveOnDefType)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes a snapshot of every usable public property value along with its declared type; a
    ''' Nothing argument yields an empty array.
    ''' </summary>
    Public Shared Function GetPropertiesValues(ByVal ObjectProperties As Base.Object.IAbstractProperties, Optional ByVal TopLevel As Boolean = False) As Evvono.ComponentModel.PropertyValue()
        If ObjectProperties Is Nothing Then Return (New ArrayList(0)).ToArray(GetType(Evvono.ComponentModel.PropertyValue))
        Dim ObjectPropType As Type = ObjectProperties.GetType        ' = Instance.GetType
        Dim retList As New ArrayList()
        For Each PropInfo As System.Reflection.PropertyInfo In ObjectPropType.GetProperties
            If IsPropertyUsable(PropInfo, TopLevel) Then
                retList.Add(New Evvono.ComponentModel.PropertyValue(PropInfo.Name, PropInfo.PropertyType, PropInfo.GetValue(ObjectProperties, Nothing)))
            End If
        Next PropInfo

        Return CType(retList.ToArray(GetType(Evvono.ComponentModel.PropertyValue)), Evvono.ComponentModel.PropertyValue())
    End Function

    Public Shared Sub ReadXML()
        ' read xml in
        Dim XMLReader As New System.Xml.XmlDocument
        ' With no resolver, external DTDs or entities named in the file are not fetched.
        XMLReader.XmlResolver = Nothing
        Try
            ' Only XmlException is handled; other load failures propagate, and Defs is neither
            ' cleared here nor filled.
            XMLReader.Load(XMLFile)
        Catch oEx As System.Xml.XmlException
            MessageBox.Show("Invalid XML File")
            Exit Sub
        End Try

        'Add default evvono type undefinitions to definitions
        Evvono.ComponentModel.BaseTypes.AddDefaultDefinitions()

        ' parse xml into defs
        For Each Child As Xml.XmlNode In XMLReader.DocumentElement
            ' Defs is not cleared, so entries from an earlier call stay. A Definition constructor
            ' failure is not caught here and stops the rest of the parse; child OBJECT nodes
            ' without BASE are not added.
            If Child.NodeType = Xml.XmlNodeType.Element Then
                If String.Compare(Child.Name, "OBJECT", True) = 0 Then
                    Dim Def As New Definition(Child)
                    If Def.TopLevel Then
                        Defs.Add(Def)
                    End If
                ElseIf String.Compare(Child.Name, "WORKSPACE", True) = 0 Then
                    Try
                        ' The Size converter parses text such as "800, 600"; any failure falls
                        ' back to 800 by 600.
                        GlobalOptions.WorkspaceDimensions = CType(ComponentModel.TypeDescriptor.GetConverter(GetType(Size)).ConvertFromString(Child.InnerText), Size)
                    Catch
                        GlobalOptions.WorkspaceDimensions = New Size(800, 600)
                    End Try
                End If
            End If
        Next Child
    End Sub


    Private Shared Sub WriteObject(ByVal XMLWriter As System.Xml.XmlTextWriter, ByVal DefinitionToSave As Definition)

        ' Skipping here drops the whole branch, children included, as default definitions are
        ' built with this flag set.
        If DefinitionToSave.DontSave = True Then Exit Sub

        Dim PropKey As String, PropName As String
        Dim PropValue As Object
        ' write root object
        XMLWriter.WriteStartElement("OBJECT")
        XMLWriter.WriteElementString("NAME", DefinitionToSave.Name)
        ' This mirrors the Definition constructor: a BASE element marks a top-level definition,
        ' while children carry TYPE and ZORDER.
        If DefinitionToSave.TopLevel Then
            XMLWriter.WriteElementString("BASE", DefinitionToSave.Type)
        Else
            XMLWriter.WriteElementString("TYPE", DefinitionToSave.Type)
            XMLWriter.WriteElementString("ZORDER", CStr(DefinitionToSave.ZOrder))
        End If

        ' pupulate and sort a collection
        ' of the properties
        XMLWriter.WriteStartElement("PROPERTIES")
        Dim PropKeys As New ArrayList(DefinitionToSave.Properties.PropertyNames)
        ' Sorting by key keeps the output order stable between saves; the element name comes from
        ' the value's Name, which the reader matches case-insensitively.
        PropKeys.Sort()

        For Each PropKey In PropKeys
            PropValue = DefinitionToSave.Properties(PropKey).Value

            PropName = DefinitionToSave.Properties(PropKey).Name

            ' keep from failing on empty strings in the case file has been loaded manually
            If PropValue Is Nothing Then
                ' Nothing is written as an empty element, since the String branch then takes it.
                PropValue = ""
            End If

            ' convert each property to string
            Try
                ' Strings are written raw, a CustomPropertyCollection becomes one nested element
                ' per entry (the shape the reader rebuilds from ChildNodes), and any other value
                ' goes through the converter for its recorded type.
                If TypeOf (PropValue) Is String Then
                    XMLWriter.WriteElementString(PropName, CStr(PropValue))
                ElseIf TypeOf (PropValue) Is Evvono.Collections.CustomPropertyCollection Then
                    XMLWriter.WriteStartElement(PropName)
                    Dim customProperites As Evvono.Collections.CustomPropertyCollection = DirectCast(PropValue, Evvono.Collections.CustomPropertyCollection)
                    For Each prop As Evvono.ComponentModel.CustomProperty In customProperites
                        XMLWriter.WriteElementString(prop.Name, prop.Value)
                    Next prop
                    XMLWriter.WriteEndElement()
                Else
                    XMLWriter.WriteElementString(PropName, ComponentModel.TypeDescriptor.GetConverter(DefinitionToSave.Properties(PropKey).Type).ConvertToString(PropValue))
                End If
            Catch
                'do nothing; an invalid property value can't be store to the XML
            End Try
        Next
        XMLWriter.WriteEndElement()

        ' save those children
        If (Not DefinitionToSave.Children Is Nothing) AndAlso (DefinitionToSave.Children.Count > 0) Then
            XMLWriter.WriteStartElement("CHILDREN")
            For Each child As String In DefinitionToSave.Children.DefinitionNames
                WriteObject(XMLWriter, DefinitionToSave.Children(child))
            Next child
            XMLWriter.WriteEndElement()
        End If

        ' close root object
        XMLWriter.WriteEndElement()

    End Sub

    ''' <summary>
    ''' The previous file is copied to ".old" and the new content is written to ".tmp". Only after
    ''' the writer closes is it copied over XMLFile, so an exception while writing leaves XMLFile as
    ''' it was.
    ''' </summary>
    Public Shared Sub WriteXML()

        ' if file exists copy it to .old
        If IO.File.Exists(XMLFile) Then IO.File.Copy(XMLFile, XMLFile + ".old", True)

        ' immediately starts writting to file            
        ' SF.Bug # 482, use UTF-8
        Dim XMLWriter As New System.Xml.XmlTextWriter(XMLFile + ".tmp", System.Text.Encoding.UTF8)
        XMLWriter.Indentation = 1
        XMLWriter.IndentChar = Chr(9)
        XMLWriter.Formatting = Xml.Formatting.Indented
        XMLWriter.WriteStartDocument(False)

        ' write root element
        XMLWriter.WriteStartElement("RESOURCES")

        ' The workspace size is written before any definition, using the same Size converter that
        ' ReadXML parses with.
        XMLWriter.WriteElementString("WORKSPACE", ComponentModel.TypeDescriptor.GetConverter(GetType(Size)).ConvertToString(GlobalOptions.WorkspaceDimensions))

        ' work out dependencies and rearrange them so it's safe
        ' to save the defs in order of appareance with no
        ' possiblity of refering an undefined definition
        Dim SortedNames As Collections.Specialized.StringCollection = DefinitionDependenciesSorter.GetSortedDefs(Defs)

        ' save the defs and thats it!
        Dim def As String
        For Each def In SortedNames
            WriteObject(XMLWriter, Defs(def))
        Next def

        XMLWriter.WriteEndElement()
        XMLWriter.Close()
        ' The temporary file is copied rather than moved, then deleted; the copy overwrites the
        ' existing file.
        IO.File.Copy(XMLFile + ".tmp", XMLFile, True)
        IO.File.Delete(XMLFile + ".tmp")


    End Sub

    ' Copy of Unique name but using the definitions structure

    Private Shared Sub IncrementName(ByRef Name As String)
        ' The trailing digits are split off and incremented. Example: "Button12" becomes
        ' "Button13", "A007" becomes "A8" (leading zeros are lost), and "Button" with no digits
        ' becomes "Button1".
        Dim namewithoutnumber As String = Name        ' keep a name without the number at the end
        Dim idx As Integer = Name.Length - 1        ' start at the end of the string
        ' back in the string until a number is found
        Do Until idx < 0
            If Not Char.IsDigit(Name.Chars(idx)) Then
                idx += 1                        ' include this non-digit
                Exit Do
            End If
            idx -= 1
        Loop
        If idx > 0 Then
            namewithoutnumber = namewithoutnumber.Substring(0, idx)
            If idx < Name.Length Then
                idx = CInt(Name.Substring(idx)) + 1
            Else
                idx = 1
            End If
        End If
        Name = namewithoutnumber + CStr(idx)
    End Sub

    ''' <summary>
    ''' Collects the names of the other controls in the collection, unwrapping a ResizeHandles to
    ''' the object it holds; the excluded object keeps a name from colliding with itself.
    ''' </summary>
    Private Shared Function ParentContains(ByVal ParentControls As System.Windows.Forms.Control.ControlCollection, Optional ByVal ThisObjectDoesntCount As DLG.Base.Object = Nothing) As Array
        Dim ControlName As New ArrayList
        Dim ParentControl As System.Windows.Forms.Control
        For Each ParentControl In ParentControls
            Dim ChildObject As Object = ParentControl
            'dodge resize handle container in ControlContainer
            If TypeOf ChildObject Is Evvono.Windows.Forms.ResizeHandles Then
                ChildObject = DirectCast(ChildObject, Evvono.Windows.Forms.ResizeHandles).CurrentAnchoredObject
            End If

            If Not (ChildObject Is ThisObjectDoesntCount) Then
                ControlName.Add(DirectCast(ChildObject, DLG.Base.Object).Properties.Name)
            End If
        Next ParentControl
        Return ControlName.ToArray()
    End Function

    Public Shared Sub UniqueName(ByVal Child As DLG.Base.Object, ByVal TopLevel As Boolean)
        Dim ObjectParentControls As System.Windows.Forms.Control.ControlCollection
        Dim NewName As String = CType(Child, Control).Name

        'find parent
        If Child.Properties.IsFirstComponent Then
            ' The first component's siblings live in its parent's Controls, and any other's in the
            ' parent object's ControlContainer.
            ObjectParentControls = Child.Properties.Parent.Controls
        Else
            ObjectParentControls = DirectCast(Child.Properties.Parent, DLG.Base.Object).Properties.ControlContainer
        End If

        'make unique name
        UniqueName(NewName, ParentContains(ObjectParentControls, Child))

        ' Name still holds the old value here, so Text follows the rename only when it had matched
        ' the old name.
        If CType(Child, Control).Name = CType(Child, Control).Text Then
            CType(Child, Control).Text = NewName
        End If

        'set new name
        CType(Child, Control).Name = NewName

    End Sub

    Public Shared Sub UniqueName(ByRef Name As String, ByVal ExistingNames As ICollection)
        ' Existing names are lowered into a copy so the check is case-insensitive. Example:
        ' "Label1" against {"label1", "LABEL2"} steps to Label2, then Label3.
        Dim ExistingNamesBuffer As New ArrayList(ExistingNames)
        Dim count As Integer
        For count = 0 To ExistingNamesBuffer.Count - 1
            ExistingNamesBuffer(count) = CStr(ExistingNamesBuffer(count)).ToLower
        Next count

        Do While ExistingNamesBuffer.Contains(Name.ToLower)
            IncrementName(Name)
        Loop
    End Sub

End Class
End Namespace
