Namespace Windows.Forms
Partial Class ColorTrack
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose( _
    ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Tracker As TrackBar
    Public WithEvents Gradient As Windows.Forms.ColorGradient
    Friend WithEvents Padder As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Tracker = New TrackBar
        Me.Padder = New System.Windows.Forms.Panel
        Me.Gradient = New Windows.Forms.ColorGradient
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.Tracker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Padder.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tracker
        '
        Me.Tracker.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.Tracker.AutoSize = False
        Me.Tracker.BackColor = System.Drawing.SystemColors.Control
        Me.Tracker.LargeChange = 25
        Me.Tracker.Location = New System.Drawing.Point(0, 0)
        Me.Tracker.Maximum = 1000
        Me.Tracker.Name = "Tracker"
        Me.Tracker.Size = New System.Drawing.Size(308, 20)
        Me.Tracker.SmallChange = 4
        Me.Tracker.TabIndex = 3
        Me.Tracker.TickFrequency = 0
        '
        'Padder
        '
        Me.Padder.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.Padder.BackColor = System.Drawing.SystemColors.Control
        Me.Padder.Controls.Add(Me.Gradient)
        Me.Padder.DockPadding.Left = 8
        Me.Padder.DockPadding.Right = 8
        Me.Padder.Location = New System.Drawing.Point(0, 16)
        Me.Padder.Name = "Padder"
        Me.Padder.Size = New System.Drawing.Size(308, 128)
        Me.Padder.TabIndex = 4
        '
        'Gradient
        '
        Me.Gradient.Blue = CType(0, Double)
        Me.Gradient.Brightness = 0.5
        Me.Gradient.ColorComponent = Windows.Forms.ColorGradient.eColorComponent.Hue
        Me.Gradient.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Gradient.Green = CType(0, Double)
        Me.Gradient.Hue = CType(0, Double)
        Me.Gradient.Location = New System.Drawing.Point(8, 0)
        Me.Gradient.Name = "Gradient"
        Me.Gradient.Red = CType(0, Double)
        Me.Gradient.Saturation = 1
        Me.Gradient.Size = New System.Drawing.Size(292, 128)
        Me.Gradient.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(6, 24)
        Me.Label1.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.Label2.Location = New System.Drawing.Point(302, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(6, 28)
        Me.Label2.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(308, 2)
        Me.Label3.TabIndex = 7
        '
        'ColorTrack
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Padder)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Tracker)
        Me.Name = "ColorTrack"
        Me.Size = New System.Drawing.Size(308, 24)
        CType(Me.Tracker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Padder.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
