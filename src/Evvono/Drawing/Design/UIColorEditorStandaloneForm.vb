' Hosts a UIColorEditorUI in a form so that a UIColor can be edited in its own window. The editor
' is placed at the form's top-left corner with a fixed size. It receives the private
' TypeDescrContext below, which answers Nothing to every question.
Imports System.ComponentModel

Imports Evvono.Drawing

Namespace Drawing.Design
Friend Class UIColorEditorStandaloneForm

  Public Sub New(ByVal Color As UIColor, ByVal ColorFlags As UIColorEditor.eColorTypeFlags)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    ColorUI = New UIColorEditorUI(New TypeDescrContext, Color, ColorFlags)
    With ColorUI
      .Location = New Point(0, 0)
      .Name = "ColorUI"
      .Size = New Size(346, 156)
      .TabIndex = 0
    End With
    Me.Controls.Add(ColorUI)

  End Sub

  ''' <summary>
  ''' Nested inside the form, this class is the one that "New TypeDescrContext" in the constructor
  ''' resolves to. The namespace-level class of the same name is not used there.
  ''' </summary>
  Private Class TypeDescrContext
    Implements ITypeDescriptorContext

    Public Sub New()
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

    Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged

    End Sub

    Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging

    End Function

    Public ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
      Get
        PropertyDescriptor = Nothing
      End Get
    End Property

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
      ' Gives the editor no services.
      GetService = Nothing
    End Function

  End Class

End Class
End Namespace
