Namespace ComponentModel.Design

    Partial Friend Class DirectCollectionEditorForm
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Protected WithEvents BtnAdd As Button
        Friend WithEvents MembersList As ListBox
        Protected WithEvents Properties As PropertyGrid
        Protected WithEvents BtnRemove As Button
        Protected WithEvents BtnOk As Button
        Protected WithEvents BtnReorderDown As Button
        Protected WithEvents BtnReorderUp As Button
        Protected WithEvents BtnCancel As Button
        Protected WithEvents LblLine As Label
        Protected WithEvents LblMembers As Label
        Protected WithEvents LblProperties As Label

        Private Sub InitializeComponent()
            Properties = New PropertyGrid
            LblMembers = New Label
            BtnRemove = New Button
            BtnAdd = New Button
            BtnReorderDown = New Button
            BtnReorderUp = New Button
            LblProperties = New Label
            LblLine = New Label
            BtnCancel = New Button
            BtnOk = New Button
            MembersList = New ListBox
            SuspendLayout()
            '
            'Properties
            '
            Properties.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Properties.CommandsVisibleIfAvailable = True
            Properties.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Properties.HelpVisible = False
            Properties.LargeButtons = False
            Properties.LineColor = SystemColors.ScrollBar
            Properties.Location = New Point(246, 28)
            Properties.Name = "Properties"
            Properties.PropertySort = PropertySort.Alphabetical
            Properties.Size = New Size(216, 232)
            Properties.TabIndex = 7
            Properties.Text = "PropertyGrid1"
            Properties.ToolbarVisible = False
            Properties.ViewBackColor = SystemColors.Window
            Properties.ViewForeColor = SystemColors.WindowText
            '
            'LblMembers
            '
            LblMembers.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            LblMembers.Location = New Point(8, 9)
            LblMembers.Name = "LblMembers"
            LblMembers.Size = New Size(80, 16)
            LblMembers.TabIndex = 0
            LblMembers.Text = "&Members :"
            '
            'BtnRemove
            '
            BtnRemove.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            BtnRemove.Enabled = False
            BtnRemove.FlatStyle = FlatStyle.System
            BtnRemove.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnRemove.Location = New Point(106, 224)
            BtnRemove.Name = "BtnRemove"
            BtnRemove.Size = New Size(90, 27)
            BtnRemove.TabIndex = 3
            BtnRemove.Text = "&Remove"
            '
            'BtnAdd
            '
            BtnAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            BtnAdd.FlatStyle = FlatStyle.System
            BtnAdd.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnAdd.Location = New Point(10, 224)
            BtnAdd.Name = "BtnAdd"
            BtnAdd.Size = New Size(75, 27)
            BtnAdd.TabIndex = 2
            BtnAdd.Text = "&Add"
            '
            'BtnReorderDown
            '
            BtnReorderDown.Enabled = False
            BtnReorderDown.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnReorderDown.Location = New Point(202, 60)
            BtnReorderDown.Name = "BtnReorderDown"
            BtnReorderDown.Size = New Size(23, 27)
            BtnReorderDown.TabIndex = 5
            '
            'BtnReorderUp
            '
            BtnReorderUp.Enabled = False
            BtnReorderUp.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnReorderUp.Location = New Point(202, 28)
            BtnReorderUp.Name = "BtnReorderUp"
            BtnReorderUp.Size = New Size(23, 26)
            BtnReorderUp.TabIndex = 4
            '
            'LblProperties
            '
            LblProperties.AutoSize = True
            LblProperties.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            LblProperties.Location = New Point(247, 9)
            LblProperties.Name = "LblProperties"
            LblProperties.Size = New Size(68, 17)
            LblProperties.TabIndex = 6
            LblProperties.Text = "&Properties :"
            '
            'LblLine
            '
            LblLine.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            LblLine.BorderStyle = BorderStyle.Fixed3D
            LblLine.Location = New Point(10, 268)
            LblLine.Name = "LblLine"
            LblLine.Size = New Size(452, 2)
            LblLine.TabIndex = 8
            '
            'BtnCancel
            '
            BtnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            BtnCancel.DialogResult = DialogResult.Cancel
            BtnCancel.FlatStyle = FlatStyle.System
            BtnCancel.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnCancel.Location = New Point(387, 284)
            BtnCancel.Name = "BtnCancel"
            BtnCancel.Size = New Size(75, 26)
            BtnCancel.TabIndex = 10
            BtnCancel.Text = "&Cancel"
            '
            'BtnOk
            '
            BtnOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            BtnOk.DialogResult = DialogResult.OK
            BtnOk.FlatStyle = FlatStyle.System
            BtnOk.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            BtnOk.Location = New Point(307, 284)
            BtnOk.Name = "BtnOk"
            BtnOk.Size = New Size(75, 26)
            BtnOk.TabIndex = 9
            BtnOk.Text = "&Ok"
            '
            'MembersList
            '
            MembersList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            MembersList.BorderStyle = BorderStyle.FixedSingle
            MembersList.DrawMode = DrawMode.OwnerDrawFixed
            MembersList.Font = New Font("Arial", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            MembersList.IntegralHeight = False
            MembersList.ItemHeight = 15
            MembersList.Location = New Point(10, 26)
            MembersList.Name = "MembersList"
            MembersList.Size = New Size(186, 190)
            MembersList.TabIndex = 1
            '
            'DirectCollectionEditorForm
            '
            AcceptButton = BtnOk
            AutoScaleBaseSize = New Size(5, 13)
            CancelButton = BtnCancel
            ClientSize = New Size(472, 322)
            ControlBox = False
            Controls.Add(MembersList)
            Controls.Add(LblLine)
            Controls.Add(BtnCancel)
            Controls.Add(BtnOk)
            Controls.Add(Properties)
            Controls.Add(BtnRemove)
            Controls.Add(BtnAdd)
            Controls.Add(BtnReorderDown)
            Controls.Add(BtnReorderUp)
            Controls.Add(LblProperties)
            Controls.Add(LblMembers)
            MaximizeBox = False
            MinimizeBox = False
            MinimumSize = New Size(480, 330)
            Name = "DirectCollectionEditorForm"
            SizeGripStyle = SizeGripStyle.Show
            StartPosition = FormStartPosition.CenterParent
            Text = "Collection Editor"
            ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
