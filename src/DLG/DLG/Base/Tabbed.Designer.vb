Namespace DLG.Base

Partial Class Tabbed
Inherits System.Windows.Forms.Panel

	Friend WithEvents TabPages As DrawnPanel
	Friend WithEvents TabButtons As Panel

#Region " Component Designer generated code "

	Private Sub InitializeComponent()
		TabPages = New DrawnPanel
		TabButtons = New Panel
		SuspendLayout()

		TabPages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		TabPages.DockPadding.All = 2
		TabPages.Location = New System.Drawing.Point(0, 36)
		TabPages.Name = "TabPagesPanel"
		TabPages.Size = New System.Drawing.Size(396, 284)
		TabPages.TabIndex = 0

		TabButtons.BackColor = System.Drawing.Color.White
		TabButtons.Dock = System.Windows.Forms.DockStyle.Top
		TabButtons.Location = New System.Drawing.Point(0, 0)
		TabButtons.Name = "TabButtons"
		TabButtons.Size = New System.Drawing.Size(396, 36)
		TabButtons.TabIndex = 2

		'Tabbed
		BackColor = System.Drawing.Color.White
		Controls.Add(TabButtons)
		Controls.Add(TabPages)
		Name = "Tabbed"
		Size = New System.Drawing.Size(396, 320)
		ResumeLayout(False)

	End Sub

#End Region

End Class

End Namespace
