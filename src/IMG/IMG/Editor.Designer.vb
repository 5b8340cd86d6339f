Namespace IMG
Partial Class Editor

    Friend WithEvents FolderView As Evvono.Windows.Forms.FolderTreeView
    Friend WithEvents MainSplitter As System.Windows.Forms.Splitter
    Friend WithEvents ToolbarImgs As System.Windows.Forms.ImageList
    Private WithEvents Images As Evvono.Windows.Forms.ImageView
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Editor))
        Me.FolderView = New Evvono.Windows.Forms.FolderTreeView
        Me.Images = New Evvono.Windows.Forms.ImageView
        Me.MainSplitter = New System.Windows.Forms.Splitter
        Me.ToolbarImgs = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'FolderView
        '
        Me.FolderView.BaseFolder = Nothing
        Me.FolderView.Dock = System.Windows.Forms.DockStyle.Left
        Me.FolderView.Location = New System.Drawing.Point(0, 0)
        Me.FolderView.Name = "FolderView"
        Me.FolderView.Size = New System.Drawing.Size(152, 372)
        Me.FolderView.TabIndex = 3
        '
        'Images
        '
        Me.Images.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Images.Folder = Nothing
        Me.Images.Location = New System.Drawing.Point(0, 0)
        Me.Images.Name = "Images"
        Me.Images.Size = New System.Drawing.Size(788, 372)
        Me.Images.TabIndex = 4
        Me.Images.ThumbnailSize = 64
        Me.Images.View = System.Windows.Forms.View.Details
        '
        'MainSplitter
        '
        Me.MainSplitter.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitter.Name = "MainSplitter"
        Me.MainSplitter.Size = New System.Drawing.Size(3, 372)
        Me.MainSplitter.TabIndex = 5
        Me.MainSplitter.TabStop = False
        '
        'ToolbarImgs
        '
        Me.ToolbarImgs.ImageSize = New System.Drawing.Size(16, 16)
        Me.ToolbarImgs.ImageStream = CType(resources.GetObject("ToolbarImgs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarImgs.TransparentColor = System.Drawing.Color.Transparent
        '
        'Editor
        '
        Me.Controls.Add(Me.MainSplitter)
        Me.Controls.Add(Me.Images)
        Me.Name = "Editor"
        Me.Size = New System.Drawing.Size(788, 372)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
