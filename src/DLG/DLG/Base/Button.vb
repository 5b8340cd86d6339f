' Concrete button whose mouse down sets the Pushed flag and whose mouse up clears it, leaving any
' Highlighted flag as it was. Its property set is built from the base type string it receives.
Imports Microsoft.VisualBasic
Namespace DLG.Base
Public Class Button
    Inherits ButtonBase

    Public Sub New(ByVal BaseType As String)
        _Properties = New ClassProperties(Me, BaseType)
    End Sub

    Protected Overrides Sub NotifyMouseDown()
        CurrentState = CurrentState Or BaseButtonState.Pushed
    End Sub
    Protected Overrides Sub NotifyMouseUp()
        CurrentState = CurrentState And Not BaseButtonState.Pushed
    End Sub


    Public Class ClassProperties
        Inherits IClassProperties

        Sub New(ByVal BaseObject As DLG.Base.Object, ByVal BaseType As String)
            MyBase.New(BaseObject, BaseType)
        End Sub


    End Class
End Class
End Namespace
