Namespace Drawing.Design
    Partial Class UIColorEditorUI
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents BlueValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents GreenValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents RedValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents LblR As System.Windows.Forms.Label
        Friend WithEvents CTBlue As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents CTGreen As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents CTRed As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents ColorTab As System.Windows.Forms.TabControl
        Friend WithEvents RGB As System.Windows.Forms.TabPage
        Friend WithEvents HSB As System.Windows.Forms.TabPage
        Friend WithEvents CTBright As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents CTSat As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents CTHue As Evvono.Windows.Forms.ColorTrack
        Friend WithEvents HTMLValue As Evvono.Windows.Forms.HexTextBox
        Friend WithEvents ColorSample As System.Windows.Forms.Label
        Friend WithEvents BrightValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents SatValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents HueValue As Evvono.Windows.Forms.NumericTextBox
        Friend WithEvents NONE As System.Windows.Forms.TabPage
        Friend WithEvents SYSCOLOR As System.Windows.Forms.TabPage
        Friend WithEvents SystemTypes As System.Windows.Forms.ListBox

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.ColorTab = New System.Windows.Forms.TabControl()
            Me.RGB = New System.Windows.Forms.TabPage()
            Me.BlueValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.GreenValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.RedValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.LblR = New System.Windows.Forms.Label()
            Me.CTBlue = New Evvono.Windows.Forms.ColorTrack()
            Me.CTGreen = New Evvono.Windows.Forms.ColorTrack()
            Me.CTRed = New Evvono.Windows.Forms.ColorTrack()
            Me.HSB = New System.Windows.Forms.TabPage()
            Me.BrightValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.SatValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.HueValue = New Evvono.Windows.Forms.NumericTextBox()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label5 = New System.Windows.Forms.Label()
            Me.Label6 = New System.Windows.Forms.Label()
            Me.CTBright = New Evvono.Windows.Forms.ColorTrack()
            Me.CTSat = New Evvono.Windows.Forms.ColorTrack()
            Me.CTHue = New Evvono.Windows.Forms.ColorTrack()
            Me.NONE = New System.Windows.Forms.TabPage()
            Me.SYSCOLOR = New System.Windows.Forms.TabPage()
            Me.SystemTypes = New System.Windows.Forms.ListBox()
            Me.HTMLValue = New Evvono.Windows.Forms.HexTextBox()
            Me.ColorSample = New System.Windows.Forms.Label()
            Me.ColorTab.SuspendLayout()
            Me.RGB.SuspendLayout()
            Me.HSB.SuspendLayout()
            Me.SuspendLayout()
            '
            'ColorTab
            '
            Me.ColorTab.Controls.Add(Me.RGB)
            Me.ColorTab.Controls.Add(Me.HSB)
            Me.ColorTab.Controls.Add(Me.NONE)
            Me.ColorTab.Controls.Add(Me.SYSCOLOR)
            Me.ColorTab.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ColorTab.Location = New System.Drawing.Point(0, 0)
            Me.ColorTab.Name = "ColorTab"
            Me.ColorTab.SelectedIndex = 0
            Me.ColorTab.Size = New System.Drawing.Size(346, 156)
            Me.ColorTab.TabIndex = 0
            '
            'RGB
            '
            Me.RGB.Controls.Add(Me.BlueValue)
            Me.RGB.Controls.Add(Me.GreenValue)
            Me.RGB.Controls.Add(Me.RedValue)
            Me.RGB.Controls.Add(Me.Label2)
            Me.RGB.Controls.Add(Me.Label1)
            Me.RGB.Controls.Add(Me.LblR)
            Me.RGB.Controls.Add(Me.CTBlue)
            Me.RGB.Controls.Add(Me.CTGreen)
            Me.RGB.Controls.Add(Me.CTRed)
            Me.RGB.Location = New System.Drawing.Point(4, 22)
            Me.RGB.Name = "RGB"
            Me.RGB.Size = New System.Drawing.Size(338, 130)
            Me.RGB.TabIndex = 0
            Me.RGB.Text = "RGB"
            '
            'BlueValue
            '
            Me.BlueValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.BlueValue.Location = New System.Drawing.Point(288, 86)
            Me.BlueValue.MaxLength = 3
            Me.BlueValue.Name = "BlueValue"
            Me.BlueValue.Size = New System.Drawing.Size(32, 20)
            Me.BlueValue.TabIndex = 6
            Me.BlueValue.Text = "0"
            Me.BlueValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'GreenValue
            '
            Me.GreenValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.GreenValue.Location = New System.Drawing.Point(288, 54)
            Me.GreenValue.MaxLength = 3
            Me.GreenValue.Name = "GreenValue"
            Me.GreenValue.Size = New System.Drawing.Size(32, 20)
            Me.GreenValue.TabIndex = 4
            Me.GreenValue.Text = "0"
            Me.GreenValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'RedValue
            '
            Me.RedValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.RedValue.Location = New System.Drawing.Point(288, 22)
            Me.RedValue.MaxLength = 3
            Me.RedValue.Name = "RedValue"
            Me.RedValue.Size = New System.Drawing.Size(32, 20)
            Me.RedValue.TabIndex = 2
            Me.RedValue.Text = "0"
            Me.RedValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(72, 88)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(12, 16)
            Me.Label2.TabIndex = 6
            Me.Label2.Text = "B"
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(72, 56)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(13, 16)
            Me.Label1.TabIndex = 5
            Me.Label1.Text = "G"
            '
            'LblR
            '
            Me.LblR.AutoSize = True
            Me.LblR.Location = New System.Drawing.Point(72, 24)
            Me.LblR.Name = "LblR"
            Me.LblR.Size = New System.Drawing.Size(12, 16)
            Me.LblR.TabIndex = 4
            Me.LblR.Text = "R"
            '
            'CTBlue
            '
            Me.CTBlue.BackColor = System.Drawing.SystemColors.Control
            Me.CTBlue.Blue = 0.0R
            Me.CTBlue.Brightness = 0.5R
            Me.CTBlue.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.[Blue]
            Me.CTBlue.Green = 0.0R
            Me.CTBlue.Hue = 0.2R
            Me.CTBlue.Location = New System.Drawing.Point(80, 80)
            Me.CTBlue.Name = "CTBlue"
            Me.CTBlue.Red = 0.0R
            Me.CTBlue.Saturation = 1
            Me.CTBlue.Size = New System.Drawing.Size(208, 24)
            Me.CTBlue.TabIndex = 5
            Me.CTBlue.Value = 0.0R
            '
            'CTGreen
            '
            Me.CTGreen.BackColor = System.Drawing.SystemColors.Control
            Me.CTGreen.Blue = 0.0R
            Me.CTGreen.Brightness = 0.5R
            Me.CTGreen.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.Green
            Me.CTGreen.Green = 0.0R
            Me.CTGreen.Hue = 0.2R
            Me.CTGreen.Location = New System.Drawing.Point(80, 48)
            Me.CTGreen.Name = "CTGreen"
            Me.CTGreen.Red = 0.0R
            Me.CTGreen.Saturation = 1
            Me.CTGreen.Size = New System.Drawing.Size(208, 24)
            Me.CTGreen.TabIndex = 3
            Me.CTGreen.Value = 0.0R
            '
            'CTRed
            '
            Me.CTRed.BackColor = System.Drawing.SystemColors.Control
            Me.CTRed.Blue = 0.0R
            Me.CTRed.Brightness = 0.5R
            Me.CTRed.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.Red
            Me.CTRed.Green = 0.0R
            Me.CTRed.Hue = 0.2R
            Me.CTRed.Location = New System.Drawing.Point(80, 16)
            Me.CTRed.Name = "CTRed"
            Me.CTRed.Red = 0.0R
            Me.CTRed.Saturation = 1
            Me.CTRed.Size = New System.Drawing.Size(208, 24)
            Me.CTRed.TabIndex = 1
            Me.CTRed.Value = 0.0R
            '
            'HSB
            '
            Me.HSB.Controls.Add(Me.BrightValue)
            Me.HSB.Controls.Add(Me.SatValue)
            Me.HSB.Controls.Add(Me.HueValue)
            Me.HSB.Controls.Add(Me.Label4)
            Me.HSB.Controls.Add(Me.Label5)
            Me.HSB.Controls.Add(Me.Label6)
            Me.HSB.Controls.Add(Me.CTBright)
            Me.HSB.Controls.Add(Me.CTSat)
            Me.HSB.Controls.Add(Me.CTHue)
            Me.HSB.Location = New System.Drawing.Point(4, 22)
            Me.HSB.Name = "HSB"
            Me.HSB.Size = New System.Drawing.Size(338, 130)
            Me.HSB.TabIndex = 1
            Me.HSB.Text = "HSB"
            '
            'BrightValue
            '
            Me.BrightValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.BrightValue.Location = New System.Drawing.Point(288, 86)
            Me.BrightValue.MaxLength = 3
            Me.BrightValue.Name = "BrightValue"
            Me.BrightValue.Size = New System.Drawing.Size(32, 20)
            Me.BrightValue.TabIndex = 16
            Me.BrightValue.Text = "0"
            Me.BrightValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'SatValue
            '
            Me.SatValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.SatValue.Location = New System.Drawing.Point(288, 54)
            Me.SatValue.MaxLength = 3
            Me.SatValue.Name = "SatValue"
            Me.SatValue.Size = New System.Drawing.Size(32, 20)
            Me.SatValue.TabIndex = 13
            Me.SatValue.Text = "0"
            Me.SatValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'HueValue
            '
            Me.HueValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.HueValue.Location = New System.Drawing.Point(288, 22)
            Me.HueValue.MaxLength = 3
            Me.HueValue.Name = "HueValue"
            Me.HueValue.Size = New System.Drawing.Size(32, 20)
            Me.HueValue.TabIndex = 10
            Me.HueValue.Text = "0"
            Me.HueValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(72, 88)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(12, 16)
            Me.Label4.TabIndex = 17
            Me.Label4.Text = "B"
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(72, 56)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(12, 16)
            Me.Label5.TabIndex = 14
            Me.Label5.Text = "S"
            '
            'Label6
            '
            Me.Label6.AutoSize = True
            Me.Label6.Location = New System.Drawing.Point(72, 24)
            Me.Label6.Name = "Label6"
            Me.Label6.Size = New System.Drawing.Size(12, 16)
            Me.Label6.TabIndex = 12
            Me.Label6.Text = "H"
            '
            'CTBright
            '
            Me.CTBright.BackColor = System.Drawing.SystemColors.Control
            Me.CTBright.Blue = 0.0R
            Me.CTBright.Brightness = 0.0R
            Me.CTBright.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.Brightness
            Me.CTBright.Green = 0.0R
            Me.CTBright.Hue = 0.0R
            Me.CTBright.Location = New System.Drawing.Point(80, 80)
            Me.CTBright.Name = "CTBright"
            Me.CTBright.Red = 0.0R
            Me.CTBright.Saturation = 1
            Me.CTBright.Size = New System.Drawing.Size(208, 24)
            Me.CTBright.TabIndex = 15
            Me.CTBright.Value = 0.0R
            '
            'CTSat
            '
            Me.CTSat.BackColor = System.Drawing.SystemColors.Control
            Me.CTSat.Blue = 0.0R
            Me.CTSat.Brightness = 0.0R
            Me.CTSat.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.Saturation
            Me.CTSat.Green = 0.0R
            Me.CTSat.Hue = 0.0R
            Me.CTSat.Location = New System.Drawing.Point(80, 48)
            Me.CTSat.Name = "CTSat"
            Me.CTSat.Red = 0.0R
            Me.CTSat.Saturation = 0.0R
            Me.CTSat.Size = New System.Drawing.Size(208, 24)
            Me.CTSat.TabIndex = 11
            Me.CTSat.Value = 0.0R
            '
            'CTHue
            '
            Me.CTHue.BackColor = System.Drawing.SystemColors.Control
            Me.CTHue.Blue = 0.0R
            Me.CTHue.Brightness = 0.0R
            Me.CTHue.ColorComponent = Evvono.Windows.Forms.ColorGradient.eColorComponent.Hue
            Me.CTHue.Green = 0.0R
            Me.CTHue.Hue = 0.0R
            Me.CTHue.Location = New System.Drawing.Point(80, 16)
            Me.CTHue.Name = "CTHue"
            Me.CTHue.Red = 0.0R
            Me.CTHue.Saturation = 1
            Me.CTHue.Size = New System.Drawing.Size(208, 24)
            Me.CTHue.TabIndex = 9
            Me.CTHue.Value = 0.0R
            '
            'NONE
            '
            Me.NONE.Location = New System.Drawing.Point(4, 22)
            Me.NONE.Name = "NONE"
            Me.NONE.Size = New System.Drawing.Size(338, 130)
            Me.NONE.TabIndex = 3
            Me.NONE.Text = "None"
            '
            'SYSCOLOR
            '
            Me.SYSCOLOR.Controls.Add(Me.SystemTypes)
            Me.SYSCOLOR.Location = New System.Drawing.Point(4, 22)
            Me.SYSCOLOR.Name = "SYSCOLOR"
            Me.SYSCOLOR.Size = New System.Drawing.Size(338, 130)
            Me.SYSCOLOR.TabIndex = 4
            Me.SYSCOLOR.Text = "System"
            '
            'SystemTypes
            '
            Me.SystemTypes.Items.AddRange(New Object() {"Default", "Auto", "Transparent"})
            Me.SystemTypes.Location = New System.Drawing.Point(80, 16)
            Me.SystemTypes.Name = "SystemTypes"
            Me.SystemTypes.Size = New System.Drawing.Size(208, 56)
            Me.SystemTypes.TabIndex = 0
            '
            'HTMLValue
            '
            Me.HTMLValue.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.HTMLValue.Location = New System.Drawing.Point(16, 104)
            Me.HTMLValue.MaxLength = 6
            Me.HTMLValue.Name = "HTMLValue"
            Me.HTMLValue.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.HTMLValue.Size = New System.Drawing.Size(50, 20)
            Me.HTMLValue.TabIndex = 10
            Me.HTMLValue.Text = "000000"
            Me.HTMLValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'ColorSample
            '
            Me.ColorSample.BackColor = System.Drawing.Color.Black
            Me.ColorSample.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.ColorSample.Location = New System.Drawing.Point(16, 48)
            Me.ColorSample.Name = "ColorSample"
            Me.ColorSample.Size = New System.Drawing.Size(50, 48)
            Me.ColorSample.TabIndex = 11
            '
            'UIColorEditorUI
            '
            Me.Controls.Add(Me.HTMLValue)
            Me.Controls.Add(Me.ColorSample)
            Me.Controls.Add(Me.ColorTab)
            Me.Name = "UIColorEditorUI"
            Me.Size = New System.Drawing.Size(346, 156)
            Me.ColorTab.ResumeLayout(False)
            Me.RGB.ResumeLayout(False)
            Me.HSB.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
