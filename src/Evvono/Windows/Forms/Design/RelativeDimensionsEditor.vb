' Lets the designer edit RelativeDimensions values with the standard anchor picker, passing every
' call through to a shared AnchorEditor.
Namespace Windows.Forms.Design
    Public Class RelativeDimensionsEditor
        Inherits System.Drawing.Design.UITypeEditor

        ''' <summary>
        ''' One instance serves every editor, since each call gets its context and provider as
        ''' arguments.
        ''' </summary>
        Private Shared ancedit As New System.Windows.Forms.Design.AnchorEditor()

        Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
            ' The value goes to the picker as AnchorStyles, and the picker's result is converted
            ' back to RelativeDimensions.
            Return CType(ancedit.EditValue(context, provider, CType(value, System.Windows.Forms.AnchorStyles)), Evvono.Windows.Forms.RelativeDimensions)
        End Function

        Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return ancedit.GetEditStyle(context)
        End Function

        Public Overrides Function GetPaintValueSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return ancedit.GetPaintValueSupported(context)
        End Function

        Public Overrides Sub PaintValue(e As System.Drawing.Design.PaintValueEventArgs)
            ancedit.PaintValue(e)
        End Sub
    End Class

End Namespace
