Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplacePermissionsWizard))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33, TreeNode34, TreeNode35, TreeNode36, TreeNode37})
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.PermissionsGrid = New System.Windows.Forms.DataGridView()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.ConfirmButton = New System.Windows.Forms.Button()
        Me.UndoButton = New System.Windows.Forms.Button()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.OptionsButton = New System.Windows.Forms.Button()
        Me.IncludeSubfoldersCheckBox = New System.Windows.Forms.CheckBox()
        Me.ApplyToAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SourceComboBox = New System.Windows.Forms.ComboBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderPanel = New System.Windows.Forms.Panel()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.ClearFolderButton = New System.Windows.Forms.Button()
        Me.AccountListView = New System.Windows.Forms.ListView()
        Me.AccountLabel = New System.Windows.Forms.Label()
        Me.AccountTextBox = New System.Windows.Forms.TextBox()
        Me.FolderLabel = New System.Windows.Forms.Label()
        Me.AccountsPanel = New System.Windows.Forms.Panel()
        Me.ApplyPermissionsButton = New System.Windows.Forms.Button()
        Me.ExitWizardButton = New System.Windows.Forms.Button()
        Me.ReplaceAllRadioButton = New System.Windows.Forms.RadioButton()
        Me.ReplaceSelectedRadioButton = New System.Windows.Forms.RadioButton()
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox()
        Me.PrincipalComboBox = New System.Windows.Forms.ComboBox()
        Me.PrincipalLabel = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.AllowRadioButton = New System.Windows.Forms.RadioButton()
        Me.DenyRadioButton = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.PermissionTree = New NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox(Me._components)
        Me.TargetPanel = New System.Windows.Forms.Panel()
        Me.TargetLabel = New System.Windows.Forms.Label()
        Me.SourceLabel = New System.Windows.Forms.Label()
        Me.SourceTextBox = New System.Windows.Forms.TextBox()
        Me.TargetTextBox = New System.Windows.Forms.TextBox()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.DescriptionTextBox = New System.Windows.Forms.RichTextBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.StepLabel = New System.Windows.Forms.Label()
        Me.AccountsGrid = New System.Windows.Forms.DataGridView()
        Me.RecurseCheckBox = New System.Windows.Forms.CheckBox()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.ReplaceHintLabel = New System.Windows.Forms.Label()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.ExecuteButton = New System.Windows.Forms.Button()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.ModeComboBox = New System.Windows.Forms.ComboBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.RunButton = New System.Windows.Forms.Button()
        Me.FilterTextBox = New System.Windows.Forms.TextBox()
        Me.lvwmultipleSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.StatusToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.lblreplace = New System.Windows.Forms.Label()
        Me.lblreplacewith = New System.Windows.Forms.Label()
        Me.AdvancedButton = New System.Windows.Forms.Button()
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox()
        Me.OptionsPanel.SuspendLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FolderPanel.SuspendLayout()
        Me.AccountsPanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TargetPanel.SuspendLayout()
        Me.ListPanel.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'cmdOK
        Me.SelectAllButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectAllButton.Location = New System.Drawing.Point(437, 425)
        Me.SelectAllButton.Name = "cmdOK"
        Me.SelectAllButton.Size = New System.Drawing.Size(73, 25)
        Me.SelectAllButton.TabIndex = 2
        Me.SelectAllButton.Text = "&Back"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        'cmdNext
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(516, 425)
        Me.CancelButton.Name = "cmdNext"
        Me.CancelButton.Size = New System.Drawing.Size(73, 25)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "&Next"
        Me.CancelButton.UseVisualStyleBackColor = True
        'cmdclose
        Me.NextButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NextButton.Location = New System.Drawing.Point(595, 425)
        Me.NextButton.Name = "cmdclose"
        Me.NextButton.Size = New System.Drawing.Size(73, 25)
        Me.NextButton.TabIndex = 4
        Me.NextButton.Text = "&Cancel"
        Me.NextButton.UseVisualStyleBackColor = True
        'TableLayoutPanel1
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 2
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1067.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(-5, 83)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonLayoutPanel.RowCount = 2
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(679, 10)
        Me.ButtonLayoutPanel.TabIndex = 6
        'lblBanner
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 29)
        Me.lblBanner.TabIndex = 8
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblDescription
        Me.StatusLabel.BackColor = System.Drawing.Color.White
        Me.StatusLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(19, 29)
        Me.StatusLabel.Name = "lblDescription"
        Me.StatusLabel.Size = New System.Drawing.Size(655, 45)
        Me.StatusLabel.TabIndex = 9
        Me.StatusLabel.Text = "Label1"
        'TableLayoutPanel2
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 2
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Location = New System.Drawing.Point(-2, 413)
        Me.MainLayoutPanel.Name = "TableLayoutPanel2"
        Me.MainLayoutPanel.RowCount = 2
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(681, 10)
        Me.MainLayoutPanel.TabIndex = 10
        'pnlFolders
        Me.OptionsPanel.Controls.Add(Me.PermissionsGrid)
        Me.OptionsPanel.Controls.Add(Me.HintLabel)
        Me.OptionsPanel.Controls.Add(Me.ConfirmButton)
        Me.OptionsPanel.Controls.Add(Me.UndoButton)
        Me.OptionsPanel.Controls.Add(Me.PreviewButton)
        Me.OptionsPanel.Controls.Add(Me.ValidateButton)
        Me.OptionsPanel.Controls.Add(Me.OptionsButton)
        Me.OptionsPanel.Controls.Add(Me.IncludeSubfoldersCheckBox)
        Me.OptionsPanel.Controls.Add(Me.ApplyToAllCheckBox)
        Me.OptionsPanel.Controls.Add(Me.Label2)
        Me.OptionsPanel.Controls.Add(Me.SourceComboBox)
        Me.OptionsPanel.Controls.Add(Me.BrowseButton)
        Me.OptionsPanel.Controls.Add(Me.AddServer)
        Me.OptionsPanel.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.OptionsPanel.Controls.Add(Me.txtFolderPath)
        Me.OptionsPanel.Controls.Add(Me.cmdAddFolder)
        Me.OptionsPanel.Controls.Add(Me.lvwFolders)
        Me.OptionsPanel.Controls.Add(Me.Label1)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 88)
        Me.OptionsPanel.Name = "pnlFolders"
        Me.OptionsPanel.Size = New System.Drawing.Size(674, 331)
        Me.OptionsPanel.TabIndex = 11
        'grdFolders
        Me.PermissionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PermissionsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.PermissionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PermissionsGrid.DefaultCellStyle = DataGridViewCellStyle7
        Me.PermissionsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.PermissionsGrid.Location = New System.Drawing.Point(14, 5)
        Me.PermissionsGrid.Name = "grdFolders"
        Me.PermissionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PermissionsGrid.Size = New System.Drawing.Size(648, 264)
        Me.PermissionsGrid.TabIndex = 195
        'lblExample
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(11, 47)
        Me.HintLabel.Name = "lblExample"
        Me.HintLabel.Size = New System.Drawing.Size(124, 13)
        Me.HintLabel.TabIndex = 194
        Me.HintLabel.Text = "e.g., \\fileserver.example\Test folder"
        'cmdEditFolderLevels
        Me.ConfirmButton.Enabled = False
        Me.ConfirmButton.Location = New System.Drawing.Point(539, 275)
        Me.ConfirmButton.Name = "cmdEditFolderLevels"
        Me.ConfirmButton.Size = New System.Drawing.Size(123, 26)
        Me.ConfirmButton.TabIndex = 193
        Me.ConfirmButton.Text = "Set Subfolder &Levels"
        Me.ConfirmButton.UseVisualStyleBackColor = True
        'btnSearchPattern
        Me.UndoButton.Enabled = False
        Me.UndoButton.Location = New System.Drawing.Point(413, 275)
        Me.UndoButton.Name = "btnSearchPattern"
        Me.UndoButton.Size = New System.Drawing.Size(123, 26)
        Me.UndoButton.TabIndex = 192
        Me.UndoButton.Text = "Set Search &Pattern"
        Me.UndoButton.UseVisualStyleBackColor = True
        'Button6
        Me.PreviewButton.AutoSize = True
        Me.PreviewButton.BackColor = System.Drawing.SystemColors.Control
        Me.PreviewButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PreviewButton.FlatAppearance.BorderSize = 0
        Me.PreviewButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.PreviewButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PreviewButton.Image = CType(resources.GetObject("Button6.Image"), System.Drawing.Image)
        Me.PreviewButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PreviewButton.Location = New System.Drawing.Point(640, 111)
        Me.PreviewButton.Name = "Button6"
        Me.PreviewButton.Size = New System.Drawing.Size(22, 22)
        Me.PreviewButton.TabIndex = 191
        Me.PreviewButton.UseVisualStyleBackColor = False
        Me.PreviewButton.Visible = False
        'Button5
        Me.ValidateButton.AutoSize = True
        Me.ValidateButton.BackColor = System.Drawing.SystemColors.Control
        Me.ValidateButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ValidateButton.FlatAppearance.BorderSize = 0
        Me.ValidateButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ValidateButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ValidateButton.Image = CType(resources.GetObject("Button5.Image"), System.Drawing.Image)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ValidateButton.Location = New System.Drawing.Point(434, 45)
        Me.ValidateButton.Name = "Button5"
        Me.ValidateButton.Size = New System.Drawing.Size(22, 22)
        Me.ValidateButton.TabIndex = 190
        Me.ValidateButton.UseVisualStyleBackColor = False
        Me.ValidateButton.Visible = False
        'Button4
        Me.OptionsButton.AutoSize = True
        Me.OptionsButton.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OptionsButton.FlatAppearance.BorderSize = 0
        Me.OptionsButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.OptionsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OptionsButton.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
        Me.OptionsButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OptionsButton.Location = New System.Drawing.Point(462, 47)
        Me.OptionsButton.Name = "Button4"
        Me.OptionsButton.Size = New System.Drawing.Size(22, 22)
        Me.OptionsButton.TabIndex = 186
        Me.OptionsButton.UseVisualStyleBackColor = False
        Me.OptionsButton.Visible = False
        'chkFiles
        Me.IncludeSubfoldersCheckBox.AutoSize = True
        Me.IncludeSubfoldersCheckBox.Location = New System.Drawing.Point(14, 297)
        Me.IncludeSubfoldersCheckBox.Name = "chkFiles"
        Me.IncludeSubfoldersCheckBox.Size = New System.Drawing.Size(184, 17)
        Me.IncludeSubfoldersCheckBox.TabIndex = 189
        Me.IncludeSubfoldersCheckBox.Text = "Include &files present inside folders"
        Me.IncludeSubfoldersCheckBox.UseVisualStyleBackColor = True
        'chkApplysubdirs
        Me.ApplyToAllCheckBox.AutoSize = True
        Me.ApplyToAllCheckBox.Location = New System.Drawing.Point(14, 274)
        Me.ApplyToAllCheckBox.Name = "chkApplysubdirs"
        Me.ApplyToAllCheckBox.Size = New System.Drawing.Size(118, 17)
        Me.ApplyToAllCheckBox.TabIndex = 188
        Me.ApplyToAllCheckBox.Text = "Apply to &sub-folders"
        Me.ApplyToAllCheckBox.UseVisualStyleBackColor = True
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(43, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 187
        Me.Label2.Text = "Scan Profile (Shares):"
        Me.Label2.Visible = False
        'cboSavedShareProfiles
        Me.SourceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceComboBox.FormattingEnabled = True
        Me.SourceComboBox.Location = New System.Drawing.Point(147, 47)
        Me.SourceComboBox.Name = "cboSavedShareProfiles"
        Me.SourceComboBox.Size = New System.Drawing.Size(281, 21)
        Me.SourceComboBox.TabIndex = 181
        Me.SourceComboBox.Visible = False
        'cmdRemove
        Me.BrowseButton.Location = New System.Drawing.Point(571, 154)
        Me.BrowseButton.Name = "cmdRemove"
        Me.BrowseButton.Size = New System.Drawing.Size(64, 23)
        Me.BrowseButton.TabIndex = 185
        Me.BrowseButton.Text = "Re&move"
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        'AddServer
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(524, 21)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(132, 25)
        Me.AddServer.TabIndex = 182
        Me.AddServer.Text = "Browse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        'cmdImportFolderUNCPathFromFile
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(571, 110)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 183
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        Me.cmdImportFolderUNCPathFromFile.Visible = False
        'txtFolderPath
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(14, 23)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(438, 21)
        Me.txtFolderPath.TabIndex = 179
        'cmdAddFolder
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.ControlLight
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(458, 22)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 180
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        'lvwFolders
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.FullRowSelect = True
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.Location = New System.Drawing.Point(23, 67)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(543, 199)
        Me.lvwFolders.TabIndex = 184
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        Me.lvwFolders.View = System.Windows.Forms.View.Details
        Me.lvwFolders.Visible = False
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(11, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(143, 13)
        Me.Label1.TabIndex = 186
        Me.Label1.Text = "Shared folder/file UNC Path:"
        'pnlAccountSelection
        Me.FolderPanel.Controls.Add(Me.ResetButton)
        Me.FolderPanel.Controls.Add(Me.RemoveAccountButton)
        Me.FolderPanel.Controls.Add(Me.ClearFolderButton)
        Me.FolderPanel.Controls.Add(Me.AccountListView)
        Me.FolderPanel.Controls.Add(Me.AccountLabel)
        Me.FolderPanel.Controls.Add(Me.AccountTextBox)
        Me.FolderPanel.Controls.Add(Me.FolderLabel)
        Me.FolderPanel.Location = New System.Drawing.Point(0, 88)
        Me.FolderPanel.Name = "pnlAccountSelection"
        Me.FolderPanel.Size = New System.Drawing.Size(674, 331)
        Me.FolderPanel.TabIndex = 12
        'Button1
        Me.ResetButton.AutoSize = True
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.FlatAppearance.BorderSize = 0
        Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton.Location = New System.Drawing.Point(544, 8)
        Me.ResetButton.Name = "Button1"
        Me.ResetButton.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton.TabIndex = 174
        Me.ResetButton.UseVisualStyleBackColor = False
        'cmdAdUserAccounts
        Me.RemoveAccountButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.RemoveAccountButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveAccountButton.Location = New System.Drawing.Point(443, 7)
        Me.RemoveAccountButton.Name = "cmdAdUserAccounts"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(93, 23)
        Me.RemoveAccountButton.TabIndex = 4
        Me.RemoveAccountButton.Text = "A&dd to list"
        Me.RemoveAccountButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveAccountButton.UseVisualStyleBackColor = True
        'cmdRemoveAccounts
        Me.ClearFolderButton.Location = New System.Drawing.Point(576, 66)
        Me.ClearFolderButton.Name = "cmdRemoveAccounts"
        Me.ClearFolderButton.Size = New System.Drawing.Size(92, 23)
        Me.ClearFolderButton.TabIndex = 8
        Me.ClearFolderButton.Text = "Re&move"
        Me.ClearFolderButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ClearFolderButton.UseVisualStyleBackColor = True
        'lvwSelectedAccounts
        Me.AccountListView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountListView.FullRowSelect = True
        Me.AccountListView.HideSelection = False
        Me.AccountListView.Location = New System.Drawing.Point(19, 68)
        Me.AccountListView.Name = "lvwSelectedAccounts"
        Me.AccountListView.Size = New System.Drawing.Size(548, 255)
        Me.AccountListView.TabIndex = 7
        Me.AccountListView.UseCompatibleStateImageBehavior = False
        Me.AccountListView.View = System.Windows.Forms.View.Details
        'Label6
        Me.AccountLabel.AutoSize = True
        Me.AccountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountLabel.Location = New System.Drawing.Point(16, 44)
        Me.AccountLabel.Name = "Label6"
        Me.AccountLabel.Size = New System.Drawing.Size(50, 13)
        Me.AccountLabel.TabIndex = 7
        Me.AccountLabel.Text = "Account:"
        'txtSpecifyAccountName
        Me.AccountTextBox.Location = New System.Drawing.Point(98, 9)
        Me.AccountTextBox.Name = "txtSpecifyAccountName"
        Me.AccountTextBox.Size = New System.Drawing.Size(337, 20)
        Me.AccountTextBox.TabIndex = 3
        'Label3
        Me.FolderLabel.AutoSize = True
        Me.FolderLabel.Location = New System.Drawing.Point(16, 13)
        Me.FolderLabel.Name = "Label3"
        Me.FolderLabel.Size = New System.Drawing.Size(79, 13)
        Me.FolderLabel.TabIndex = 0
        Me.FolderLabel.Text = "Account name:"
        'pnlPermissions
        Me.AccountsPanel.Controls.Add(Me.ApplyPermissionsButton)
        Me.AccountsPanel.Controls.Add(Me.ExitWizardButton)
        Me.AccountsPanel.Controls.Add(Me.ReplaceAllRadioButton)
        Me.AccountsPanel.Controls.Add(Me.ReplaceSelectedRadioButton)
        Me.AccountsPanel.Controls.Add(Me.InheritCheckBox)
        Me.AccountsPanel.Controls.Add(Me.PrincipalComboBox)
        Me.AccountsPanel.Controls.Add(Me.PrincipalLabel)
        Me.AccountsPanel.Controls.Add(Me.GroupBox2)
        Me.AccountsPanel.Controls.Add(Me.GroupBox1)
        Me.AccountsPanel.Location = New System.Drawing.Point(0, 88)
        Me.AccountsPanel.Name = "pnlPermissions"
        Me.AccountsPanel.Size = New System.Drawing.Size(674, 332)
        Me.AccountsPanel.TabIndex = 182
        'btnNewinfo
        Me.ApplyPermissionsButton.AutoSize = True
        Me.ApplyPermissionsButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyPermissionsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyPermissionsButton.FlatAppearance.BorderSize = 0
        Me.ApplyPermissionsButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyPermissionsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyPermissionsButton.Image = CType(resources.GetObject("btnNewinfo.Image"), System.Drawing.Image)
        Me.ApplyPermissionsButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyPermissionsButton.Location = New System.Drawing.Point(285, 29)
        Me.ApplyPermissionsButton.Name = "btnNewinfo"
        Me.ApplyPermissionsButton.Size = New System.Drawing.Size(22, 23)
        Me.ApplyPermissionsButton.TabIndex = 189
        Me.ApplyPermissionsButton.UseVisualStyleBackColor = False
        'btnExistinfo
        Me.ExitWizardButton.AutoSize = True
        Me.ExitWizardButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExitWizardButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExitWizardButton.FlatAppearance.BorderSize = 0
        Me.ExitWizardButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExitWizardButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExitWizardButton.Image = CType(resources.GetObject("btnExistinfo.Image"), System.Drawing.Image)
        Me.ExitWizardButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExitWizardButton.Location = New System.Drawing.Point(410, 9)
        Me.ExitWizardButton.Name = "btnExistinfo"
        Me.ExitWizardButton.Size = New System.Drawing.Size(22, 23)
        Me.ExitWizardButton.TabIndex = 188
        Me.ExitWizardButton.UseVisualStyleBackColor = False
        'rdobtnnewpermissions
        Me.ReplaceAllRadioButton.AutoSize = True
        Me.ReplaceAllRadioButton.Location = New System.Drawing.Point(8, 31)
        Me.ReplaceAllRadioButton.Name = "rdobtnnewpermissions"
        Me.ReplaceAllRadioButton.Size = New System.Drawing.Size(275, 17)
        Me.ReplaceAllRadioButton.TabIndex = 6
        Me.ReplaceAllRadioButton.TabStop = True
        Me.ReplaceAllRadioButton.Text = "&Grant new permissions to the replacement account(s)"
        Me.ReplaceAllRadioButton.UseVisualStyleBackColor = True
        'rdobtnexistpermissions
        Me.ReplaceSelectedRadioButton.AutoSize = True
        Me.ReplaceSelectedRadioButton.Location = New System.Drawing.Point(8, 11)
        Me.ReplaceSelectedRadioButton.Name = "rdobtnexistpermissions"
        Me.ReplaceSelectedRadioButton.Size = New System.Drawing.Size(398, 17)
        Me.ReplaceSelectedRadioButton.TabIndex = 5
        Me.ReplaceSelectedRadioButton.TabStop = True
        Me.ReplaceSelectedRadioButton.Text = "Copy the &existing permissions of replace account to the replacement account(s)"
        Me.ReplaceSelectedRadioButton.UseVisualStyleBackColor = True
        'chkImmediateDir
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Location = New System.Drawing.Point(28, 306)
        Me.InheritCheckBox.Name = "chkImmediateDir"
        Me.InheritCheckBox.Size = New System.Drawing.Size(395, 17)
        Me.InheritCheckBox.TabIndex = 4
        Me.InheritCheckBox.Text = "A&pply these permissions to objects and/or containers within this container only." & _
    ""
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        'cmboxRightsOption
        Me.PrincipalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrincipalComboBox.FormattingEnabled = True
        Me.PrincipalComboBox.Items.AddRange(New Object() {"This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.PrincipalComboBox.Location = New System.Drawing.Point(90, 279)
        Me.PrincipalComboBox.Name = "cmboxRightsOption"
        Me.PrincipalComboBox.Size = New System.Drawing.Size(219, 21)
        Me.PrincipalComboBox.TabIndex = 3
        'Label10
        Me.PrincipalLabel.AutoSize = True
        Me.PrincipalLabel.Location = New System.Drawing.Point(25, 281)
        Me.PrincipalLabel.Name = "Label10"
        Me.PrincipalLabel.Size = New System.Drawing.Size(60, 13)
        Me.PrincipalLabel.TabIndex = 2
        Me.PrincipalLabel.Text = "Apply onto:"
        'GroupBox2
        Me.GroupBox2.Controls.Add(Me.AllowRadioButton)
        Me.GroupBox2.Controls.Add(Me.DenyRadioButton)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 223)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(643, 42)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Access Control Type:"
        'rdobtnDeny
        Me.AllowRadioButton.AutoSize = True
        Me.AllowRadioButton.Location = New System.Drawing.Point(128, 17)
        Me.AllowRadioButton.Name = "rdobtnDeny"
        Me.AllowRadioButton.Size = New System.Drawing.Size(50, 17)
        Me.AllowRadioButton.TabIndex = 1
        Me.AllowRadioButton.TabStop = True
        Me.AllowRadioButton.Text = "&Deny"
        Me.AllowRadioButton.UseVisualStyleBackColor = True
        'rdobtnAllow
        Me.DenyRadioButton.AutoSize = True
        Me.DenyRadioButton.Location = New System.Drawing.Point(38, 17)
        Me.DenyRadioButton.Name = "rdobtnAllow"
        Me.DenyRadioButton.Size = New System.Drawing.Size(50, 17)
        Me.DenyRadioButton.TabIndex = 0
        Me.DenyRadioButton.TabStop = True
        Me.DenyRadioButton.Text = "&Allow"
        Me.DenyRadioButton.UseVisualStyleBackColor = True
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.FolderTreeView)
        Me.GroupBox1.Controls.Add(Me.PermissionTree)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 51)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(646, 166)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Permissions"
        'trvPermissions
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(26, 197)
        Me.FolderTreeView.Name = "trvPermissions"
        TreeNode1.Name = "Node0"
        TreeNode1.Text = "Full Control"
        TreeNode2.Name = "Node2"
        TreeNode2.Text = "Modify"
        TreeNode3.Name = "Node3"
        TreeNode3.Text = "Read and Execute (List folder contents)"
        TreeNode4.Name = "Node7"
        TreeNode4.Text = "Read"
        TreeNode5.Name = "Node8"
        TreeNode5.Text = "Write"
        TreeNode6.Name = "Node11"
        TreeNode6.Text = "Traverse Folder/Execute File"
        TreeNode7.Name = "Node12"
        TreeNode7.Text = "List Folder/Read Data"
        TreeNode8.Name = "Node13"
        TreeNode8.Text = "Read Attributes"
        TreeNode9.Name = "Node14"
        TreeNode9.Text = "Read Extended Attributes"
        TreeNode10.Name = "Node15"
        TreeNode10.Text = "Create Files/Write Data"
        TreeNode11.Name = "Node16"
        TreeNode11.Text = "Create Folders/Append Data"
        TreeNode12.Name = "Node17"
        TreeNode12.Text = "Write Attributes"
        TreeNode13.Name = "Node18"
        TreeNode13.Text = "Write Extended Attributes"
        TreeNode14.Name = "Node19"
        TreeNode14.Text = "Delete Subfolders and Files"
        TreeNode15.Name = "Node20"
        TreeNode15.Text = "Delete"
        TreeNode16.Name = "Node21"
        TreeNode16.Text = "Read Permissions"
        TreeNode17.Name = "Node22"
        TreeNode17.Text = "Change Permissions"
        TreeNode18.Name = "Node23"
        TreeNode18.Text = "Take Ownership"
        TreeNode19.Name = "AdvPermNode"
        TreeNode19.Text = "Advanced Permissions"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode19})
        Me.FolderTreeView.Size = New System.Drawing.Size(28, 10)
        Me.FolderTreeView.TabIndex = 1
        Me.FolderTreeView.Visible = False
        'trvchkPermissions
        Me.PermissionTree.CheckBoxes = True
        Me.PermissionTree.Location = New System.Drawing.Point(8, 17)
        Me.PermissionTree.Name = "trvchkPermissions"
        TreeNode20.Name = "Node0"
        TreeNode20.Text = "Full Control"
        TreeNode21.Name = "Node1"
        TreeNode21.Text = "Modify"
        TreeNode22.Name = "Node2"
        TreeNode22.Text = "Read and Execute (List folder contents)"
        TreeNode23.Name = "Node3"
        TreeNode23.Text = "Read"
        TreeNode24.Name = "Node4"
        TreeNode24.Text = "Write"
        TreeNode25.Name = "Node6"
        TreeNode25.Text = "Traverse Folder/Execute File"
        TreeNode26.Name = "Node9"
        TreeNode26.Text = "List Folder/Read Data"
        TreeNode27.Name = "Node10"
        TreeNode27.Text = "Read Attributes"
        TreeNode28.Name = "Node11"
        TreeNode28.Text = "Read Extended Attributes"
        TreeNode29.Name = "Node12"
        TreeNode29.Text = "Create Files/Write Data"
        TreeNode30.Name = "Node13"
        TreeNode30.Text = "Create Folders/Append Data"
        TreeNode31.Name = "Node14"
        TreeNode31.Text = "Write Attributes"
        TreeNode32.Name = "Node15"
        TreeNode32.Text = "Write Extended Attributes"
        TreeNode33.Name = "Node16"
        TreeNode33.Text = "Delete Subfolders and Files"
        TreeNode34.Name = "Node17"
        TreeNode34.Text = "Delete"
        TreeNode35.Name = "Node18"
        TreeNode35.Text = "Read Permissions"
        TreeNode36.Name = "Node19"
        TreeNode36.Text = "Change Permissions"
        TreeNode37.Name = "Node20"
        TreeNode37.Text = "Take Ownership"
        TreeNode38.Name = "Node5"
        TreeNode38.Text = "Advanced Permissions"
        Me.PermissionTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode38})
        Me.PermissionTree.Size = New System.Drawing.Size(629, 143)
        Me.PermissionTree.TabIndex = 0
        'pnlReportName
        Me.TargetPanel.Controls.Add(Me.TargetLabel)
        Me.TargetPanel.Controls.Add(Me.SourceLabel)
        Me.TargetPanel.Controls.Add(Me.SourceTextBox)
        Me.TargetPanel.Controls.Add(Me.TargetTextBox)
        Me.TargetPanel.Location = New System.Drawing.Point(0, 88)
        Me.TargetPanel.Name = "pnlReportName"
        Me.TargetPanel.Size = New System.Drawing.Size(674, 332)
        Me.TargetPanel.TabIndex = 183
        'Label12
        Me.TargetLabel.AutoSize = True
        Me.TargetLabel.Location = New System.Drawing.Point(39, 67)
        Me.TargetLabel.Name = "Label12"
        Me.TargetLabel.Size = New System.Drawing.Size(110, 13)
        Me.TargetLabel.TabIndex = 3
        Me.TargetLabel.Text = "Template Description:"
        Me.TargetLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label11
        Me.SourceLabel.AutoSize = True
        Me.SourceLabel.Location = New System.Drawing.Point(39, 28)
        Me.SourceLabel.Name = "Label11"
        Me.SourceLabel.Size = New System.Drawing.Size(85, 13)
        Me.SourceLabel.TabIndex = 2
        Me.SourceLabel.Text = "Template Name:"
        Me.SourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtReportDecription
        Me.SourceTextBox.Location = New System.Drawing.Point(151, 64)
        Me.SourceTextBox.Name = "txtReportDecription"
        Me.SourceTextBox.Size = New System.Drawing.Size(371, 20)
        Me.SourceTextBox.TabIndex = 1
        'txtReportName
        Me.TargetTextBox.Location = New System.Drawing.Point(151, 25)
        Me.TargetTextBox.Name = "txtReportName"
        Me.TargetTextBox.Size = New System.Drawing.Size(241, 20)
        Me.TargetTextBox.TabIndex = 0
        'pnlShowReport
        Me.ListPanel.Controls.Add(Me.DescriptionTextBox)
        Me.ListPanel.Controls.Add(Me.DescriptionLabel)
        Me.ListPanel.Location = New System.Drawing.Point(0, 88)
        Me.ListPanel.Name = "pnlShowReport"
        Me.ListPanel.Size = New System.Drawing.Size(674, 332)
        Me.ListPanel.TabIndex = 184
        'SummaryRichTextBox
        Me.DescriptionTextBox.Location = New System.Drawing.Point(9, 24)
        Me.DescriptionTextBox.Name = "SummaryRichTextBox"
        Me.DescriptionTextBox.Size = New System.Drawing.Size(660, 299)
        Me.DescriptionTextBox.TabIndex = 1
        Me.DescriptionTextBox.Text = ""
        'Label13
        Me.DescriptionLabel.Location = New System.Drawing.Point(6, 8)
        Me.DescriptionLabel.Name = "Label13"
        Me.DescriptionLabel.Size = New System.Drawing.Size(118, 23)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Selection Summary:"
        'pnlAccountReplaceMultiple
        Me.SummaryPanel.Controls.Add(Me.StepLabel)
        Me.SummaryPanel.Controls.Add(Me.AccountsGrid)
        Me.SummaryPanel.Controls.Add(Me.RecurseCheckBox)
        Me.SummaryPanel.Controls.Add(Me.Frame11)
        Me.SummaryPanel.Controls.Add(Me.ReplaceHintLabel)
        Me.SummaryPanel.Controls.Add(Me.CountLabel)
        Me.SummaryPanel.Controls.Add(Me.RefreshButton)
        Me.SummaryPanel.Controls.Add(Me.SearchTextBox)
        Me.SummaryPanel.Controls.Add(Me.WarningLabel)
        Me.SummaryPanel.Controls.Add(Me.LoadButton)
        Me.SummaryPanel.Controls.Add(Me.SaveButton)
        Me.SummaryPanel.Controls.Add(Me.SummaryLabel)
        Me.SummaryPanel.Controls.Add(Me.ProgressLabel)
        Me.SummaryPanel.Controls.Add(Me.ResultLabel)
        Me.SummaryPanel.Controls.Add(Me.ExecuteButton)
        Me.SummaryPanel.Controls.Add(Me.StopButton)
        Me.SummaryPanel.Controls.Add(Me.ModeComboBox)
        Me.SummaryPanel.Controls.Add(Me.CloseButton)
        Me.SummaryPanel.Controls.Add(Me.RunButton)
        Me.SummaryPanel.Controls.Add(Me.FilterTextBox)
        Me.SummaryPanel.Controls.Add(Me.lvwmultipleSelectedAccounts)
        Me.SummaryPanel.Controls.Add(Me.Label18)
        Me.SummaryPanel.Location = New System.Drawing.Point(0, 88)
        Me.SummaryPanel.Name = "pnlAccountReplaceMultiple"
        Me.SummaryPanel.Size = New System.Drawing.Size(674, 331)
        Me.SummaryPanel.TabIndex = 185
        'lblExampleAccounts
        Me.StepLabel.AutoSize = True
        Me.StepLabel.Location = New System.Drawing.Point(223, 102)
        Me.StepLabel.Name = "lblExampleAccounts"
        Me.StepLabel.Size = New System.Drawing.Size(301, 52)
        Me.StepLabel.TabIndex = 199
        Me.StepLabel.Text = resources.GetString("lblExampleAccounts.Text")
        Me.StepLabel.Visible = False
        'grdmultipleSelectedAccounts
        Me.AccountsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AccountsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.AccountsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.AccountsGrid.DefaultCellStyle = DataGridViewCellStyle8
        Me.AccountsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.AccountsGrid.Location = New System.Drawing.Point(19, 93)
        Me.AccountsGrid.Name = "grdmultipleSelectedAccounts"
        Me.AccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AccountsGrid.Size = New System.Drawing.Size(652, 233)
        Me.AccountsGrid.TabIndex = 198
        'ChkReplaceAcc
        Me.RecurseCheckBox.AutoSize = True
        Me.RecurseCheckBox.Location = New System.Drawing.Point(48, 51)
        Me.RecurseCheckBox.Name = "ChkReplaceAcc"
        Me.RecurseCheckBox.Size = New System.Drawing.Size(325, 17)
        Me.RecurseCheckBox.TabIndex = 194
        Me.RecurseCheckBox.Text = "&Remove Source Account from the ACL after the copy operation"
        Me.RecurseCheckBox.UseVisualStyleBackColor = True
        'Frame11
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-2, 68)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(675, 8)
        Me.Frame11.TabIndex = 197
        Me.Frame11.TabStop = False
        'lblCopyPermTo
        Me.ReplaceHintLabel.AutoSize = True
        Me.ReplaceHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReplaceHintLabel.Location = New System.Drawing.Point(16, 77)
        Me.ReplaceHintLabel.Name = "lblCopyPermTo"
        Me.ReplaceHintLabel.Size = New System.Drawing.Size(128, 13)
        Me.ReplaceHintLabel.TabIndex = 196
        Me.ReplaceHintLabel.Text = "Copy Permissions To:"
        'lblCopyPermfrom
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountLabel.Location = New System.Drawing.Point(11, 5)
        Me.CountLabel.Name = "lblCopyPermfrom"
        Me.CountLabel.Size = New System.Drawing.Size(140, 13)
        Me.CountLabel.TabIndex = 195
        Me.CountLabel.Text = "Copy Permissions From:"
        'Button3
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(475, 21)
        Me.RefreshButton.Name = "Button3"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 191
        Me.RefreshButton.UseVisualStyleBackColor = False
        'TxtCopyFromAcc
        Me.SearchTextBox.Location = New System.Drawing.Point(127, 23)
        Me.SearchTextBox.Name = "TxtCopyFromAcc"
        Me.SearchTextBox.Size = New System.Drawing.Size(337, 20)
        Me.SearchTextBox.TabIndex = 193
        'Label4
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.Location = New System.Drawing.Point(45, 27)
        Me.WarningLabel.Name = "Label4"
        Me.WarningLabel.Size = New System.Drawing.Size(79, 13)
        Me.WarningLabel.TabIndex = 192
        Me.WarningLabel.Text = "Account name:"
        'Button2
        Me.LoadButton.AutoSize = True
        Me.LoadButton.BackColor = System.Drawing.SystemColors.Control
        Me.LoadButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LoadButton.FlatAppearance.BorderSize = 0
        Me.LoadButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.LoadButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoadButton.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.LoadButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LoadButton.Location = New System.Drawing.Point(474, 150)
        Me.LoadButton.Name = "Button2"
        Me.LoadButton.Size = New System.Drawing.Size(22, 22)
        Me.LoadButton.TabIndex = 183
        Me.LoadButton.UseVisualStyleBackColor = False
        Me.LoadButton.Visible = False
        'cmdUserAcctinfo
        Me.SaveButton.AutoSize = True
        Me.SaveButton.BackColor = System.Drawing.SystemColors.Control
        Me.SaveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveButton.FlatAppearance.BorderSize = 0
        Me.SaveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveButton.Image = CType(resources.GetObject("cmdUserAcctinfo.Image"), System.Drawing.Image)
        Me.SaveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SaveButton.Location = New System.Drawing.Point(500, 150)
        Me.SaveButton.Name = "cmdUserAcctinfo"
        Me.SaveButton.Size = New System.Drawing.Size(22, 22)
        Me.SaveButton.TabIndex = 182
        Me.SaveButton.UseVisualStyleBackColor = False
        Me.SaveButton.Visible = False
        'Label15
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.Location = New System.Drawing.Point(19, 141)
        Me.SummaryLabel.Name = "Label15"
        Me.SummaryLabel.Size = New System.Drawing.Size(149, 13)
        Me.SummaryLabel.TabIndex = 181
        Me.SummaryLabel.Text = "Accounts from domain/server:"
        Me.SummaryLabel.Visible = False
        'Label16
        Me.ProgressLabel.AutoSize = True
        Me.ProgressLabel.Location = New System.Drawing.Point(16, 96)
        Me.ProgressLabel.Name = "Label16"
        Me.ProgressLabel.Size = New System.Drawing.Size(79, 13)
        Me.ProgressLabel.TabIndex = 180
        Me.ProgressLabel.Text = "Account name:"
        Me.ProgressLabel.Visible = False
        'Label17
        Me.ResultLabel.AutoSize = True
        Me.ResultLabel.Location = New System.Drawing.Point(17, 154)
        Me.ResultLabel.Name = "Label17"
        Me.ResultLabel.Size = New System.Drawing.Size(218, 13)
        Me.ResultLabel.TabIndex = 179
        Me.ResultLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.ResultLabel.Visible = False
        'btnResetmultiple
        Me.ExecuteButton.Location = New System.Drawing.Point(576, 226)
        Me.ExecuteButton.Name = "btnResetmultiple"
        Me.ExecuteButton.Size = New System.Drawing.Size(92, 23)
        Me.ExecuteButton.TabIndex = 177
        Me.ExecuteButton.Text = "Re&set"
        Me.ExecuteButton.UseVisualStyleBackColor = True
        Me.ExecuteButton.Visible = False
        'btnBrowsemultiple
        Me.StopButton.Location = New System.Drawing.Point(529, 91)
        Me.StopButton.Name = "btnBrowsemultiple"
        Me.StopButton.Size = New System.Drawing.Size(133, 22)
        Me.StopButton.TabIndex = 173
        Me.StopButton.Text = "Browse and Select..."
        Me.StopButton.UseVisualStyleBackColor = True
        Me.StopButton.Visible = False
        'cboSavedUserProfilemultiple
        Me.ModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModeComboBox.FormattingEnabled = True
        Me.ModeComboBox.Location = New System.Drawing.Point(251, 150)
        Me.ModeComboBox.Name = "cboSavedUserProfilemultiple"
        Me.ModeComboBox.Size = New System.Drawing.Size(214, 21)
        Me.ModeComboBox.TabIndex = 174
        Me.ModeComboBox.Visible = False
        'btnRemovemultiple
        Me.CloseButton.Location = New System.Drawing.Point(576, 193)
        Me.CloseButton.Name = "btnRemovemultiple"
        Me.CloseButton.Size = New System.Drawing.Size(92, 23)
        Me.CloseButton.TabIndex = 176
        Me.CloseButton.Text = "Rem&ove"
        Me.CloseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CloseButton.UseVisualStyleBackColor = True
        Me.CloseButton.Visible = False
        'btnAddAccountmultiple
        Me.RunButton.Image = CType(resources.GetObject("btnAddAccountmultiple.Image"), System.Drawing.Image)
        Me.RunButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RunButton.Location = New System.Drawing.Point(463, 91)
        Me.RunButton.Name = "btnAddAccountmultiple"
        Me.RunButton.Size = New System.Drawing.Size(61, 23)
        Me.RunButton.TabIndex = 172
        Me.RunButton.Text = "A&dd"
        Me.RunButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RunButton.UseVisualStyleBackColor = True
        Me.RunButton.Visible = False
        'txtAccountmultiple
        Me.FilterTextBox.Location = New System.Drawing.Point(97, 93)
        Me.FilterTextBox.Name = "txtAccountmultiple"
        Me.FilterTextBox.Size = New System.Drawing.Size(359, 20)
        Me.FilterTextBox.TabIndex = 171
        Me.FilterTextBox.Visible = False
        'lvwmultipleSelectedAccounts
        Me.lvwmultipleSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwmultipleSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwmultipleSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwmultipleSelectedAccounts.HideSelection = False
        Me.lvwmultipleSelectedAccounts.LabelEdit = True
        Me.lvwmultipleSelectedAccounts.Location = New System.Drawing.Point(19, 193)
        Me.lvwmultipleSelectedAccounts.Name = "lvwmultipleSelectedAccounts"
        Me.lvwmultipleSelectedAccounts.Size = New System.Drawing.Size(548, 126)
        Me.lvwmultipleSelectedAccounts.TabIndex = 175
        Me.lvwmultipleSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwmultipleSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwmultipleSelectedAccounts.Visible = False
        'Label18
        Me.Label18.BackColor = System.Drawing.SystemColors.Control
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(16, 171)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(207, 15)
        Me.Label18.TabIndex = 178
        Me.Label18.Text = "Accounts:"
        Me.Label18.Visible = False
        'btnviewpermission
        Me.HelpButton.Location = New System.Drawing.Point(251, 427)
        Me.HelpButton.Name = "btnviewpermission"
        Me.HelpButton.Size = New System.Drawing.Size(140, 23)
        Me.HelpButton.TabIndex = 186
        Me.HelpButton.Text = "&Export Current Permissions"
        Me.HelpButton.UseVisualStyleBackColor = True
        'lblreplace
        Me.lblreplace.AutoSize = True
        Me.lblreplace.BackColor = System.Drawing.Color.White
        Me.lblreplace.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblreplace.Location = New System.Drawing.Point(239, 7)
        Me.lblreplace.Name = "lblreplace"
        Me.lblreplace.Size = New System.Drawing.Size(44, 13)
        Me.lblreplace.TabIndex = 190
        Me.lblreplace.Text = "Label4"
        Me.lblreplace.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'lblreplacewith
        Me.lblreplacewith.AutoSize = True
        Me.lblreplacewith.BackColor = System.Drawing.Color.White
        Me.lblreplacewith.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblreplacewith.Location = New System.Drawing.Point(20, 44)
        Me.lblreplacewith.Name = "lblreplacewith"
        Me.lblreplacewith.Size = New System.Drawing.Size(38, 13)
        Me.lblreplacewith.TabIndex = 191
        Me.lblreplacewith.Text = "Label4"
        Me.lblreplacewith.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblreplacewith.Visible = False
        'cmdviewselectedpermissions
        Me.AdvancedButton.AutoSize = True
        Me.AdvancedButton.BackColor = System.Drawing.SystemColors.Control
        Me.AdvancedButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AdvancedButton.FlatAppearance.BorderSize = 0
        Me.AdvancedButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AdvancedButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AdvancedButton.Image = CType(resources.GetObject("cmdviewselectedpermissions.Image"), System.Drawing.Image)
        Me.AdvancedButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AdvancedButton.Location = New System.Drawing.Point(396, 427)
        Me.AdvancedButton.Name = "cmdviewselectedpermissions"
        Me.AdvancedButton.Size = New System.Drawing.Size(22, 23)
        Me.AdvancedButton.TabIndex = 187
        Me.AdvancedButton.UseVisualStyleBackColor = False
        Me.AdvancedButton.Visible = False
        'PictureBox1
        Me.BannerPictureBox.BackColor = System.Drawing.Color.White
        Me.BannerPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.BannerPictureBox.Name = "PictureBox1"
        Me.BannerPictureBox.Size = New System.Drawing.Size(674, 82)
        Me.BannerPictureBox.TabIndex = 7
        Me.BannerPictureBox.TabStop = False
        'frmReplacePermissionsWizard
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.FolderPanel)
        Me.Controls.Add(Me.AccountsPanel)
        Me.Controls.Add(Me.lblreplacewith)
        Me.Controls.Add(Me.lblreplace)
        Me.Controls.Add(Me.AdvancedButton)
        Me.Controls.Add(Me.HelpButton)
        Me.Controls.Add(Me.ListPanel)
        Me.Controls.Add(Me.TargetPanel)
        Me.Controls.Add(Me.MainLayoutPanel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.BannerPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplacePermissionsWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Replace Permissions Wizard"
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FolderPanel.ResumeLayout(False)
        Me.FolderPanel.PerformLayout()
        Me.AccountsPanel.ResumeLayout(False)
        Me.AccountsPanel.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TargetPanel.ResumeLayout(False)
        Me.TargetPanel.PerformLayout()
        Me.ListPanel.ResumeLayout(False)
        Me.SummaryPanel.ResumeLayout(False)
        Me.SummaryPanel.PerformLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
