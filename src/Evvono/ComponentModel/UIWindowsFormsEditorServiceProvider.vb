' Lets a UIColor be edited and converted where no designer host is present.
' WindowsFormsEditorServiceProvider answers every service request with itself, so a type editor
' that asks for IWindowsFormsEditorService can open modal dialogs, while drop-down requests do
' nothing. UIColorConverter turns text or a Color into a UIColor, and a UIColor back into text or
' a Color. For text it checks the keyword forms first, then the HSB pattern, then the RGB
' patterns. TypeDescrContext is a minimal context that carries only a property descriptor.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Imports Evvono.Drawing

Namespace ComponentModel
Public Class WindowsFormsEditorServiceProvider
  Implements IWindowsFormsEditorService, IServiceProvider

  ''' <summary>
  ''' Does nothing. Editors that show their UI as a drop-down get no visible UI through this
  ''' provider.
  ''' </summary>
  Public Sub CloseDropDown() Implements System.Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown
  End Sub
  Public Sub DropDownControl(ByVal control As System.Windows.Forms.Control) Implements System.Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl
  End Sub
  Public Function ShowDialog(ByVal Dialog As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements System.Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
    ' Shows the form modally with no owner and passes its result back to the calling editor.
    Return Dialog.ShowDialog()
  End Function
  Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
    ' Returns this object whatever type is asked for, so a request for IWindowsFormsEditorService
    ' or IServiceProvider is answered by the same instance.
    Return Me
  End Function
End Class

#Region "|  Copied From UIColorEditor.vb  Used to edit UIColor with no assigned UIControl (used for UIDocumentTabItem)"
#Region "|  UIColorConverter  |"
Friend Class UIColorConverter
  Inherits ExpandableObjectConverter

#Region "|  Regular Expressions  |"
  ''' <summary>
  ''' Needs the "rgb:" prefix. The first two groups keep their trailing separator, and Val later
  ''' stops at it, so "rgb: 10, 20, 30" gives the groups "10, ", "20, " and "30".
  ''' </summary>
  Private Const RGBRegex As String = "rgb: ?(\d{1,3}[;,] *)(\d{1,3}[;,] *)(\d{1,3})"
  ''' <summary>
  ''' Needs the "hsb:" prefix. Saturation and brightness may carry a %, and any trailing text is
  ''' ignored.
  ''' </summary>
  Private Const HSLRegex As String = "hsb: ?(\d{1,3}[;,] *)([\d]{1,3}%?[;,] *)([\d]{1,3}%?).*"
  ''' <summary>
  ''' A bare triple such as "10;20;30". It is not anchored, so it matches the digits anywhere in the
  ''' text.
  ''' </summary>
  Private Const UTGRegex As String = "(\d{1,3}[;,] *)(\d{1,3}[;,] *)(\d{1,3})"
#End Region

#Region "|  Intern Routines  |"
  Private Function IsByte(ByVal value As Integer) As Boolean
    Return value >= 0 And value <= 255
  End Function
  Private Function IsPercent(ByVal value As Integer) As Boolean
    Return value >= 0 And value <= 100
  End Function
#End Region

  Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal type As Type) As Boolean
    If type Is GetType(String) Then Return True
    If type Is GetType(Color) Then Return True
    Return MyBase.CanConvertFrom(context, type)
  End Function
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
    If TypeOf value Is String Then
      ' Lowercased so the keywords and the prefixes match in any case.
      Dim vStrVal As String = CStr(value).ToLower
      If vStrVal.Length = 0 Or vStrVal = "(none)" Then
        Return New UIColor(UIColor.eColorType.None)
      End If
      ' The colours without components read back from the text ToString gives them.
      If vStrVal = "(auto)" Then Return New UIColor(UIColor.eColorType.Auto)
      If vStrVal = "(transparent)" Then Return New UIColor(UIColor.eColorType.Transparent)
      If vStrVal = "(default)" Then Return New UIColor(UIColor.eColorType.UseDefault)

#Region "|  Convert  |"
      Dim m As Text.RegularExpressions.Match

      ' HSB is tried first because the unanchored bare pattern would also match the numbers in
      ' "hsb: 10,20,30" and read them as RGB.
      m = Text.RegularExpressions.Regex.Match(vStrVal, HSLRegex)
      If m.Success Then
        Dim vHue, vSat, vLum As Integer
        ' Val reads the leading number and stops at the separator or the %, so "50%;" gives 50.
        vHue = CInt(Val(m.Groups(1).Value))
        vSat = CInt(Val(m.Groups(2).Value))
        vLum = CInt(Val(m.Groups(3).Value))

        ' The regex only allows digits, so no value can be negative; only the upper bounds need
        ' checking. For example, "hsb: 200, 50%, 75%" becomes FromHSB(200, 0.5, 0.75).
        If vHue <= 360 And IsPercent(vSat) And IsPercent(vLum) Then
          Return UIColor.FromHSB(vHue, vSat / 100, vLum / 100)
        End If
        Throw New ArgumentException("Invalid HSB Color (H must be 0..360; S and L must be 0..100%)")
      End If

      ' The prefixed RGB form is tried before the bare triple.
      m = Text.RegularExpressions.Regex.Match(vStrVal, RGBRegex)
      If Not m.Success Then
        m = Text.RegularExpressions.Regex.Match(vStrVal, UTGRegex)
      End If
      If m.Success Then
        Dim vRed, vGreen, vBlue As Integer
        vRed = CInt(Val(m.Groups(1).Value))
        vGreen = CInt(Val(m.Groups(2).Value))
        vBlue = CInt(Val(m.Groups(3).Value))

        ' The regex allows up to three digits, so a value such as 300 can match and is rejected
        ' here.
        If IsByte(vRed) And IsByte(vGreen) And IsByte(vBlue) Then
          Return UIColor.FromRGB(vRed, vGreen, vBlue)
        End If
        Throw New ArgumentException("Invalid RGB Color (R,G,B must be 0..255)")
      End If
      Throw New ArgumentException("Invalid Color")
#End Region

    ElseIf TypeOf value Is Color Then
      ' A plain Color becomes an RGB-type UIColor holding that colour.
      Dim vColor As New UIColor(UIColor.eColorType.RGB)
      vColor.RGBColor = value
      Return vColor
    End If
    Return MyBase.ConvertFrom(context, culture, value) ' let the base class figure this one out (if it can)
  End Function

  Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destType As Type) As Boolean
    If destType Is GetType(String) Then Return True
    If destType Is GetType(Color) Then Return True
    Return MyBase.CanConvertTo(context, destType)
  End Function
  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As Type) As Object
    ' The value must be a UIColor, because CType throws otherwise. The text comes from
    ' UIColor.ToString, which ConvertFrom reads back.
    If destType Is GetType(String) Then Return CType(value, UIColor).ToString
    ' Returns RGBColor whatever the UIColor's type is.
    If destType Is GetType(Color) Then Return CType(value, UIColor).RGBColor
    Return MyBase.ConvertTo(context, culture, value, destType)
  End Function

End Class
#End Region

#Region "|  TypeDescrContext  |"
''' <summary>
''' Container and Instance are always Nothing. Only the descriptor given to the constructor is kept.
''' </summary>
Public Class TypeDescrContext
  Implements ITypeDescriptorContext

  Public Sub New(ByVal pd As PropertyDescriptor, ByVal val As Object)
    _PropertyDescriptor = pd
  End Sub
  Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
    Get
      Container = Nothing
    End Get
  End Property
  Public ReadOnly Property Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
    Get
      Instance = Nothing
    End Get
  End Property
  Public ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
    Get
      PropertyDescriptor = _PropertyDescriptor
    End Get
  End Property
  Private _PropertyDescriptor As PropertyDescriptor
  Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged

  End Sub
  Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging

  End Function

  Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService

  End Function
End Class
#End Region
#End Region

End Namespace
