Namespace Evvono.Windows.Forms
Partial Class FolderTreeView
    Inherits IFolderLinked

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ' REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    ' Elle peut être modifiée à l'aide du Concepteur Windows Form. 
    ' Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents Folders As System.Windows.Forms.TreeView
    Friend WithEvents FolderImgs As System.Windows.Forms.ImageList

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FolderTreeView))
        Me.Folders = New System.Windows.Forms.TreeView
        Me.FolderImgs = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'Folders
        '
        Me.Folders.AllowDrop = True
        Me.Folders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Folders.HideSelection = False
        Me.Folders.ImageList = Me.FolderImgs
        Me.Folders.LabelEdit = True
        Me.Folders.Location = New System.Drawing.Point(0, 0)
        Me.Folders.Name = "Folders"
        Me.Folders.SelectedImageIndex = 1
        Me.Folders.Size = New System.Drawing.Size(304, 340)
        Me.Folders.TabIndex = 0
        '
        'FolderImgs
        '
        Me.FolderImgs.ImageSize = New System.Drawing.Size(16, 16)
        Me.FolderImgs.ImageStream = CType(resources.GetObject("FolderImgs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.FolderImgs.TransparentColor = System.Drawing.Color.Transparent
        '
        'FolderTreeView
        '
        Me.Controls.Add(Me.Folders)
        Me.Name = "FolderTreeView"
        Me.Size = New System.Drawing.Size(304, 340)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
