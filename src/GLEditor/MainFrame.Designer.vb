Partial Class MainFrame
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private WithEvents _ProgressPanel As System.Windows.Forms.Panel
    Private WithEvents _ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents _ProgressLabel As System.Windows.Forms.Label
    Private WithEvents _StatusBarPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents imlMenus As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainFrame))
        Me._ProgressPanel = New System.Windows.Forms.Panel
        Me._ProgressBar = New System.Windows.Forms.ProgressBar
        Me._ProgressLabel = New System.Windows.Forms.Label
        Me._StatusBarPanel = New System.Windows.Forms.StatusBarPanel
        Me.imlMenus = New System.Windows.Forms.ImageList(Me.components)
        Me._ProgressPanel.SuspendLayout()
        CType(Me._StatusBarPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        '_ProgressPanel
        '
        Me._ProgressPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._ProgressPanel.Controls.Add(Me._ProgressBar)
        Me._ProgressPanel.Controls.Add(Me._ProgressLabel)

        Me._ProgressPanel.Location = New System.Drawing.Point(2, 4)
        Me._ProgressPanel.Name = "_ProgressPanel"
        Me._ProgressPanel.Size = New System.Drawing.Size(997, 17)
        Me._ProgressPanel.TabIndex = 1
        Me._ProgressPanel.Visible = False
        '
        '_ProgressBar
        '
        Me._ProgressBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me._ProgressBar.Location = New System.Drawing.Point(75, 0)
        Me._ProgressBar.Name = "_ProgressBar"
        Me._ProgressBar.Size = New System.Drawing.Size(922, 17)
        Me._ProgressBar.TabIndex = 1
        '
        '_ProgressLabel
        '
        Me._ProgressLabel.AutoSize = True
        Me._ProgressLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me._ProgressLabel.Location = New System.Drawing.Point(0, 0)
        Me._ProgressLabel.Name = "_ProgressLabel"
        Me._ProgressLabel.Size = New System.Drawing.Size(75, 16)
        Me._ProgressLabel.TabIndex = 0
        Me._ProgressLabel.Text = "Progress Text"
        '
        '_StatusBarPanel
        '
        Me._StatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me._StatusBarPanel.Width = 1000
        '
        'imlMenus
        '
        Me.imlMenus.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlMenus.ImageStream = CType(resources.GetObject("imlMenus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlMenus.TransparentColor = System.Drawing.Color.Transparent
        '
        'MainFrame
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1016, 740)
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "MainFrame"
        Me._ProgressPanel.ResumeLayout(False)
        CType(Me._StatusBarPanel, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
