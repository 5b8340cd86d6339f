Namespace Evvono.Windows.Forms
	Partial Public Class ImagePreview

#Region " Component Declarations "

		Friend WithEvents Label As System.Windows.Forms.Label
		Friend WithEvents Pict As System.Windows.Forms.PictureBox
		Private components As System.ComponentModel.IContainer

#End Region


		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub


#Region " Component Designer Generated Code "

		'NOTE: The following procedure is required by the Component Designer
		'It can be modified using the Component Designer.  Do not modify it
		'using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.Label = New System.Windows.Forms.Label
			Me.Pict = New System.Windows.Forms.PictureBox
			Me.SuspendLayout()
			'
			'Label
			'
			Me.Label.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
			Me.Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.Label.ForeColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(64, Byte), CType(64, Byte))
			Me.Label.Location = New System.Drawing.Point(0, 0)
			Me.Label.Name = "Label"
			Me.Label.Size = New System.Drawing.Size(150, 150)
			Me.Label.TabIndex = 0
			Me.Label.Text = "[Multiple Selection]"
			Me.Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			'
			'Pict
			'
			Me.Pict.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
			Me.Pict.Location = New System.Drawing.Point(0, 0)
			Me.Pict.Name = "Pict"
			Me.Pict.Size = New System.Drawing.Size(150, 150)
			Me.Pict.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
			Me.Pict.TabIndex = 1
			Me.Pict.TabStop = False
			Me.Pict.Visible = False
			'
			'ImagePreview
			'
			Me.Controls.Add(Me.Pict)
			Me.Controls.Add(Me.Label)
			Me.DockPadding.All = 4
			Me.Name = "ImagePreview"
			Me.ResumeLayout(False)

		End Sub
#End Region

	End Class
End Namespace
