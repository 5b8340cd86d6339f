' Wraps another property descriptor so a grid shows the name from Evvono's DisplayNameAttribute
' and copes with properties that fail. Most members forward to the wrapped descriptor. A getter
' that throws gives its message as the value and marks the property read-only. A refused value
' gets a second try through the property type's converter before the error is shown and rethrown.
Imports System.ComponentModel

Namespace ComponentModel
    Public Class PrettyPropertyDescriptor
        Inherits PropertyDescriptor

        Private m_Base As PropertyDescriptor
        Private m_DisplayName As String

        Public Sub New(ByVal Base As PropertyDescriptor)
            MyBase.New(Base)
            m_Base = Base
            ' This resolves to Evvono.ComponentModel.DisplayNameAttribute. A property marked only
            ' with the framework attribute of the same name falls back to its plain name.
            Dim DisplayNameAttrib As DisplayNameAttribute = Base.Attributes(GetType(DisplayNameAttribute))
            If DisplayNameAttrib Is Nothing Then
                m_DisplayName = Nothing
            Else
                m_DisplayName = DisplayNameAttrib.DisplayName
            End If
        End Sub

        ''' <summary>
        ''' One flag for every component this descriptor serves; the latest GetValue call decides
        ''' it, and IsReadOnly reads it.
        ''' </summary>
        Private _ReadOnly As Boolean

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return m_Base.IsReadOnly OrElse _ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                ' Falls back to the wrapped descriptor's programmatic name, not to its
                ' DisplayName.
                Return If(Me.m_DisplayName Is Nothing, m_Base.Name, Me.m_DisplayName)
            End Get
        End Property

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return m_Base.ShouldSerializeValue(component)
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            Try
                m_Base.SetValue(component, value)
            Catch first As Exception
                ' The retry covers values that arrive as text or another type the converter
                ' accepts; ConvertFrom runs with no context and no culture.
                Try
                    m_Base.SetValue(component, TypeDescriptor.GetConverter(m_Base.PropertyType).ConvertFrom(Nothing, Nothing, value))
                Catch
                    ' Mono's grid drops a refused value without a word, so the setter's reason is
                    ' shown here.
                    Evvono.Windows.Forms.MessageBox.Show(If(first.InnerException, first).Message, DisplayName, Evvono.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Throw
                End Try
            End Try
        End Sub

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return m_Base.CanResetValue(component)
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Try
                ' Cleared before each read, so a property whose getter works again becomes
                ' editable again.
                Me._ReadOnly = False
                Return m_Base.GetValue(component)
            Catch ex As Exception
                Me._ReadOnly = True
                ' The message text is handed to the grid in place of the value.
                Return ex.InnerException.Message
            End Try
        End Function

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return m_Base.ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get
                Return m_Base.PropertyType
            End Get
        End Property

        Public Overrides Sub ResetValue(ByVal component As Object)
            m_Base.ResetValue(component)
        End Sub
    End Class

End Namespace
