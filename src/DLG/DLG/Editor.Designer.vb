Namespace DLG
Partial Class Editor
    Inherits Evvono.Interfaces.Editor

    Friend WithEvents VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents HScrollBar As System.Windows.Forms.HScrollBar
    Private WithEvents Filler As System.Windows.Forms.Panel
    Private WithEvents BaseParent As ContainerPanel
    Private components As System.ComponentModel.IContainer

    Friend WithEvents imlFormat As System.Windows.Forms.ImageList

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Editor))
        Me.VScrollBar = New System.Windows.Forms.VScrollBar
        Me.HScrollBar = New System.Windows.Forms.HScrollBar
        Me.Filler = New System.Windows.Forms.Panel
        Me.BaseParent = New DLG.Editor.ContainerPanel
        Me.imlFormat = New System.Windows.Forms.ImageList(Me.components)
        Me.Filler.SuspendLayout()
        Me.SuspendLayout()
        '
        'VScrollBar
        '
        Me.VScrollBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar.LargeChange = 100
        Me.VScrollBar.Location = New System.Drawing.Point(316, 0)
        Me.VScrollBar.Name = "VScrollBar"
        Me.VScrollBar.Size = New System.Drawing.Size(16, 336)
        Me.VScrollBar.SmallChange = 10
        Me.VScrollBar.TabIndex = 0
        '
        'HScrollBar
        '
        Me.HScrollBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar.LargeChange = 100
        Me.HScrollBar.Location = New System.Drawing.Point(0, 336)
        Me.HScrollBar.Name = "HScrollBar"
        Me.HScrollBar.Size = New System.Drawing.Size(316, 16)
        Me.HScrollBar.SmallChange = 10
        Me.HScrollBar.TabIndex = 1
        '
        'Filler
        '
        Me.Filler.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Filler.Controls.Add(Me.BaseParent)
        Me.Filler.Location = New System.Drawing.Point(0, 0)
        Me.Filler.Name = "Filler"
        Me.Filler.Size = New System.Drawing.Size(316, 336)
        Me.Filler.TabIndex = 3
        '
        'BaseParent
        '
        Me.BaseParent.BackColor = System.Drawing.Color.White
        Me.BaseParent.Location = New System.Drawing.Point(0, 0)
        Me.BaseParent.Name = "BaseParent"
        Me.BaseParent.Size = New System.Drawing.Size(308, 328)
        Me.BaseParent.TabIndex = 0
        '
        'imlFormat
        '
        Me.imlFormat.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlFormat.ImageStream = CType(resources.GetObject("imlFormat.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlFormat.TransparentColor = System.Drawing.Color.Transparent
        '
        'Editor
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.Filler)
        Me.Controls.Add(Me.HScrollBar)
        Me.Controls.Add(Me.VScrollBar)
        Me.Name = "Editor"
        Me.Size = New System.Drawing.Size(332, 352)
        Me.Filler.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
