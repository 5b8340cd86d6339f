Namespace Evvono.Windows.Forms
    Partial Class FlatSeparator
        Inherits System.Windows.Forms.UserControl

        Private Sub InitializeComponent()
        End Sub
    End Class
End Namespace
