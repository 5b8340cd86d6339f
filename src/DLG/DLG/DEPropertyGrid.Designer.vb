Namespace DLG
    Partial Class DEPropertyGrid
        Inherits System.Windows.Forms.Panel

        Friend WithEvents SelObject As BoldComboBox
        Friend WithEvents _Grid As pgrid

        Private Sub InitializeComponent()
            Me.SelObject = New DLG.DEPropertyGrid.BoldComboBox
            Me._Grid = New DLG.DEPropertyGrid.pgrid()
            Me.SuspendLayout()
            '
            'SelObject
            '
            Me.SelObject.Dock = System.Windows.Forms.DockStyle.Top
            Me.SelObject.MaxDropDownItems = 12
            Me.SelObject.Name = "SelObject"
            Me.SelObject.Size = New System.Drawing.Size(150, 15)
            Me.SelObject.Sorted = False
            Me.SelObject.TabIndex = 1
            Me.SelObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            '
            '_Grid
            '
            Me._Grid.CommandsVisibleIfAvailable = True
            Me._Grid.Dock = System.Windows.Forms.DockStyle.Fill
            Me._Grid.LargeButtons = False
            Me._Grid.LineColor = System.Drawing.SystemColors.ScrollBar
            Me._Grid.Location = New System.Drawing.Point(0, 21)
            Me._Grid.Name = "_Grid"
            Me._Grid.Size = New System.Drawing.Size(150, 267)
            Me._Grid.TabIndex = 2
            Me._Grid.Text = "PropertyGrid1"
            Me._Grid.ViewBackColor = System.Drawing.SystemColors.Window
            Me._Grid.ViewForeColor = System.Drawing.SystemColors.WindowText
            '
            'DEPropertyGrid
            '
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me._Grid, Me.SelObject})
            Me.Name = "DEPropertyGrid"
            Me.Size = New System.Drawing.Size(150, 288)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
