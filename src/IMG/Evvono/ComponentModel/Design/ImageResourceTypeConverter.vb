' Converts image numbers to and from the text a property grid shows: 0 is "(none)", and any other
' number is "RC#" followed by six zero-padded digits. Parsing accepts that form, with the prefix
' in any letter case, or a bare number, and reads the digits with Val, so displayed text converts
' back to the same value. IsValid checks only that a digit stands where the number should begin.
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace Evvono.ComponentModel.Design
Public Class ImageResourceTypeConverter
    Inherits TypeConverter

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            If value.ToString.ToLower.IndexOf("rc#") = 0 Then
                ' "rc#000042" becomes Substring(3) "000042", which Val turns into 42.
                Return CInt(Val(value.ToString.Substring(3)))
            Else
                ' "(none)" has no leading number, so Val gives 0 and the display of 0 converts
                ' back to 0; "17abc" gives 17.
                Return CInt(Val(value.ToString))
            End If
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) Then
            If CInt(value) = 0 Then
                Return "(none)"
            Else
                ' 42 becomes "RC#000042"; numbers above 999999 simply show more digits, so 1234567
                ' becomes "RC#1234567".
                Return "RC#" & CInt(value).ToString("000000")
            End If
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        ' String is the only source type added to those the base converter handles.
        If sourceType Is GetType(String) Then _
          Return True _
        Else Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function IsValid(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object) As Boolean
        If TypeOf value Is String Then
            If value.ToString.ToLower.IndexOf("rc#") = 0 Then
                ' Only the first character after the prefix is checked, so "RC#4x" passes and
                ' "(none)" fails.
                Return System.Char.IsDigit(value.ToString.Chars(3))
            Else
                Return System.Char.IsDigit(value.ToString.Chars(0))
            End If
        Else
            Return MyBase.IsValid(context, value)
        End If
    End Function

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertTo(context, destinationType)
        End If
    End Function
End Class
End Namespace
