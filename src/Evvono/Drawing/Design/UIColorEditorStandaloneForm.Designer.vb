Namespace Drawing.Design
Partial Friend Class UIColorEditorStandaloneForm
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
  Friend WithEvents ColorUI As Evvono.Drawing.Design.UIColorEditorUI
  Friend WithEvents OK As System.Windows.Forms.Button

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.OK = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'OK
    '
    Me.OK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.OK.Location = New System.Drawing.Point(276, 164)
    Me.OK.Name = "OK"
    Me.OK.Size = New System.Drawing.Size(64, 20)
    Me.OK.TabIndex = 1
    Me.OK.Text = "&Ok"
    '
    'UIColorEditorStandaloneForm
    '
    Me.AcceptButton = Me.OK
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(346, 190)
    Me.ControlBox = False
    Me.Controls.Add(Me.OK)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "UIColorEditorStandaloneForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Select Color..."
    Me.ResumeLayout(False)

  End Sub
#End Region

End Class
End Namespace
