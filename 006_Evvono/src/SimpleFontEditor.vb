Imports System.Drawing.Design
Imports System.ComponentModel

Imports Evvono.ComponentModel
Imports Evvono.Drawing

''' <summary>
''' Adapts SimpleFont values to the base FontEditor, which edits Font.
''' </summary>
Friend Class SimpleFontEditor
  Inherits FontEditor

  Sub New()
    MyBase.New()
  End Sub

  Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
    Dim vFont As Font
    ' With no value the base editor receives Nothing; its result is always wrapped in a new
    ' SimpleFont.
    If Not value Is Nothing Then vFont = DirectCast(value, SimpleFont).ToFont
    Return New SimpleFont(DirectCast(MyBase.EditValue(context, provider, vFont), Font))
  End Function

End Class
