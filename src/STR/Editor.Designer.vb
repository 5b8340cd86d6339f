Option Strict On
Option Explicit On 

Imports Evvono.Windows.Forms.MenuCommand
Imports Evvono.Windows.Forms
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Partial Public Class Editor
	Inherits Evvono.Interfaces.Editor

#Region " Windows Form Designer generated code "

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
	'It can be modified using the Windows Form Designer.  Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._MainTab = New System.Windows.Forms.TabControl()
		Me._TabPageByID = New System.Windows.Forms.TabPage()
		Me._DataGridByID = New Evvono.Windows.Forms.DataGrid()
		Me._SplitByID = New System.Windows.Forms.Splitter()
		Me._PnlByID = New System.Windows.Forms.Panel()
		Me._BtnRemoveID = New System.Windows.Forms.Button()
		Me._BtnAddID = New System.Windows.Forms.Button()
		Me._ListByID = New System.Windows.Forms.ListBox()
		Me._TabPageByLanguage = New System.Windows.Forms.TabPage()
		Me._DataGridByLanguage = New Evvono.Windows.Forms.DataGrid()
		Me._SplitByLanguage = New System.Windows.Forms.Splitter()
		Me._ListByLanguage = New System.Windows.Forms.ListBox()
		Me._TabPageLanguages = New System.Windows.Forms.TabPage()
		Me._BtnLanguageRemove = New System.Windows.Forms.Button()
		Me._TextLanguageName = New System.Windows.Forms.TextBox()
		Me._BtnLanguageRename = New System.Windows.Forms.Button()
		Me._BtnLanguageAdd = New System.Windows.Forms.Button()
		Me._ListLanguages = New System.Windows.Forms.ListBox()
		Me._MainTab.SuspendLayout()
		Me._TabPageByID.SuspendLayout()
		CType(Me._DataGridByID, System.ComponentModel.ISupportInitialize).BeginInit()
		Me._PnlByID.SuspendLayout()
		Me._TabPageByLanguage.SuspendLayout()
		CType(Me._DataGridByLanguage, System.ComponentModel.ISupportInitialize).BeginInit()
		Me._TabPageLanguages.SuspendLayout()
		Me.SuspendLayout()
		'
		'_MainTab
		'
		Me._MainTab.Controls.Add(Me._TabPageByID)
		Me._MainTab.Controls.Add(Me._TabPageByLanguage)
		Me._MainTab.Controls.Add(Me._TabPageLanguages)
		Me._MainTab.Dock = System.Windows.Forms.DockStyle.Fill
		Me._MainTab.Location = New System.Drawing.Point(5, 5)
		Me._MainTab.Name = "_MainTab"
		Me._MainTab.SelectedIndex = 0
		Me._MainTab.Size = New System.Drawing.Size(522, 345)
		Me._MainTab.TabIndex = 0
		'
		'_TabPageByID
		'
		Me._TabPageByID.Controls.Add(Me._DataGridByID)
		Me._TabPageByID.Controls.Add(Me._SplitByID)
		Me._TabPageByID.Controls.Add(Me._PnlByID)
		Me._TabPageByID.DockPadding.All = 5
		Me._TabPageByID.Location = New System.Drawing.Point(4, 22)
		Me._TabPageByID.Name = "_TabPageByID"
		Me._TabPageByID.Size = New System.Drawing.Size(514, 319)
		Me._TabPageByID.TabIndex = 0
		Me._TabPageByID.Text = "By ID"
		'
		'_DataGridByID
		'
		Me._DataGridByID.CaptionVisible = False
		Me._DataGridByID.DataMember = ""
		Me._DataGridByID.Dock = System.Windows.Forms.DockStyle.Fill
		Me._DataGridByID.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me._DataGridByID.Location = New System.Drawing.Point(79, 5)
		Me._DataGridByID.Name = "_DataGridByID"
		Me._DataGridByID.RaiseNavigationEvents = True
		Me._DataGridByID.RowHeadersVisible = False
		Me._DataGridByID.Size = New System.Drawing.Size(430, 309)
		Me._DataGridByID.TabIndex = 4
		'
		'_SplitByID
		'
		Me._SplitByID.Location = New System.Drawing.Point(76, 5)
		Me._SplitByID.Name = "_SplitByID"
		Me._SplitByID.Size = New System.Drawing.Size(3, 309)
		Me._SplitByID.TabIndex = 7
		Me._SplitByID.TabStop = False
		'
		'_PnlByID
		'
		Me._PnlByID.Controls.Add(Me._BtnRemoveID)
		Me._PnlByID.Controls.Add(Me._BtnAddID)
		Me._PnlByID.Controls.Add(Me._ListByID)
		Me._PnlByID.Dock = System.Windows.Forms.DockStyle.Left
		Me._PnlByID.Location = New System.Drawing.Point(5, 5)
		Me._PnlByID.Name = "_PnlByID"
		Me._PnlByID.Size = New System.Drawing.Size(71, 309)
		Me._PnlByID.TabIndex = 6
		'
		'_BtnRemoveID
		'
		Me._BtnRemoveID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._BtnRemoveID.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._BtnRemoveID.Location = New System.Drawing.Point(36, 285)
		Me._BtnRemoveID.Name = "_BtnRemoveID"
		Me._BtnRemoveID.Size = New System.Drawing.Size(34, 24)
		Me._BtnRemoveID.TabIndex = 6
		Me._BtnRemoveID.Text = "–"
		'
		'_BtnAddID
		'
		Me._BtnAddID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._BtnAddID.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._BtnAddID.Location = New System.Drawing.Point(0, 285)
		Me._BtnAddID.Name = "_BtnAddID"
		Me._BtnAddID.Size = New System.Drawing.Size(34, 24)
		Me._BtnAddID.TabIndex = 5
		Me._BtnAddID.Text = "+"
		'
		'_ListByID
		'
		Me._ListByID.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._ListByID.IntegralHeight = False
		Me._ListByID.Location = New System.Drawing.Point(0, 0)
		Me._ListByID.Name = "_ListByID"
		Me._ListByID.Size = New System.Drawing.Size(68, 281)
		Me._ListByID.TabIndex = 3
		'
		'_TabPageByLanguage
		'
		Me._TabPageByLanguage.Controls.Add(Me._DataGridByLanguage)
		Me._TabPageByLanguage.Controls.Add(Me._SplitByLanguage)
		Me._TabPageByLanguage.Controls.Add(Me._ListByLanguage)
		Me._TabPageByLanguage.DockPadding.All = 5
		Me._TabPageByLanguage.Location = New System.Drawing.Point(4, 22)
		Me._TabPageByLanguage.Name = "_TabPageByLanguage"
		Me._TabPageByLanguage.Size = New System.Drawing.Size(514, 319)
		Me._TabPageByLanguage.TabIndex = 1
		Me._TabPageByLanguage.Text = "By Language"
		'
		'_DataGridByLanguage
		'
		Me._DataGridByLanguage.CaptionVisible = False
		Me._DataGridByLanguage.DataMember = ""
		Me._DataGridByLanguage.Dock = System.Windows.Forms.DockStyle.Fill
		Me._DataGridByLanguage.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me._DataGridByLanguage.Location = New System.Drawing.Point(107, 5)
		Me._DataGridByLanguage.Name = "_DataGridByLanguage"
		Me._DataGridByLanguage.RaiseNavigationEvents = False
		Me._DataGridByLanguage.RowHeadersVisible = False
		Me._DataGridByLanguage.Size = New System.Drawing.Size(402, 309)
		Me._DataGridByLanguage.TabIndex = 10
		'
		'_SplitByLanguage
		'
		Me._SplitByLanguage.Location = New System.Drawing.Point(104, 5)
		Me._SplitByLanguage.Name = "_SplitByLanguage"
		Me._SplitByLanguage.Size = New System.Drawing.Size(3, 309)
		Me._SplitByLanguage.TabIndex = 9
		Me._SplitByLanguage.TabStop = False
		'
		'_ListByLanguage
		'
		Me._ListByLanguage.Dock = System.Windows.Forms.DockStyle.Left
		Me._ListByLanguage.IntegralHeight = False
		Me._ListByLanguage.Location = New System.Drawing.Point(5, 5)
		Me._ListByLanguage.Name = "_ListByLanguage"
		Me._ListByLanguage.Size = New System.Drawing.Size(99, 309)
		Me._ListByLanguage.Sorted = True
		Me._ListByLanguage.TabIndex = 4
		'
		'_TabPageLanguages
		'
		Me._TabPageLanguages.Controls.Add(Me._BtnLanguageRemove)
		Me._TabPageLanguages.Controls.Add(Me._TextLanguageName)
		Me._TabPageLanguages.Controls.Add(Me._BtnLanguageRename)
		Me._TabPageLanguages.Controls.Add(Me._BtnLanguageAdd)
		Me._TabPageLanguages.Controls.Add(Me._ListLanguages)
		Me._TabPageLanguages.DockPadding.All = 5
		Me._TabPageLanguages.Location = New System.Drawing.Point(4, 22)
		Me._TabPageLanguages.Name = "_TabPageLanguages"
		Me._TabPageLanguages.Size = New System.Drawing.Size(514, 319)
		Me._TabPageLanguages.TabIndex = 2
		Me._TabPageLanguages.Text = "Languages"
		'
		'_BtnLanguageRemove
		'
		Me._BtnLanguageRemove.Location = New System.Drawing.Point(124, 100)
		Me._BtnLanguageRemove.Name = "_BtnLanguageRemove"
		Me._BtnLanguageRemove.Size = New System.Drawing.Size(100, 24)
		Me._BtnLanguageRemove.TabIndex = 4
		Me._BtnLanguageRemove.Text = "&Remove"
		'
		'_TextLanguageName
		'
		Me._TextLanguageName.Location = New System.Drawing.Point(124, 40)
		Me._TextLanguageName.Name = "_TextLanguageName"
		Me._TextLanguageName.TabIndex = 3
		Me._TextLanguageName.Text = ""
		'
		'_BtnLanguageRename
		'
		Me._BtnLanguageRename.Location = New System.Drawing.Point(124, 68)
		Me._BtnLanguageRename.Name = "_BtnLanguageRename"
		Me._BtnLanguageRename.Size = New System.Drawing.Size(100, 24)
		Me._BtnLanguageRename.TabIndex = 2
		Me._BtnLanguageRename.Text = "Re&name"
		'
		'_BtnLanguageAdd
		'
		Me._BtnLanguageAdd.Location = New System.Drawing.Point(124, 8)
		Me._BtnLanguageAdd.Name = "_BtnLanguageAdd"
		Me._BtnLanguageAdd.Size = New System.Drawing.Size(100, 24)
		Me._BtnLanguageAdd.TabIndex = 1
		Me._BtnLanguageAdd.Text = "&Add"
		'
		'_ListLanguages
		'
		Me._ListLanguages.Dock = System.Windows.Forms.DockStyle.Left
		Me._ListLanguages.IntegralHeight = False
		Me._ListLanguages.Location = New System.Drawing.Point(5, 5)
		Me._ListLanguages.Name = "_ListLanguages"
		Me._ListLanguages.Size = New System.Drawing.Size(112, 309)
		Me._ListLanguages.Sorted = True
		Me._ListLanguages.TabIndex = 0
		'
		'Editor
		'
		Me.Controls.Add(Me._MainTab)
		Me.DockPadding.All = 5
		Me.Name = "Editor"
		Me.Size = New System.Drawing.Size(532, 355)
		Me._MainTab.ResumeLayout(False)
		Me._TabPageByID.ResumeLayout(False)
		CType(Me._DataGridByID, System.ComponentModel.ISupportInitialize).EndInit()
		Me._PnlByID.ResumeLayout(False)
		Me._TabPageByLanguage.ResumeLayout(False)
		CType(Me._DataGridByLanguage, System.ComponentModel.ISupportInitialize).EndInit()
		Me._TabPageLanguages.ResumeLayout(False)
		Me.ResumeLayout(False)

       End Sub

#End Region



	Friend WithEvents _MainTab As System.Windows.Forms.TabControl
       Friend WithEvents _TabPageByLanguage As System.Windows.Forms.TabPage
       Friend WithEvents _TabPageByID As System.Windows.Forms.TabPage
       Friend WithEvents _SplitByID As System.Windows.Forms.Splitter
	Friend WithEvents _DataGridByID As Evvono.Windows.Forms.DataGrid
	Friend WithEvents _ListByID As System.Windows.Forms.ListBox
	Friend WithEvents _PnlByID As System.Windows.Forms.Panel
	Friend WithEvents _BtnAddID As System.Windows.Forms.Button
	Friend WithEvents _BtnRemoveID As System.Windows.Forms.Button
	Friend WithEvents _TabPageLanguages As System.Windows.Forms.TabPage
	Friend WithEvents _ListLanguages As System.Windows.Forms.ListBox
	Friend WithEvents _BtnLanguageRemove As System.Windows.Forms.Button
	Friend WithEvents _TextLanguageName As System.Windows.Forms.TextBox
	Friend WithEvents _BtnLanguageRename As System.Windows.Forms.Button
	Friend WithEvents _BtnLanguageAdd As System.Windows.Forms.Button
	Friend WithEvents _ListByLanguage As System.Windows.Forms.ListBox
	Friend WithEvents _SplitByLanguage As System.Windows.Forms.Splitter
	Friend WithEvents _DataGridByLanguage As Evvono.Windows.Forms.DataGrid

End Class
