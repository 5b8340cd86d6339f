' Lets a property grid edit an integer image number through a drop-down and paints a small picture
' of that image beside the value. EditValue passes the current number to the control returned by
' IMG.Tool.GetEditor, shows that control as the grid's drop-down, and reads the chosen number back
' once the drop-down closes. PaintValue draws the image from IMG.Tool.GetImage into the grid's
' value box.
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel.Design

Namespace Evvono.ComponentModel.Design
Public Class ImageResourceEditor
    Inherits UITypeEditor

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim ed As IMG.Editor = IMG.Tool.GetEditor
        ' Without a context, an instance or a provider, the value comes back unchanged, as it also
        ' does when no editor service is offered.
        If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
            Return value
        End If

        ' Access the property browser's UI display service, wich enables determine
        ' how the property is edited.

        Dim editorService As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        If editorService Is Nothing Then
            Return value
        End If

        ' Create an instance of the UI editor.

        Dim Editor As IMG.Editor = IMG.Tool.GetEditor()

        ' Pass the editUI the current property value.
        Editor.WinService = editorService
        ' The number is read through its text form, so an Integer 42 arrives as 42.
        Editor.SelectedImage = CInt(value.ToString)

        ' Display the UI editor.
        editorService.DropDownControl(Editor)

        Return Editor.SelectedImage
    End Function

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
        If Not TypeOf e.Value Is Integer Then Exit Sub
        Dim i As Integer = CInt(e.Value)
        ' 0 means no image, so nothing is drawn for it.
        If i = 0 Then Exit Sub
        Try
            ' Any exception while loading or drawing is discarded, leaving the value box blank
            ' rather than breaking the grid's painting.
            e.Graphics.DrawImage(IMG.Tool.GetImage(i, i), e.Bounds)
        Catch
        End Try
    End Sub
End Class
End Namespace
