''' <summary>
''' Help > About: the product name and version.
''' </summary>
Public Class About
    Inherits Form

    ''' <summary>
    ''' Builds the About dialog in code: a fixed-size box centred on its parent, without maximize or
    ''' minimize, whose label gives the product name and version, and whose single OK button answers
    ''' both Enter and Escape with DialogResult.OK.
    ''' </summary>
    Public Sub New()
        Dim Info As New Label
        Dim Ok As New Button
        Text = "About " & Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(260, 90)
        Info.Text = Application.ProductName & " version " & Application.ProductVersion
        Info.SetBounds(12, 12, 236, 36)
        Ok.Text = "OK"
        Ok.DialogResult = DialogResult.OK
        Ok.SetBounds(92, 56, 75, 25)
        Controls.Add(Info)
        Controls.Add(Ok)
        AcceptButton = Ok
        CancelButton = Ok
    End Sub

End Class
