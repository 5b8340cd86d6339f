Namespace DLG
''' <summary>
''' One component definition. A top-level definition is stored with a BASE element; a nested child
''' is stored with TYPE and ZORDER instead.
''' </summary>
Public Class Definition
    Public Name As String
    Public Base As Evvono.ComponentModel.BaseTypes.eBaseTypes
    Public Type As String
    Public TopLevel As Boolean
    Public DontSave As Boolean 'used by processing function to save xml size if entire branch is defaults
    Public ZOrder As Integer
    Public Properties As Evvono.Collections.PropertyValueDictionary
    Public Children As Evvono.Collections.DefinitionDictionary

    Public Overrides Function ToString() As String
        Return Name
    End Function

    'Default Constructor
    Sub New()
    End Sub

    'Constructor used to init default definitions
    Sub New(ByVal defType As Evvono.ComponentModel.BaseTypes.eBaseTypes)
        DontSave = True 'Default definitions don't get saved.
        Me.Base = defType
        Name = Evvono.ComponentModel.BaseTypes.DefaultTypeStr(Base)
        Type = Evvono.ComponentModel.BaseTypes.BaseType2String(defType)
        TopLevel = True
        Properties = New Evvono.Collections.PropertyValueDictionary(Nothing)
        Children = New Evvono.Collections.DefinitionDictionary(Nothing)
    End Sub

    'Constructor used to init definitions parsed from XML file
    Sub New(ByVal Node As Xml.XmlNode)
        ' Any failure inside this block is rethrown as one generic ApplicationException, so the
        ' more specific base-type message thrown below does not reach the caller.
        Try 'try you're XmlNode
            Name = Node("NAME").InnerText

            'if there is not a BASE element then this is a definition inside the children of another definition
            If Node("BASE") Is Nothing Then
                Type = Node("TYPE").InnerText()
                TopLevel = False 'top level property is not saved out for children
                Try
                    ' A missing or non-numeric ZORDER falls back to 0 rather than rejecting the
                    ' child.
                    ZOrder = CInt(Node("ZORDER").InnerText)
                Catch
                    ZOrder = 0
                End Try
            Else
                Type = Node("BASE").InnerText()
                TopLevel = True 'top definitions are defined with a BASE element, and you need to set the TOP flag
            End If

            Base = Evvono.ComponentModel.BaseTypes.String2BaseType(Type)

            ' The user is shown a message before the definition is rejected.
            If Base = Evvono.ComponentModel.BaseTypes.eBaseTypes.Invalid_Type Then
                Evvono.Windows.Forms.MessageBox.Show("FATAL: Dependency problem in XML file." + vbNewLine + Type + " type not found." + vbNewLine + _
                    "Please send your GML file to the technical support.", "XML FATAL ERROR", Evvono.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing, 0)
                Throw New ApplicationException(Type + ": Base type not defined")
            End If

            ' get definitions Properties
            Properties = New Evvono.Collections.PropertyValueDictionary(Nothing)
            ' If PROPERTIES is absent, Item returns Nothing and this loop throws, which rejects
            ' the whole definition.
            For Each ChildNode As Xml.XmlNode In Node.Item("PROPERTIES")
                Dim TempPropInfo As System.Reflection.PropertyInfo
                Try 'try you're PropertyValue
                    ' Names are matched case-insensitively against the public instance properties
                    ' of the base type's properties class. XML elements with no matching property
                    ' are dropped.
                    TempPropInfo = Evvono.ComponentModel.BaseTypes.BaseType2PropertiesType(Base).GetProperty(ChildNode.Name, Reflection.BindingFlags.Public + Reflection.BindingFlags.Instance + Reflection.BindingFlags.IgnoreCase)
                    If TempPropInfo IsNot Nothing Then
                        Dim PropertyValueType As Type = TempPropInfo.PropertyType
                        'Handles html attributes
                        If PropertyValueType Is GetType(Evvono.Collections.CustomPropertyCollection) Then
                            Dim htmlAttributes As New Evvono.Collections.CustomPropertyCollection(Nothing)
                            ' Each child element becomes one name/text attribute pair, in document
                            ' order.
                            For Each ChildChildNode As Xml.XmlNode In ChildNode.ChildNodes
                                htmlAttributes.Add(New Evvono.ComponentModel.CustomProperty(ChildChildNode.Name, ChildChildNode.InnerText))
                            Next ChildChildNode
                            Properties.Add(New Evvono.ComponentModel.PropertyValue(ChildNode.Name, PropertyValueType, htmlAttributes))
                        Else
                            ' The element text is passed as the value. InitProperties later uses a
                            ' type converter when that value cannot be assigned to the target
                            ' property.
                            Properties.Add(New Evvono.ComponentModel.PropertyValue(ChildNode.Name, PropertyValueType, ChildNode.InnerText))
                        End If
                    End If
                Catch
                    'do nothing; an invalid property is tried to be read from the XML
                End Try
            Next ChildNode

            ' recurse into children
            Children = New Evvono.Collections.DefinitionDictionary(Nothing)
            Dim ChildrenNode As Xml.XmlNode = Node.Item("CHILDREN")
            If ChildrenNode IsNot Nothing Then
                ' Only element nodes become children, so comments and whitespace are ignored. A
                ' child that fails to parse is dropped and its siblings still load.
                For Each ChildNode As Xml.XmlNode In ChildrenNode
                    Try
                        If TypeOf ChildNode Is Xml.XmlElement Then
                            Children.Add(New Definition(ChildNode))
                        End If
                    Catch
                        'do nothing; an invalid child definition is skipped
                    End Try
                Next ChildNode
            End If
        Catch
            Throw New ApplicationException("Invalid or incomplete XML Node")
        End Try
    End Sub

End Class
End Namespace
