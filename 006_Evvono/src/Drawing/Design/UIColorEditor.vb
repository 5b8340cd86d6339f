Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Imports Evvono.Windows.Forms

Namespace Drawing.Design
    Public Class UIColorEditor : Inherits UITypeEditor

        ''' <summary>
        ''' Bit flags, so they combine. The editor starts from all three (value 7), and a tab is
        ''' shown only while its bit stays set.
        ''' </summary>
        Public Enum eColorTypeFlags
            None = 1
            RGB = 2
            HSB = 4
        End Enum

        Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
            'Display a DropDown List
            Return UITypeEditorEditStyle.DropDown
        End Function

        Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Dim attr As eColorTypeFlags = eColorTypeFlags.None Or eColorTypeFlags.RGB Or eColorTypeFlags.HSB, color As UIColor = DirectCast(value, UIColor)

            If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
                ' A ColorTypeAttribute on the property hides the matching tab. Each bit was set at
                ' the start and is subtracted at most once, so the subtraction clears it.
                If context.PropertyDescriptor.Attributes().Contains(New ColorTypeAttribute(eColorTypeFlags.None)) Then
                    attr -= eColorTypeFlags.None
                End If
                If context.PropertyDescriptor.Attributes().Contains(New ColorTypeAttribute(eColorTypeFlags.RGB)) Then
                    attr -= eColorTypeFlags.RGB
                End If
                If context.PropertyDescriptor.Attributes().Contains(New ColorTypeAttribute(eColorTypeFlags.HSB)) Then
                    attr -= eColorTypeFlags.HSB
                End If

                Dim wfes As IWindowsFormsEditorService = provider.GetService(GetType(IWindowsFormsEditorService))

                If wfes IsNot Nothing Then
                    color.BeginUpdate()

                    'UserControl which is shown when the edit button is clicked
                    Dim Sample As New UIColorEditorUI(context, color, attr)
                    ' Blocks until the drop-down closes.
                    wfes.DropDownControl(Sample)

                    ' The colour edited in place, or a new None colour when value was Nothing.
                    Return Sample.ColorValue
                End If
            End If
            Return value
        End Function

    End Class
End Namespace
