Namespace Evvono.Windows.Forms

Partial Class ResizeHandles
	Inherits System.Windows.Forms.UserControl

	' ResizeHandles overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Protected WithEvents ResizePointTL As ResizePoint
	Protected WithEvents ResizePointL As ResizePoint
	Protected WithEvents ResizePointB As ResizePoint
	Protected WithEvents ResizePointT As ResizePoint
	Protected WithEvents ResizePointR As ResizePoint
	Protected WithEvents ResizePointBR As ResizePoint
	Protected WithEvents ResizePointTR As ResizePoint
	Protected WithEvents ResizePointBL As ResizePoint
	Protected WithEvents DragHandleT As System.Windows.Forms.Label
	Protected WithEvents DragHandleB As System.Windows.Forms.Label
	Protected WithEvents DragHandleR As System.Windows.Forms.Label
	Protected WithEvents DragHandleL As System.Windows.Forms.Label

	'Required by the Windows Form Designer
	Protected components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Protected Sub InitializeComponent()
		Me.ResizePointTL = New ResizePoint
		Me.ResizePointBL = New ResizePoint
		Me.ResizePointL = New ResizePoint
		Me.ResizePointB = New ResizePoint
		Me.ResizePointT = New ResizePoint
		Me.ResizePointR = New ResizePoint
		Me.ResizePointBR = New ResizePoint
		Me.ResizePointTR = New ResizePoint
		Me.DragHandleT = New System.Windows.Forms.Label
		Me.DragHandleB = New System.Windows.Forms.Label
		Me.DragHandleR = New System.Windows.Forms.Label
		Me.DragHandleL = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'ResizePointTL
		'
		Me.ResizePointTL.BackColor = System.Drawing.Color.White
		Me.ResizePointTL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointTL.Cursor = System.Windows.Forms.Cursors.SizeNWSE
		Me.ResizePointTL.Location = New System.Drawing.Point(0, 0)
		Me.ResizePointTL.Name = "ResizePointTL"
		Me.ResizePointTL.Size = BorderSize
		Me.ResizePointTL.TabIndex = 0
		'
		'ResizePointBL
		'
		Me.ResizePointBL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.ResizePointBL.BackColor = System.Drawing.Color.White
		Me.ResizePointBL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointBL.Cursor = System.Windows.Forms.Cursors.SizeNESW
		Me.ResizePointBL.Location = New System.Drawing.Point(0, 143)
		Me.ResizePointBL.Name = "ResizePointBL"
		Me.ResizePointBL.Size = BorderSize
		Me.ResizePointBL.TabIndex = 3
		'
		'ResizePointL
		'
		Me.ResizePointL.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.ResizePointL.BackColor = System.Drawing.Color.White
		Me.ResizePointL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointL.Cursor = System.Windows.Forms.Cursors.SizeWE
		Me.ResizePointL.Location = New System.Drawing.Point(0, 72)
		Me.ResizePointL.Name = "ResizePointL"
		Me.ResizePointL.Size = BorderSize
		Me.ResizePointL.TabIndex = 5
		'
		'ResizePointB
		'
		Me.ResizePointB.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.ResizePointB.BackColor = System.Drawing.Color.White
		Me.ResizePointB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointB.Cursor = System.Windows.Forms.Cursors.SizeNS
		Me.ResizePointB.Location = New System.Drawing.Point(90, 143)
		Me.ResizePointB.Name = "ResizePointB"
		Me.ResizePointB.Size = BorderSize
		Me.ResizePointB.TabIndex = 6
		'
		'ResizePointT
		'
		Me.ResizePointT.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.ResizePointT.BackColor = System.Drawing.Color.White
		Me.ResizePointT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointT.Cursor = System.Windows.Forms.Cursors.SizeNS
		Me.ResizePointT.Location = New System.Drawing.Point(90, 0)
		Me.ResizePointT.Name = "ResizePointT"
		Me.ResizePointT.Size = BorderSize
		Me.ResizePointT.TabIndex = 7
		'
		'ResizePointR
		'
		Me.ResizePointR.Anchor = System.Windows.Forms.AnchorStyles.Right
		Me.ResizePointR.BackColor = System.Drawing.Color.White
		Me.ResizePointR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointR.Cursor = System.Windows.Forms.Cursors.SizeWE
		Me.ResizePointR.Location = New System.Drawing.Point(179, 72)
		Me.ResizePointR.Name = "ResizePointR"
		Me.ResizePointR.Size = BorderSize
		Me.ResizePointR.TabIndex = 19
		'
		'ResizePointBR
		'
		Me.ResizePointBR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ResizePointBR.BackColor = System.Drawing.Color.White
		Me.ResizePointBR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointBR.Cursor = System.Windows.Forms.Cursors.SizeNWSE
		Me.ResizePointBR.Location = New System.Drawing.Point(179, 143)
		Me.ResizePointBR.Name = "ResizePointBR"
		Me.ResizePointBR.Size = BorderSize
		Me.ResizePointBR.TabIndex = 18
		'
		'ResizePointTR
		'
		Me.ResizePointTR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ResizePointTR.BackColor = System.Drawing.Color.White
		Me.ResizePointTR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.ResizePointTR.Cursor = System.Windows.Forms.Cursors.SizeNESW
		Me.ResizePointTR.Location = New System.Drawing.Point(179, 0)
		Me.ResizePointTR.Name = "ResizePointTR"
		Me.ResizePointTR.Size = BorderSize
		Me.ResizePointTR.TabIndex = 17
		'
		'DragHandleT
		'
		Me.DragHandleT.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DragHandleT.BackColor = System.Drawing.Color.Transparent
		Me.DragHandleT.Cursor = System.Windows.Forms.Cursors.SizeAll
		Me.DragHandleT.Location = New System.Drawing.Point(0, 0)
		Me.DragHandleT.Name = "DragHandleT"
		Me.DragHandleT.Size = New System.Drawing.Size(186, ResizeHandles.Border)
		Me.DragHandleT.TabIndex = 21
		'
		'DragHandleB
		'
		Me.DragHandleB.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DragHandleB.BackColor = System.Drawing.Color.Transparent
		Me.DragHandleB.Cursor = System.Windows.Forms.Cursors.SizeAll
		Me.DragHandleB.Location = New System.Drawing.Point(0, 144)
		Me.DragHandleB.Name = "DragHandleB"
		Me.DragHandleB.Size = New System.Drawing.Size(186, ResizeHandles.Border)
		Me.DragHandleB.TabIndex = 22
		'
		'DragHandleR
		'
		Me.DragHandleR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DragHandleR.BackColor = System.Drawing.Color.Transparent
		Me.DragHandleR.Cursor = System.Windows.Forms.Cursors.SizeAll
		Me.DragHandleR.Location = New System.Drawing.Point(179, 0)
		Me.DragHandleR.Name = "DragHandleR"
		Me.DragHandleR.Size = New System.Drawing.Size(ResizeHandles.Border, 150)
		Me.DragHandleR.TabIndex = 23
		'
		'DragHandleL
		'
		Me.DragHandleL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DragHandleL.BackColor = System.Drawing.Color.Transparent
		Me.DragHandleL.Cursor = System.Windows.Forms.Cursors.SizeAll
		Me.DragHandleL.Location = New System.Drawing.Point(0, 0)
		Me.DragHandleL.Name = "DragHandleL"
		Me.DragHandleL.Size = New System.Drawing.Size(ResizeHandles.Border, 150)
		Me.DragHandleL.TabIndex = 24
		'
		'ResizeHandles
		'
		Me.Controls.Add(Me.ResizePointR)
		Me.Controls.Add(Me.ResizePointBR)
		Me.Controls.Add(Me.ResizePointTR)
		Me.Controls.Add(Me.ResizePointT)
		Me.Controls.Add(Me.ResizePointB)
		Me.Controls.Add(Me.ResizePointL)
		Me.Controls.Add(Me.ResizePointBL)
		Me.Controls.Add(Me.ResizePointTL)
		Me.Controls.Add(Me.DragHandleT)
		Me.Controls.Add(Me.DragHandleB)
		Me.Controls.Add(Me.DragHandleR)
		Me.Controls.Add(Me.DragHandleL)
		Me.DockPadding.All = BorderSize.Height
		Me.Name = "ResizeHandles"
		Me.Size = New System.Drawing.Size(186, 150)
		Me.ResumeLayout(False)

	End Sub

End Class

End Namespace
