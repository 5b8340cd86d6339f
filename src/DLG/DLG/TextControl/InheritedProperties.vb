' Designer wrapper for text controls that forwards the numeric Text and the string Text_String to
' the owning TextControl.IClassProperties. The number is hidden from the grid, while the string
' appears under the Text category and is not saved. Any other type behind _BaseProperties makes
' the casts throw.
Imports System.ComponentModel
Imports Evvono.ComponentModel

Namespace DLG.TextControl
Public Class InheritedProperties
    Inherits PicturedControl.InheritedProperties

    Sub New(ByVal BaseProperties As IClassProperties)
        MyBase.New(BaseProperties)
    End Sub


    ''' <summary>
    ''' RefreshProperties.All makes the grid re-read every property when this number changes, so the
    ''' visible Text_String follows it.
    ''' </summary>
    <RefreshProperties(RefreshProperties.All)> _
    <Browsable(False)> _
    Public Overloads Property Text() As Integer
        Get
            Return CType(_BaseProperties, IClassProperties).Text
        End Get
        Set(ByVal Value As Integer)
            CType(_BaseProperties, IClassProperties).Text = Value
        End Set
    End Property

    <EnumCategory(EnumCategoryAttribute.eCategories.Text)> _
        <Evvono.ComponentModel.DisplayName("Text")> _
    <FromStringTable()> _
        <DontSave()> _
    Public Overloads Property Text_String() As String
        Get
            Return CType(_BaseProperties, IClassProperties).Text_String
        End Get
        Set(ByVal Value As String)
            CType(_BaseProperties, IClassProperties).Text_String = Value
        End Set
    End Property


End Class
End Namespace
