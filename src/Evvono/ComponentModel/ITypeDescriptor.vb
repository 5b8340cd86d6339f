' Provides a base for classes that describe themselves to a property grid. The type name,
' converter, default property and editor come from the framework's reflection of the runtime type,
' while events and class attributes are reported empty. Each property descriptor is wrapped in
' PrettyPropertyDescriptor, so the grid shows custom display names and copes with getters that
' throw. It also holds colour strings and matching UIColor factories for white, black and grey.
Imports System.ComponentModel
Imports Evvono.Drawing

Namespace ComponentModel
    Public MustInherit Class ITypeDescriptor
        Implements ICustomTypeDescriptor

        Public Const NONE As String = "(none)"

        ''' <summary>
        ''' Text forms of the colours the three functions below build; the numbers in each pair must
        ''' stay equal.
        ''' </summary>
        Public Const WhiteString As String = "RGB: 255, 255, 255"
        Public Const BlackString As String = "RGB: 0, 0, 0"
        Public Const GreyString As String = "RGB: 192, 192, 192"

        Public Function GreyColor() As UIColor
            Return UIColor.FromRGB(192, 192, 192)
        End Function

        Public Function BlackColor() As UIColor
            Return UIColor.FromRGB(0, 0, 0)
        End Function

        Public Function WhiteColor() As UIColor
            Return UIColor.FromRGB(255, 255, 255)
        End Function

        Public Overridable Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return EventDescriptorCollection.Empty
        End Function

        Public Overridable Function GetEvents(ByVal attributes() As System.Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return EventDescriptorCollection.Empty
        End Function

        Public Overridable Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' Every property is reported as owned by this descriptor object itself, so the grid
            ' reads and writes values on it.
            Return Me
        End Function

        Public Overridable Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            ' An empty collection: the subclass's own class attributes are not passed on to the
            ' grid.
            Return New AttributeCollection(Nothing)
        End Function

        Public Overridable Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            ' GetType cannot be overridden, so this still gives the runtime subclass, not
            ' ITypeDescriptor.
            Return MyClass.GetType.Name
        End Function

        Public Overridable Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return MyClass.GetType.Name
        End Function

        Public Overridable Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(MyClass.GetType)
        End Function

        Public Overridable Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return Nothing
        End Function

        Public Overridable Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(MyClass.GetType)
        End Function

        Public Overridable Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(MyClass.GetType, editorBaseType)
        End Function

        Public Overridable Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Nothing means no attribute filter, so every property of the type comes back wrapped.
            Return GetProperties(Nothing)
        End Function

        Public Overridable Function GetProperties(ByVal attributes() As System.Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Reads the type's properties rather than this instance's, so the call does not come
            ' back into this method. With three matching properties, ppds is sized 0 to 2 and each
            ' slot gets a wrapper; with none, the array is empty.
            Dim spds As PropertyDescriptorCollection = TypeDescriptor.GetProperties(MyClass.GetType, attributes)
            Dim ppds(spds.Count - 1) As PropertyDescriptor
            Dim i As Integer
            For i = 0 To spds.Count - 1
                ppds(i) = New PrettyPropertyDescriptor(spds(i))
            Next
            Return New PropertyDescriptorCollection(ppds)
        End Function


    End Class

End Namespace
