' Lets a property grid show a SimpleFont as one line of text and edit it through expandable
' sub-properties instead of typing. ConvertTo builds the summary line and GetProperties supplies
' the browsable sub-properties. CreateInstance rebuilds a SimpleFont from the edited values the
' grid hands back.
Imports System.ComponentModel

Class SimpleFontConverter
    Inherits FontConverter

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, _
       ByVal sourceType As Type) As Boolean

        ' Refusing every source type keeps the summary line read-only, so changes come only
        ' through the sub-properties.
        Return False
    End Function


    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
       ByVal destinationType As Type) As Boolean

        If destinationType Is GetType(System.String) Then
            Return True
        End If
        Return False
    End Function


    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, _
       ByVal culture As System.Globalization.CultureInfo, _
       ByVal value As Object, ByVal destinationType As Type) As Object


        Dim sf As SimpleFont = CType(value, SimpleFont)
        ' For example, name Sans, size 12 and style Bold give "Sans; 12px; Bold".
        Return sf.Name + "; " + sf.Size.ToString + "px; " + sf.Style.ToString
    End Function


    Public Overrides Function CreateInstance(ByVal context As ITypeDescriptorContext, _
       ByVal propertyValues As System.Collections.IDictionary) As Object
        ' The dictionary holds one entry per sub-property; the four style flags are merged into
        ' one FontStyle.
        Dim curSize As Integer = propertyValues("Size")
        Dim curStyle As FontStyle = FontStyle.Regular

        If propertyValues("Bold") Then curStyle = curStyle Or FontStyle.Bold
        If propertyValues("Italic") Then curStyle = curStyle Or FontStyle.Italic
        If propertyValues("Strikeout") Then curStyle = curStyle Or FontStyle.Strikeout
        If propertyValues("Underline") Then curStyle = curStyle Or FontStyle.Underline
        ' Sizes of zero or below are raised to 1, so a size of -4 becomes 1.
        If curSize <= 1 Then curSize = 1
        Return New SimpleFont(propertyValues("Name"), curSize, curStyle)
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
       ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection

        Dim collection As New PropertyDescriptorCollection(Nothing)
        For Each descriptor As PropertyDescriptor In TypeDescriptor.GetProperties(GetType(SimpleFont))
            Dim attr As BrowsableAttribute = CType(descriptor.Attributes(GetType(BrowsableAttribute)), BrowsableAttribute)
            ' Properties without a Browsable attribute count as browsable.
            If attr Is Nothing OrElse attr.Browsable Then
                collection.Add(New Evvono.ComponentModel.PrettyPropertyDescriptor(descriptor))
            End If
        Next
        Return collection
    End Function
End Class
