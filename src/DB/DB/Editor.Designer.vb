Namespace DB

    Partial Class Editor
        Inherits Evvono.Interfaces.Editor

        Friend WithEvents _DataGrid As Evvono.Windows.Forms.DBToolDataGrid

        Private Sub InitializeComponent()
            Me._DataGrid = New Evvono.Windows.Forms.DBToolDataGrid()
            CType(Me._DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            '_DataGrid
            '
            Me._DataGrid.CaptionText = "New Table data"
            Me._DataGrid.DataMember = ""
            Me._DataGrid.Dock = System.Windows.Forms.DockStyle.Fill
            Me._DataGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me._DataGrid.Location = New System.Drawing.Point(0, 0)
            Me._DataGrid.Name = "_DataGrid"
            Me._DataGrid.Size = New System.Drawing.Size(736, 444)
            Me._DataGrid.TabIndex = 0
            '
            'Editor
            '
            Me.Controls.Add(Me._DataGrid)
            Me.Name = "Editor"
            Me.Size = New System.Drawing.Size(736, 444)
            CType(Me._DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
