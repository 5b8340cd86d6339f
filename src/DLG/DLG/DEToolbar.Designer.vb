Namespace DLG
    Partial Class DEToolbar
        Inherits System.Windows.Forms.Panel

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents ImgList As System.Windows.Forms.ImageList
        Friend WithEvents imlTb As System.Windows.Forms.ImageList
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DEToolbar))
            Me.ImgList = New System.Windows.Forms.ImageList(Me.components)
            Me.imlTb = New System.Windows.Forms.ImageList(Me.components)
            '
            'ImgList
            '
            Me.ImgList.ImageSize = New System.Drawing.Size(15, 14)
            Me.ImgList.ImageStream = CType(resources.GetObject("ImgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImgList.TransparentColor = System.Drawing.Color.Transparent
            '
            'imlTb
            '
            Me.imlTb.ImageSize = New System.Drawing.Size(16, 16)
            Me.imlTb.ImageStream = CType(resources.GetObject("imlTb.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imlTb.TransparentColor = System.Drawing.Color.Transparent
            '
            'DEToolbar
            '
            Me.DockPadding.All = 4
            Me.Enabled = False
            Me.Size = New System.Drawing.Size(120, 540)

        End Sub

    End Class
End Namespace
