Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Imports Evvono.Drawing

Namespace Drawing.Design

#Region "|  Attributes  |"
''' <summary>
''' Without this attribute on the property, the editor offers every color type.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=True)> _
  Public Class AllowedColorTypeAttribute
  Inherits Attribute

  Public ReadOnly AllowedColors As UIColorEditor.eColorTypeFlags

  Public Sub New(ByVal AllowedColors As UIColorEditor.eColorTypeFlags)
    Me.AllowedColors = AllowedColors
  End Sub
End Class
#End Region

#Region "|  UITypeEditor  |"
Public Class UIColorEditor
  Inherits System.Drawing.Design.UITypeEditor

#Region "|  ColorTypeFlags  |"
  <Flags()> _
  Public Enum eColorTypeFlags
    ''' <summary>
    ''' None is 1 rather than 0 so it can be combined and tested like the other flags: All = 1 Or 2
    ''' Or 4 = 7, while Force = 6 leaves out None.
    ''' </summary>
    None = 1
    RGB = 2
    HSB = 4
    System = 8
    Force = RGB Or HSB
    All = None Or Force
  End Enum
#End Region

  'Called whenever the user clicks the ... button or tries to edit the value of the property
  'with this UITypeEditor value. Generally returns the same object it was passed unless the user
  'cancels the operation.
  Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
    ' Without a context, an instance or a provider, the value comes back unchanged and nothing is
    ' shown.
    If (context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing) Then Return value

    Dim svc As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
    If (svc Is Nothing) Then Return value

    Dim vColor As UIColor = value

    ' A property without the attribute gets every color type.
    Dim atAllowedColorType As AllowedColorTypeAttribute = context.PropertyDescriptor.Attributes(GetType(AllowedColorTypeAttribute))
    Dim ColorFlags As eColorTypeFlags
    If (atAllowedColorType Is Nothing) Then
      ColorFlags = eColorTypeFlags.All
    Else
      ColorFlags = atAllowedColorType.AllowedColors
    End If

    Dim ctl As New UIColorEditorUI(context, vColor, ColorFlags)
    ' Blocks until the drop-down closes; the result is read from the control afterwards.
    svc.DropDownControl(ctl)

    Return ctl.ColorValue.CloneValue
  End Function

  ''' <summary>
  ''' True only when the dialog closes with OK.
  ''' </summary>
  Public Function EditValueStandalone(ByVal EditedColor As UIColor, ByVal AllowedColorTypes As eColorTypeFlags) As Boolean
    Dim f As New UIColorEditorStandaloneForm(EditedColor, AllowedColorTypes)
    Return f.ShowDialog = DialogResult.OK
  End Function


  'Whether or not this UITypeEditor is modeless, dialog box, drop down, etc.
  Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
    Return UITypeEditorEditStyle.DropDown
  End Function

  'Whether or not the editor wants to be called to paint a display of the UIColor object
  Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
    ' No preview is painted without a context.
    Return Not context Is Nothing
  End Function

  'Called when the PaintValue is set. Draws the requested valued inside the supplied rectangle
  Public Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
    ' White is painted when the value is neither a UIColor nor a Color.
    Dim vColor As Color = Color.White

    If TypeOf e.Value Is UIColor Then
      Dim c As UIColor = e.Value
      Select Case c.ColorType
        ' A None color is shown as a white box crossed corner to corner; the -1 keeps the lines
        ' inside the bounds, whose Right and Bottom lie just outside.
        Case UIColor.eColorType.None : e.Graphics.FillRectangle(Brushes.White, e.Bounds)
          e.Graphics.DrawLine(Pens.Black, e.Bounds.Left, e.Bounds.Top, e.Bounds.Right - 1, e.Bounds.Bottom - 1)
          e.Graphics.DrawLine(Pens.Black, e.Bounds.Right - 1, e.Bounds.Top, e.Bounds.Left, e.Bounds.Bottom - 1)
          Exit Sub
        Case UIColor.eColorType.RGB, UIColor.eColorType.HSB : vColor = c.RGBColor
      End Select
    ElseIf TypeOf e.Value Is Color Then
      vColor = e.Value
    End If
    e.Graphics.FillRectangle(New SolidBrush(vColor), e.Bounds)
  End Sub

End Class
#End Region
End Namespace
