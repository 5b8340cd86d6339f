Namespace Evvono.Windows.Forms
    Partial Class ImageView
        Inherits System.Windows.Forms.UserControl

        'Overridden to dispose of any components we used.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents LargeImages As System.Windows.Forms.ImageList
        Friend WithEvents SmallImages As System.Windows.Forms.ImageList
        Friend WithEvents Images As System.Windows.Forms.ListView
        Friend WithEvents HeadID As System.Windows.Forms.ColumnHeader
        Friend WithEvents HeadType As System.Windows.Forms.ColumnHeader
        Friend WithEvents HeadColors As System.Windows.Forms.ColumnHeader
        Friend WithEvents HeadDimensions As System.Windows.Forms.ColumnHeader
        Friend WithEvents HeadCategory As System.Windows.Forms.ColumnHeader
        Friend WithEvents HeadFilename As System.Windows.Forms.ColumnHeader
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.LargeImages = New System.Windows.Forms.ImageList(Me.components)
            Me.SmallImages = New System.Windows.Forms.ImageList(Me.components)
            Me.Images = New System.Windows.Forms.ListView
            Me.HeadID = New System.Windows.Forms.ColumnHeader
            Me.HeadType = New System.Windows.Forms.ColumnHeader
            Me.HeadColors = New System.Windows.Forms.ColumnHeader
            Me.HeadDimensions = New System.Windows.Forms.ColumnHeader
            Me.HeadCategory = New System.Windows.Forms.ColumnHeader
            Me.HeadFilename = New System.Windows.Forms.ColumnHeader
            Me.SuspendLayout()
            '
            'LargeImages
            '
            Me.LargeImages.ImageSize = New System.Drawing.Size(64, 64)
            Me.LargeImages.TransparentColor = System.Drawing.Color.Transparent
            '
            'SmallImages
            '
            Me.SmallImages.ImageSize = New System.Drawing.Size(16, 16)
            Me.SmallImages.TransparentColor = System.Drawing.Color.Transparent
            '
            'Images
            '
            Me.Images.AllowColumnReorder = True
            Me.Images.AllowDrop = True
            Me.Images.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Images.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.HeadID, Me.HeadType, Me.HeadColors, Me.HeadDimensions, Me.HeadCategory, Me.HeadFilename})
            Me.Images.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Images.FullRowSelect = True
            Me.Images.LabelEdit = False
            Me.Images.LargeImageList = Me.LargeImages
            Me.Images.Location = New System.Drawing.Point(0, 0)
            Me.Images.Name = "Images"
            Me.Images.Size = New System.Drawing.Size(600, 320)
            Me.Images.SmallImageList = Me.SmallImages
            Me.Images.TabIndex = 4
            Me.Images.View = System.Windows.Forms.View.Details
            '
            'HeadID
            '
            Me.HeadID.Text = "ID"
            Me.HeadID.Width = 72
            '
            'HeadType
            '
            Me.HeadType.Text = "Image Type"
            Me.HeadType.Width = 75
            '
            'HeadColors
            '
            Me.HeadColors.Text = "Colors"
            Me.HeadColors.Width = 110
            '
            'HeadDimensions
            '
            Me.HeadDimensions.Text = "Dimensions"
            Me.HeadDimensions.Width = 80
            '
            'HeadCategory
            '
            Me.HeadCategory.Text = "Category (folder)"
            Me.HeadCategory.Width = 105
            '
            'HeadFilename
            '
            Me.HeadFilename.Text = "Filename"
            Me.HeadFilename.Width = 150
            '
            'ImageView
            '
            Me.AllowDrop = True
            Me.Controls.Add(Me.Images)
            Me.Name = "ImageView"
            Me.Size = New System.Drawing.Size(600, 320)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
