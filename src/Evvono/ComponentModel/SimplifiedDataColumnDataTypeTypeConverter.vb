Imports System.ComponentModel

Namespace ComponentModel
''' <summary>
''' Shows a column's data type by its name and offers, as a closed list, the types a database table
''' stores, the ID of a string-table entry (UInt32) among them.
''' </summary>
Public Class SimplifiedDataColumnDataTypeTypeConverter
    Inherits TypeConverter

    ''' <summary>
    ''' The grid lists these types in this order. ConvertFrom compares against each type's runtime
    ''' name, so Integer is "Int32" and Char() is "Char[]".
    ''' </summary>
    Private Shared ReadOnly Types() As Type = {GetType(Char()), GetType(Short), GetType(Integer), GetType(Single), GetType(Double), GetType(DateTime), GetType(String), GetType(Decimal), GetType(UInteger)}

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The list is built from the shared Types array, so adding a type there also adds it to the
    ''' names ConvertFrom accepts.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(Types)
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            For Each t As Type In Types
                ' Matches on the exact runtime name, so typing "Integer" finds nothing; the text
                ' must read "Int32".
                If t.Name = CStr(value) Then Return t
            Next
        End If
        ' Unmatched text and non-string values go to the base converter, which throws for values
        ' it cannot convert.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Pairs with ConvertFrom: UInteger shows as "UInt32", and that text converts back to the
        ' same Type.
        If destinationType Is GetType(String) AndAlso TypeOf value Is Type Then Return CType(value, Type).Name
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
End Namespace
