Imports System.ComponentModel
Imports System.Windows.Forms.Design

''' <summary>
''' What a property grid hands an image property's editor: the context and the drop-down service.
''' The drop-down shows the picker in a window, lets Pick act on it as the user would, and lasts until
''' the picker closes it.
''' </summary>
Public Class PickerHost
    Implements ITypeDescriptorContext, IWindowsFormsEditorService

    ''' <summary>
    ''' The test's own steps, run on the editor once it is shown, in the way a user would pick an
    ''' image.
    ''' </summary>
    Public Pick As Action(Of Editor)
    ''' <summary>
    ''' Set only by CloseDropDown; DropDownControl waits on it.
    ''' </summary>
    Private Closed As Boolean

    ''' <summary>
    ''' Hosts the control in a 900 by 500 form, lets Pick act, then waits up to ten seconds for
    ''' CloseDropDown.
    ''' </summary>
    Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
        Closed = False
        Dim f As New Form With {.Size = New Size(900, 500)}
        control.Dock = DockStyle.Fill
        f.Controls.Add(control)
        f.Show()
        Pump()
        Pick(CType(control, Editor))
        WaitFor(Function() Closed)
        ' The control is taken out before the form is disposed, because a form disposes its child
        ' controls along with itself.
        f.Controls.Remove(control)
        f.Dispose()
        ' The check comes after the clean-up, so even a failing run frees the form.
        Assert.True(Closed, "the picker stays open")
    End Sub

    Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        Closed = True
    End Sub

    Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
        ' This host offers no dialogs, so any call to this method fails the test.
        Throw New NotSupportedException
    End Function

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        ' This is the only service the host provides; every other type gets Nothing.
        If serviceType Is GetType(IWindowsFormsEditorService) Then Return Me
        Return Nothing
    End Function

    Public ReadOnly Property Instance() As Object Implements ITypeDescriptorContext.Instance
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Container() As IContainer Implements ITypeDescriptorContext.Container
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
        Get
            Return Nothing
        End Get
    End Property

    Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
        Return True
    End Function

    Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
    End Sub

End Class
