Namespace Windows.Forms
    Partial Class InputBoxForm
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(InputBoxForm))
            Me.BtnOk = New System.Windows.Forms.Button
            Me.BtnCancel = New System.Windows.Forms.Button
            Me.Prompt = New System.Windows.Forms.Label
            Me.TxtValue = New System.Windows.Forms.TextBox
            Me.PromptPicture = New System.Windows.Forms.PictureBox
            Me.SuspendLayout()
            '
            'BtnOk
            '
            Me.BtnOk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
            Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.BtnOk.Location = New System.Drawing.Point(12, 92)
            Me.BtnOk.Name = "BtnOk"
            Me.BtnOk.Size = New System.Drawing.Size(75, 25)
            Me.BtnOk.TabIndex = 0
            Me.BtnOk.Text = "&Ok"
            '
            'BtnCancel
            '
            Me.BtnCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
            Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.BtnCancel.Location = New System.Drawing.Point(148, 92)
            Me.BtnCancel.Name = "BtnCancel"
            Me.BtnCancel.Size = New System.Drawing.Size(75, 25)
            Me.BtnCancel.TabIndex = 0
            Me.BtnCancel.Text = "&Cancel"
            '
            'Prompt
            '
            Me.Prompt.Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right)
            Me.Prompt.Location = New System.Drawing.Point(52, 12)
            Me.Prompt.Name = "Prompt"
            Me.Prompt.Size = New System.Drawing.Size(168, 36)
            Me.Prompt.TabIndex = 1
            Me.Prompt.Text = "Prompt"
            '
            'TxtValue
            '
            Me.TxtValue.Location = New System.Drawing.Point(12, 60)
            Me.TxtValue.Name = "TxtValue"
            Me.TxtValue.Size = New System.Drawing.Size(212, 20)
            Me.TxtValue.TabIndex = 2
            Me.TxtValue.Text = "Default Value"
            '
            'PromptPicture
            '
            Me.PromptPicture.Image = CType(resources.GetObject("PromptPicture.Image"), System.Drawing.Image)
            Me.PromptPicture.Location = New System.Drawing.Point(12, 12)
            Me.PromptPicture.Name = "PromptPicture"
            Me.PromptPicture.Size = New System.Drawing.Size(32, 32)
            Me.PromptPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.PromptPicture.TabIndex = 3
            Me.PromptPicture.TabStop = False
            '
            'InputBoxForm
            '
            Me.AcceptButton = Me.BtnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.BtnCancel
            Me.ClientSize = New System.Drawing.Size(234, 127)
            Me.Controls.Add(Me.PromptPicture)
            Me.Controls.Add(Me.TxtValue)
            Me.Controls.Add(Me.Prompt)
            Me.Controls.Add(Me.BtnOk)
            Me.Controls.Add(Me.BtnCancel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "InputBoxForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Title"
            Me.ResumeLayout(False)

        End Sub

#End Region
        Friend WithEvents BtnOk As System.Windows.Forms.Button
        Friend WithEvents BtnCancel As System.Windows.Forms.Button
        Friend WithEvents Prompt As System.Windows.Forms.Label
        Friend WithEvents TxtValue As System.Windows.Forms.TextBox
        Friend WithEvents PromptPicture As System.Windows.Forms.PictureBox

    End Class
End Namespace
