' Gives a ready-made ITypeDescriptorContext that a caller fills through the constructor, for
' handing to converters and editors outside a designer. Its members return the values passed in or
' forward to the supplied handlers and service provider. An omitted argument makes the matching
' member return Nothing or skip the call.
Imports System.ComponentModel

Namespace ComponentModel
    Public Class InstanciableTypeDescriptor
        Implements ITypeDescriptorContext


        ''' <summary>
        ''' All six arguments are optional and stored as given, with no checks.
        ''' </summary>
        Sub New(Optional ByVal Container As System.ComponentModel.IContainer = Nothing, Optional ByVal Instance As Object = Nothing, Optional ByVal ComponentChangingHandler As EventHandler = Nothing, Optional ByVal ComponentChangedHandler As EventHandler = Nothing, Optional ByVal PropertyDescriptor As PropertyDescriptor = Nothing, Optional ByVal ServiceProvider As System.IServiceProvider = Nothing)
            _Container = Container
            _Instance = Instance
            _ComponentChangingHandler = ComponentChangingHandler
            _ComponentChangedHandler = ComponentChangedHandler
            _PropertyDescriptor = PropertyDescriptor
            _ServiceProvider = ServiceProvider
        End Sub

        Private _Container As System.ComponentModel.IContainer
        Private _Instance As Object
        Private _ComponentChangingHandler As EventHandler
        Private _ComponentChangedHandler As EventHandler
        Private _PropertyDescriptor As PropertyDescriptor
        Private _ServiceProvider As IServiceProvider

        Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Get
                Return _Container
            End Get
        End Property

        Public ReadOnly Property Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Get
                Return _Instance
            End Get
        End Property

        Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
            ' The handler gets this context as sender and empty event arguments.
            If Not _ComponentChangedHandler Is Nothing Then _ComponentChangedHandler(Me, EventArgs.Empty)
        End Sub

        Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
            ' Returns True even when no handler is set; the handler has no way to make this report
            ' that the change is refused.
            If Not _ComponentChangingHandler Is Nothing Then _ComponentChangingHandler(Me, EventArgs.Empty)
            Return True
        End Function

        Public ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
            Get
                Return _PropertyDescriptor
            End Get
        End Property

        ''' <summary>
        ''' Without a service provider every request yields Nothing, so an editor asking for a
        ''' service must cope with that.
        ''' </summary>
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If Not _ServiceProvider Is Nothing Then
                Return _ServiceProvider.GetService(serviceType)
            Else
                Return Nothing
            End If

        End Function

    End Class
End Namespace
