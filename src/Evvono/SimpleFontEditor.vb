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
    ' With no value the base editor receives Nothing; a font it gives back is wrapped in a new
    ' SimpleFont, and none (no value, cancelled) leaves the value as it was.
    If Not value Is Nothing Then vFont = DirectCast(value, SimpleFont).ToFont
    vFont = DirectCast(MyBase.EditValue(context, provider, vFont), Font)
    If vFont Is Nothing Then Return value
    Return New SimpleFont(vFont)
  End Function

End Class
