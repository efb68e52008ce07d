Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigurationSettings))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Database Settings")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("User Connection Profiles", 3, 3)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-mail Settings", 0, 0)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domain/Server Credentials")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Module Listing")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("General", 7, 7, New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5})
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.ButtonTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolTipHelper = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.trvSettings = New System.Windows.Forms.TreeView()
        Me.GroupPanel = New System.Windows.Forms.Panel()
        Me.PermissionsGrid = New System.Windows.Forms.DataGridView()
        Me.ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PermissionsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ApplyPermissionButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.RulePanel = New System.Windows.Forms.Panel()
        Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.AdvancedGroupBox = New System.Windows.Forms.GroupBox()
        Me.ReadOnlyRadio = New System.Windows.Forms.RadioButton()
        Me.FullControlRadio = New System.Windows.Forms.RadioButton()
        Me.PrincipalTextBox = New System.Windows.Forms.TextBox()
        Me.PrincipalComboBox = New System.Windows.Forms.ComboBox()
        Me.PrincipalLabel = New System.Windows.Forms.Label()
        Me.RightsLabel = New System.Windows.Forms.Label()
        Me.InheritRadio = New System.Windows.Forms.RadioButton()
        Me.NoInheritRadio = New System.Windows.Forms.RadioButton()
        Me.InheritanceLabel = New System.Windows.Forms.Label()
        Me.AccessPictureBox = New System.Windows.Forms.PictureBox()
        Me.OwnerTextBox = New System.Windows.Forms.TextBox()
        Me.OwnerLabel = New System.Windows.Forms.Label()
        Me.GroupLabel = New System.Windows.Forms.Label()
        Me.PermissionsPanel = New System.Windows.Forms.Panel()
        Me.ProfileActionButton = New System.Windows.Forms.Button()
        Me.AllowRadio = New System.Windows.Forms.RadioButton()
        Me.DenyRadio = New System.Windows.Forms.RadioButton()
        Me.ModulesPanel = New System.Windows.Forms.Panel()
        Me.ShowAllModulesRadio = New System.Windows.Forms.RadioButton()
        Me.LicensedOnlyModulesRadio = New System.Windows.Forms.RadioButton()
        Me.SettingsPanel = New System.Windows.Forms.Panel()
        Me.RulesGrid = New System.Windows.Forms.DataGridView()
        Me.ColumnOwner = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAccess = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnInherited = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnFlags = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SettingsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddRuleButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveRuleButton = New System.Windows.Forms.ToolStripButton()
        Me.EncryptionPanel = New System.Windows.Forms.Panel()
        Me.WorkstationsCheckBox = New System.Windows.Forms.CheckBox()
        Me.ServersCheckBox = New System.Windows.Forms.CheckBox()
        Me.DomainControllersCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.IncludeLastlogonCheckBox = New System.Windows.Forms.CheckBox()
        Me.LastlogonDaysInput = New System.Windows.Forms.NumericUpDown()
        Me.EncryptionLabel = New System.Windows.Forms.Label()
        Me.AuthenticationLabel = New System.Windows.Forms.Label()
        Me.EnableOptionRadio = New System.Windows.Forms.RadioButton()
        Me.DisableOptionRadio = New System.Windows.Forms.RadioButton()
        Me.MdbSettingsPanel = New System.Windows.Forms.Panel()
        Me.ModuleDisplayRadio = New System.Windows.Forms.RadioButton()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.RuleLabel = New System.Windows.Forms.Label()
        Me.ProfileDetailPanel = New System.Windows.Forms.Panel()
        Me.ProfileNameLabel = New System.Windows.Forms.Label()
        Me.ProfileNameTextBox = New System.Windows.Forms.TextBox()
        Me.ProfilePathLabel = New System.Windows.Forms.Label()
        Me.ProfilePathTextBox = New System.Windows.Forms.TextBox()
        Me.ProfileDescriptionLabel = New System.Windows.Forms.Label()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.PortLabel = New System.Windows.Forms.Label()
        Me.TreePanel = New System.Windows.Forms.Panel()
        Me.ProfileToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ProfileSaveButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveProfile = New System.Windows.Forms.ToolStripButton()
        Me.lstProfiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.OptionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.RuleToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.AppHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.StartupWizardCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainTableLayout.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.GroupPanel.SuspendLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PermissionsToolStrip.SuspendLayout()
        Me.RulePanel.SuspendLayout()
        Me.PermissionsGroupBox.SuspendLayout()
        Me.AdvancedGroupBox.SuspendLayout()
        CType(Me.AccessPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PermissionsPanel.SuspendLayout()
        Me.ModulesPanel.SuspendLayout()
        Me.SettingsPanel.SuspendLayout()
        CType(Me.RulesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SettingsToolStrip.SuspendLayout()
        Me.EncryptionPanel.SuspendLayout()
        CType(Me.LastlogonDaysInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MdbSettingsPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.ProfileDetailPanel.SuspendLayout()
        Me.TreePanel.SuspendLayout()
        Me.ProfileToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.MainTableLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainTableLayout.ColumnCount = 2
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.Controls.Add(Me.SaveButton, 0, 0)
        Me.MainTableLayout.Controls.Add(Me.CloseButton, 1, 0)
        Me.MainTableLayout.Location = New System.Drawing.Point(529, 404)
        Me.MainTableLayout.Name = "TableLayoutPanel1"
        Me.MainTableLayout.RowCount = 1
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(146, 32)
        Me.MainTableLayout.TabIndex = 0
        '
        'OK_Button
        '
        Me.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveButton.Location = New System.Drawing.Point(3, 4)
        Me.SaveButton.Name = "OK_Button"
        Me.SaveButton.Size = New System.Drawing.Size(67, 23)
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Text = "&OK"
        '
        'Cancel_Button
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(76, 4)
        Me.CloseButton.Name = "Cancel_Button"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "&Cancel"
        '
        'Panel1
        '
        Me.ContentPanel.BackColor = System.Drawing.Color.White
        Me.ContentPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.ContentPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ContentPanel.Controls.Add(Me.TitleLabel)
        Me.ContentPanel.Controls.Add(Me.DescriptionLabel)
        Me.ContentPanel.Controls.Add(Me.LogoPictureBox)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "Panel1"
        Me.ContentPanel.Size = New System.Drawing.Size(675, 87)
        Me.ContentPanel.TabIndex = 2
        '
        'lblheaderdescription
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Location = New System.Drawing.Point(42, 18)
        Me.TitleLabel.Name = "lblheaderdescription"
        Me.TitleLabel.Size = New System.Drawing.Size(592, 66)
        Me.TitleLabel.TabIndex = 2
        Me.TitleLabel.Text = "Label7"
        '
        'lblHeader
        '
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(39, 0)
        Me.DescriptionLabel.Name = "lblHeader"
        Me.DescriptionLabel.Size = New System.Drawing.Size(636, 18)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Label6"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureBox.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.LogoPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(39, 87)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'ImgConfigsettings
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImgConfigsettings.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "email")
        Me.IconImageList.Images.SetKeyName(1, "root2")
        Me.IconImageList.Images.SetKeyName(2, "user")
        Me.IconImageList.Images.SetKeyName(3, "msrating_106.png")
        Me.IconImageList.Images.SetKeyName(4, ENUMERATION_NODE)
        Me.IconImageList.Images.SetKeyName(5, CONNECTION_NODE)
        Me.IconImageList.Images.SetKeyName(6, "root1")
        Me.IconImageList.Images.SetKeyName(7, "root")
        Me.IconImageList.Images.SetKeyName(8, SQL_NODE)
        Me.IconImageList.Images.SetKeyName(9, "domainnode1")
        Me.IconImageList.Images.SetKeyName(10, "domainnode")
        Me.IconImageList.Images.SetKeyName(11, "modules (2).png")
        '
        'TableLayoutPanel2
        '
        Me.ButtonTableLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonTableLayout.ColumnCount = 1
        Me.ButtonTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonTableLayout.Location = New System.Drawing.Point(0, 87)
        Me.ButtonTableLayout.Name = "TableLayoutPanel2"
        Me.ButtonTableLayout.RowCount = 1
        Me.ButtonTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.Size = New System.Drawing.Size(675, 3)
        Me.ButtonTableLayout.TabIndex = 6
        '
        'ToolTip1
        '
        Me.ToolTipHelper.Active = False
        Me.ToolTipHelper.AutomaticDelay = 100
        Me.ToolTipHelper.BackColor = System.Drawing.Color.AliceBlue
        Me.ToolTipHelper.IsBalloon = True
        Me.ToolTipHelper.StripAmpersands = True
        Me.ToolTipHelper.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTipHelper.ToolTipTitle = "NTFS Security Management Suite Settings"
        '
        'SplitContainer1
        '
        Me.MainSplitContainer.IsSplitterFixed = True
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 90)
        Me.MainSplitContainer.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.trvSettings)
        '
        'SplitContainer1.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.GroupPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.RulePanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ModulesPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.SettingsPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.EncryptionPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.MdbSettingsPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.OptionsPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ProfileDetailPanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.TreePanel)
        Me.MainSplitContainer.Size = New System.Drawing.Size(675, 310)
        Me.MainSplitContainer.SplitterDistance = 223
        Me.MainSplitContainer.TabIndex = 9
        Me.MainSplitContainer.TabStop = False
        '
        'trvSettings
        '
        Me.trvSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvSettings.HideSelection = False
        Me.trvSettings.ImageIndex = 4
        Me.trvSettings.ImageList = Me.IconImageList
        Me.trvSettings.Indent = 20
        Me.trvSettings.ItemHeight = 20
        Me.trvSettings.Location = New System.Drawing.Point(0, 0)
        Me.trvSettings.Name = "trvSettings"
        TreeNode1.ImageKey = SQL_NODE
        TreeNode1.Name = SQL_NODE
        TreeNode1.SelectedImageKey = SQL_NODE
        TreeNode1.Tag = SQL_NODE
        TreeNode1.Text = "Database Settings"
        TreeNode2.ImageIndex = 3
        TreeNode2.Name = PROFILE_NODE
        TreeNode2.SelectedImageIndex = 3
        TreeNode2.Tag = PROFILE_NODE
        TreeNode2.Text = "User Connection Profiles"
        TreeNode3.ImageIndex = 0
        TreeNode3.Name = EMAIL_NODE
        TreeNode3.SelectedImageIndex = 0
        TreeNode3.Tag = EMAIL_NODE
        TreeNode3.Text = "E-mail Settings"
        TreeNode4.Name = CONNECTION_NODE
        TreeNode4.Tag = CONNECTION_NODE
        TreeNode4.Text = "Domain/Server Credentials"
        TreeNode5.ImageKey = "modules (2).png"
        TreeNode5.Name = "modules"
        TreeNode5.SelectedImageKey = "modules (2).png"
        TreeNode5.Tag = "Modules"
        TreeNode5.Text = "Module Listing"
        TreeNode6.ImageIndex = 7
        TreeNode6.Name = APP_NODE
        TreeNode6.SelectedImageIndex = 7
        TreeNode6.Tag = APP_NODE
        TreeNode6.Text = "General"
        Me.trvSettings.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode6})
        Me.trvSettings.SelectedImageIndex = 4
        Me.trvSettings.Size = New System.Drawing.Size(223, 310)
        Me.trvSettings.TabIndex = 0
        '
        'pnlForestSettings
        '
        Me.GroupPanel.Controls.Add(Me.PermissionsGrid)
        Me.GroupPanel.Controls.Add(Me.PermissionsToolStrip)
        Me.GroupPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupPanel.Location = New System.Drawing.Point(0, 0)
        Me.GroupPanel.Name = "pnlForestSettings"
        Me.GroupPanel.Size = New System.Drawing.Size(448, 310)
        Me.GroupPanel.TabIndex = 24
        '
        'dgForest
        '
        Me.PermissionsGrid.AllowUserToAddRows = False
        Me.PermissionsGrid.AllowUserToDeleteRows = False
        Me.PermissionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PermissionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PermissionsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.PermissionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PermissionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnName, Me.ColumnType, Me.ColumnPath, Me.ColumnSize})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PermissionsGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.PermissionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionsGrid.Location = New System.Drawing.Point(0, 25)
        Me.PermissionsGrid.MultiSelect = False
        Me.PermissionsGrid.Name = "dgForest"
        Me.PermissionsGrid.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PermissionsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.PermissionsGrid.RowHeadersVisible = False
        Me.PermissionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.PermissionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PermissionsGrid.Size = New System.Drawing.Size(448, 285)
        Me.PermissionsGrid.TabIndex = 121
        Me.PermissionsGrid.TabStop = False
        '
        'forestDCName
        '
        Me.ColumnName.HeaderText = "DC Name"
        Me.ColumnName.Name = "forestDCName"
        Me.ColumnName.ReadOnly = True
        '
        'forestUserName
        '
        Me.ColumnType.HeaderText = "User Name"
        Me.ColumnType.Name = "forestUserName"
        Me.ColumnType.ReadOnly = True
        '
        'forestPassword
        '
        Me.ColumnPath.HeaderText = "Password"
        Me.ColumnPath.Name = "forestPassword"
        Me.ColumnPath.ReadOnly = True
        Me.ColumnPath.Visible = False
        '
        'forestConnectionStatus
        '
        Me.ColumnSize.HeaderText = "Status"
        Me.ColumnSize.Name = "forestConnectionStatus"
        Me.ColumnSize.ReadOnly = True
        '
        'forestMGROptions
        '
        Me.PermissionsToolStrip.CanOverflow = False
        Me.PermissionsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PermissionsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.ToolStripSeparator6, Me.editForest, Me.ToolStripSeparator7, Me.DeleteForest, Me.ToolStripSeparator8, Me.ApplyPermissionButton, Me.ToolStripSeparator9, Me.RefreshButton})
        Me.PermissionsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.PermissionsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.PermissionsToolStrip.Name = "forestMGROptions"
        Me.PermissionsToolStrip.Size = New System.Drawing.Size(448, 25)
        Me.PermissionsToolStrip.TabIndex = 0
        Me.PermissionsToolStrip.TabStop = True
        Me.PermissionsToolStrip.Text = "ToolStrip1"
        '
        'newforest
        '
        Me.newforest.Image = CType(resources.GetObject("newforest.Image"), System.Drawing.Image)
        Me.newforest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newforest.Name = NEW_FOREST
        Me.newforest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newforest.Size = New System.Drawing.Size(49, 22)
        Me.newforest.Tag = NEW_CONNECTION
        Me.newforest.Text = "&Add"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'editForest
        '
        Me.editForest.Image = CType(resources.GetObject("editForest.Image"), System.Drawing.Image)
        Me.editForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editForest.Name = "editForest"
        Me.editForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editForest.Size = New System.Drawing.Size(47, 22)
        Me.editForest.Tag = EDIT_CONNECTION
        Me.editForest.Text = "&Edit"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteForest
        '
        Me.DeleteForest.Image = CType(resources.GetObject("DeleteForest.Image"), System.Drawing.Image)
        Me.DeleteForest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteForest.Name = "DeleteForest"
        Me.DeleteForest.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.DeleteForest.Size = New System.Drawing.Size(60, 22)
        Me.DeleteForest.Tag = DELETE_CONNECTION
        Me.DeleteForest.Text = "&Delete"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator8.Visible = False
        '
        'RefreshForest
        '
        Me.ApplyPermissionButton.Image = CType(resources.GetObject("RefreshForest.Image"), System.Drawing.Image)
        Me.ApplyPermissionButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ApplyPermissionButton.Name = "RefreshForest"
        Me.ApplyPermissionButton.Size = New System.Drawing.Size(66, 22)
        Me.ApplyPermissionButton.Tag = "refresh"
        Me.ApplyPermissionButton.Text = "Refresh"
        Me.ApplyPermissionButton.Visible = False
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        'ConnectForest
        '
        Me.RefreshButton.Image = CType(resources.GetObject("ConnectForest.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshButton.Name = "ConnectForest"
        Me.RefreshButton.Size = New System.Drawing.Size(72, 22)
        Me.RefreshButton.Tag = "Connect"
        Me.RefreshButton.Text = "Connect"
        '
        'pnlSQL
        '
        Me.RulePanel.Controls.Add(Me.PermissionsGroupBox)
        Me.RulePanel.Controls.Add(Me.PermissionsPanel)
        Me.RulePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RulePanel.Location = New System.Drawing.Point(0, 0)
        Me.RulePanel.Name = "pnlSQL"
        Me.RulePanel.Size = New System.Drawing.Size(448, 310)
        Me.RulePanel.TabIndex = 23
        '
        'GroupBox1
        '
        Me.PermissionsGroupBox.Controls.Add(Me.AdvancedGroupBox)
        Me.PermissionsGroupBox.Controls.Add(Me.PrincipalTextBox)
        Me.PermissionsGroupBox.Controls.Add(Me.PrincipalComboBox)
        Me.PermissionsGroupBox.Controls.Add(Me.PrincipalLabel)
        Me.PermissionsGroupBox.Controls.Add(Me.RightsLabel)
        Me.PermissionsGroupBox.Controls.Add(Me.InheritRadio)
        Me.PermissionsGroupBox.Controls.Add(Me.NoInheritRadio)
        Me.PermissionsGroupBox.Controls.Add(Me.InheritanceLabel)
        Me.PermissionsGroupBox.Controls.Add(Me.AccessPictureBox)
        Me.PermissionsGroupBox.Controls.Add(Me.OwnerTextBox)
        Me.PermissionsGroupBox.Controls.Add(Me.OwnerLabel)
        Me.PermissionsGroupBox.Controls.Add(Me.GroupLabel)
        Me.PermissionsGroupBox.Location = New System.Drawing.Point(40, 63)
        Me.PermissionsGroupBox.Name = "GroupBox1"
        Me.PermissionsGroupBox.Size = New System.Drawing.Size(386, 243)
        Me.PermissionsGroupBox.TabIndex = 49
        Me.PermissionsGroupBox.TabStop = False
        '
        'grpDatabaseOption
        '
        Me.AdvancedGroupBox.Controls.Add(Me.ReadOnlyRadio)
        Me.AdvancedGroupBox.Controls.Add(Me.FullControlRadio)
        Me.AdvancedGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AdvancedGroupBox.Location = New System.Drawing.Point(32, 53)
        Me.AdvancedGroupBox.Name = "grpDatabaseOption"
        Me.AdvancedGroupBox.Size = New System.Drawing.Size(346, 61)
        Me.AdvancedGroupBox.TabIndex = 61
        Me.AdvancedGroupBox.TabStop = False
        Me.AdvancedGroupBox.Text = "Database Option"
        '
        'OptMultipleDB
        '
        Me.ReadOnlyRadio.AutoSize = True
        Me.ReadOnlyRadio.Location = New System.Drawing.Point(14, 38)
        Me.ReadOnlyRadio.Name = "OptMultipleDB"
        Me.ReadOnlyRadio.Size = New System.Drawing.Size(313, 17)
        Me.ReadOnlyRadio.TabIndex = 1
        Me.ReadOnlyRadio.Text = "Use a separate database for each instance of the application"
        Me.ReadOnlyRadio.UseVisualStyleBackColor = True
        '
        'optSingleDB
        '
        Me.FullControlRadio.AutoSize = True
        Me.FullControlRadio.Checked = True
        Me.FullControlRadio.Location = New System.Drawing.Point(15, 18)
        Me.FullControlRadio.Name = "optSingleDB"
        Me.FullControlRadio.Size = New System.Drawing.Size(325, 17)
        Me.FullControlRadio.TabIndex = 0
        Me.FullControlRadio.TabStop = True
        Me.FullControlRadio.Text = "Use a single central database for all instances of the application"
        Me.FullControlRadio.UseVisualStyleBackColor = True
        '
        'txtSQLPassword
        '
        Me.PrincipalTextBox.Location = New System.Drawing.Point(184, 219)
        Me.PrincipalTextBox.Name = "txtSQLPassword"
        Me.PrincipalTextBox.Size = New System.Drawing.Size(194, 20)
        Me.PrincipalTextBox.TabIndex = 59
        Me.PrincipalTextBox.UseSystemPasswordChar = True
        '
        'cboSQLUserName
        '
        Me.PrincipalComboBox.FormattingEnabled = True
        Me.PrincipalComboBox.Location = New System.Drawing.Point(184, 190)
        Me.PrincipalComboBox.Name = "cboSQLUserName"
        Me.PrincipalComboBox.Size = New System.Drawing.Size(194, 21)
        Me.PrincipalComboBox.TabIndex = 58
        '
        'Label4
        '
        Me.PrincipalLabel.AutoSize = True
        Me.PrincipalLabel.Location = New System.Drawing.Point(122, 222)
        Me.PrincipalLabel.Name = "Label4"
        Me.PrincipalLabel.Size = New System.Drawing.Size(56, 13)
        Me.PrincipalLabel.TabIndex = 57
        Me.PrincipalLabel.Text = "Password:"
        Me.PrincipalLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.RightsLabel.AutoSize = True
        Me.RightsLabel.Location = New System.Drawing.Point(115, 193)
        Me.RightsLabel.Name = "Label3"
        Me.RightsLabel.Size = New System.Drawing.Size(63, 13)
        Me.RightsLabel.TabIndex = 56
        Me.RightsLabel.Text = "User Name:"
        Me.RightsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'optSqlAuth
        '
        Me.InheritRadio.AutoSize = True
        Me.InheritRadio.Location = New System.Drawing.Point(77, 166)
        Me.InheritRadio.Name = "optSqlAuth"
        Me.InheritRadio.Size = New System.Drawing.Size(151, 17)
        Me.InheritRadio.TabIndex = 55
        Me.InheritRadio.Text = "SQL Server Authentication"
        Me.InheritRadio.UseVisualStyleBackColor = True
        '
        'optWinAuth
        '
        Me.NoInheritRadio.AutoSize = True
        Me.NoInheritRadio.Location = New System.Drawing.Point(77, 142)
        Me.NoInheritRadio.Name = "optWinAuth"
        Me.NoInheritRadio.Size = New System.Drawing.Size(263, 17)
        Me.NoInheritRadio.TabIndex = 54
        Me.NoInheritRadio.Text = "Windows Authentication (Currently logged on user)"
        Me.NoInheritRadio.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.InheritanceLabel.AutoSize = True
        Me.InheritanceLabel.Location = New System.Drawing.Point(55, 125)
        Me.InheritanceLabel.Name = "Label2"
        Me.InheritanceLabel.Size = New System.Drawing.Size(108, 13)
        Me.InheritanceLabel.TabIndex = 53
        Me.InheritanceLabel.Text = "Authentication Mode:"
        '
        'PictureBox2
        '
        Me.AccessPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AccessPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AccessPictureBox.Location = New System.Drawing.Point(38, 120)
        Me.AccessPictureBox.Name = "PictureBox2"
        Me.AccessPictureBox.Size = New System.Drawing.Size(16, 21)
        Me.AccessPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AccessPictureBox.TabIndex = 52
        Me.AccessPictureBox.TabStop = False
        '
        'txtSQLSerName
        '
        Me.OwnerTextBox.Location = New System.Drawing.Point(99, 13)
        Me.OwnerTextBox.Name = "txtSQLSerName"
        Me.OwnerTextBox.Size = New System.Drawing.Size(279, 20)
        Me.OwnerTextBox.TabIndex = 50
        '
        'lblsqleg
        '
        Me.OwnerLabel.AutoSize = True
        Me.OwnerLabel.Location = New System.Drawing.Point(103, 36)
        Me.OwnerLabel.Name = "lblsqleg"
        Me.OwnerLabel.Size = New System.Drawing.Size(96, 13)
        Me.OwnerLabel.TabIndex = 49
        Me.OwnerLabel.Text = "e.g., MSSQLSRV1"
        '
        'lblSqlServer
        '
        Me.GroupLabel.AutoSize = True
        Me.GroupLabel.Location = New System.Drawing.Point(28, 16)
        Me.GroupLabel.Name = "lblSqlServer"
        Me.GroupLabel.Size = New System.Drawing.Size(65, 13)
        Me.GroupLabel.TabIndex = 48
        Me.GroupLabel.Text = "SQL Server:"
        Me.GroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.PermissionsPanel.Controls.Add(Me.ProfileActionButton)
        Me.PermissionsPanel.Controls.Add(Me.AllowRadio)
        Me.PermissionsPanel.Controls.Add(Me.DenyRadio)
        Me.PermissionsPanel.Location = New System.Drawing.Point(5, 5)
        Me.PermissionsPanel.Name = "Panel2"
        Me.PermissionsPanel.Size = New System.Drawing.Size(417, 55)
        Me.PermissionsPanel.TabIndex = 48
        '
        'btnScheduleInfo
        '
        Me.ProfileActionButton.AutoSize = True
        Me.ProfileActionButton.BackColor = System.Drawing.SystemColors.Control
        Me.ProfileActionButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProfileActionButton.FlatAppearance.BorderSize = 0
        Me.ProfileActionButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ProfileActionButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ProfileActionButton.Image = CType(resources.GetObject("btnScheduleInfo.Image"), System.Drawing.Image)
        Me.ProfileActionButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ProfileActionButton.Location = New System.Drawing.Point(112, 33)
        Me.ProfileActionButton.Name = "btnScheduleInfo"
        Me.ProfileActionButton.Size = New System.Drawing.Size(22, 22)
        Me.ProfileActionButton.TabIndex = 174
        Me.ProfileActionButton.UseVisualStyleBackColor = False
        '
        'optMDBDatabase
        '
        Me.AllowRadio.AutoSize = True
        Me.AllowRadio.Location = New System.Drawing.Point(7, 10)
        Me.AllowRadio.Name = "optMDBDatabase"
        Me.AllowRadio.Size = New System.Drawing.Size(104, 17)
        Me.AllowRadio.TabIndex = 13
        Me.AllowRadio.Text = "Use MS Access "
        Me.AllowRadio.UseVisualStyleBackColor = True
        '
        'optSQLDatabase
        '
        Me.DenyRadio.AutoSize = True
        Me.DenyRadio.Location = New System.Drawing.Point(7, 34)
        Me.DenyRadio.Name = "optSQLDatabase"
        Me.DenyRadio.Size = New System.Drawing.Size(102, 17)
        Me.DenyRadio.TabIndex = 14
        Me.DenyRadio.Text = "Use SQL Server"
        Me.DenyRadio.UseVisualStyleBackColor = True
        '
        'pnlModules
        '
        Me.ModulesPanel.Controls.Add(Me.ShowAllModulesRadio)
        Me.ModulesPanel.Controls.Add(Me.LicensedOnlyModulesRadio)
        Me.ModulesPanel.Location = New System.Drawing.Point(0, 0)
        Me.ModulesPanel.Name = "pnlModules"
        Me.ModulesPanel.Size = New System.Drawing.Size(467, 310)
        Me.ModulesPanel.TabIndex = 2
        '
        'rdoAllModules
        '
        Me.ShowAllModulesRadio.AutoSize = True
        Me.ShowAllModulesRadio.Location = New System.Drawing.Point(53, 31)
        Me.ShowAllModulesRadio.Name = "rdoAllModules"
        Me.ShowAllModulesRadio.Size = New System.Drawing.Size(107, 17)
        Me.ShowAllModulesRadio.TabIndex = 1
        Me.ShowAllModulesRadio.TabStop = True
        Me.ShowAllModulesRadio.Text = "Show all modules"
        Me.ShowAllModulesRadio.UseVisualStyleBackColor = True
        '
        'rdoLicensedModule
        '
        Me.LicensedOnlyModulesRadio.AutoSize = True
        Me.LicensedOnlyModulesRadio.Location = New System.Drawing.Point(53, 59)
        Me.LicensedOnlyModulesRadio.Name = "rdoLicensedModule"
        Me.LicensedOnlyModulesRadio.Size = New System.Drawing.Size(158, 17)
        Me.LicensedOnlyModulesRadio.TabIndex = 0
        Me.LicensedOnlyModulesRadio.TabStop = True
        Me.LicensedOnlyModulesRadio.Text = "Show licensed modules only"
        Me.LicensedOnlyModulesRadio.UseVisualStyleBackColor = True
        '
        'pnlConMGR
        '
        Me.SettingsPanel.Controls.Add(Me.RulesGrid)
        Me.SettingsPanel.Controls.Add(Me.SettingsToolStrip)
        Me.SettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me.SettingsPanel.Name = "pnlConMGR"
        Me.SettingsPanel.Size = New System.Drawing.Size(448, 310)
        Me.SettingsPanel.TabIndex = 2
        '
        'dgConnections
        '
        Me.RulesGrid.AllowUserToAddRows = False
        Me.RulesGrid.AllowUserToDeleteRows = False
        Me.RulesGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.RulesGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RulesGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.RulesGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.RulesGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnOwner, Me.ColumnAccess, Me.ColumnInherited, Me.ColumnFlags, Me.ColumnDate})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RulesGrid.DefaultCellStyle = DataGridViewCellStyle5
        Me.RulesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RulesGrid.Location = New System.Drawing.Point(0, 25)
        Me.RulesGrid.MultiSelect = False
        Me.RulesGrid.Name = "dgConnections"
        Me.RulesGrid.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RulesGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.RulesGrid.RowHeadersVisible = False
        Me.RulesGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.RulesGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.RulesGrid.Size = New System.Drawing.Size(448, 285)
        Me.RulesGrid.TabIndex = 121
        Me.RulesGrid.TabStop = False
        '
        'DomainName
        '
        Me.ColumnOwner.HeaderText = "Domain/Server name"
        Me.ColumnOwner.Name = "DomainName"
        Me.ColumnOwner.ReadOnly = True
        '
        'ForestName
        '
        Me.ColumnAccess.HeaderText = "Forest Name"
        Me.ColumnAccess.Name = "ForestName"
        Me.ColumnAccess.ReadOnly = True
        '
        'UserName
        '
        Me.ColumnInherited.HeaderText = "User Name"
        Me.ColumnInherited.Name = "UserName"
        Me.ColumnInherited.ReadOnly = True
        '
        'Password
        '
        Me.ColumnFlags.HeaderText = "Pass" & _
            "word"
        Me.ColumnFlags.Name = "Password"
        Me.ColumnFlags.ReadOnly = True
        Me.ColumnFlags.Visible = False
        '
        'ConnectionStatus
        '
        Me.ColumnDate.HeaderText = "Status"
        Me.ColumnDate.Name = "ConnectionStatus"
        Me.ColumnDate.ReadOnly = True
        '
        'ConMgrOptions
        '
        Me.SettingsToolStrip.AutoSize = False
        Me.SettingsToolStrip.CanOverflow = False
        Me.SettingsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.SettingsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.ToolStripSeparator2, Me.editconnection, Me.ToolStripSeparator3, Me.deleteconnection, Me.ToolStripSeparator4, Me.AddRuleButton, Me.ToolStripSeparator5, Me.ExportButton, Me.ToolStripSeparator10, Me.RemoveRuleButton})
        Me.SettingsToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.SettingsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.SettingsToolStrip.Name = "ConMgrOptions"
        Me.SettingsToolStrip.Size = New System.Drawing.Size(448, 25)
        Me.SettingsToolStrip.TabIndex = 0
        Me.SettingsToolStrip.TabStop = True
        Me.SettingsToolStrip.Text = "ToolStrip1"
        '
        'newconnection
        '
        Me.newconnection.Image = CType(resources.GetObject("newconnection.Image"), System.Drawing.Image)
        Me.newconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newconnection.Name = NEW_CONNECTION
        Me.newconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.newconnection.Size = New System.Drawing.Size(49, 22)
        Me.newconnection.Tag = NEW_CONNECTION
        Me.newconnection.Text = "&Add"
        Me.newconnection.ToolTipText = "Add"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'editconnection
        '
        Me.editconnection.Image = CType(resources.GetObject("editconnection.Image"), System.Drawing.Image)
        Me.editconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editconnection.Name = EDIT_CONNECTION
        Me.editconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.editconnection.Size = New System.Drawing.Size(47, 22)
        Me.editconnection.Tag = EDIT_CONNECTION
        Me.editconnection.Text = "&Edit"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'deleteconnection
        '
        Me.deleteconnection.Image = CType(resources.GetObject("deleteconnection.Image"), System.Drawing.Image)
        Me.deleteconnection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.deleteconnection.Name = DELETE_CONNECTION
        Me.deleteconnection.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.deleteconnection.Size = New System.Drawing.Size(60, 22)
        Me.deleteconnection.Tag = DELETE_CONNECTION
        Me.deleteconnection.Text = "&Delete"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'Connect
        '
        Me.AddRuleButton.Image = CType(resources.GetObject("Connect.Image"), System.Drawing.Image)
        Me.AddRuleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddRuleButton.Name = "Connect"
        Me.AddRuleButton.Size = New System.Drawing.Size(72, 22)
        Me.AddRuleButton.Tag = "Connect"
        Me.AddRuleButton.Text = "Connect"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbAddForest
        '
        Me.ExportButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportButton.Name = "tsbAddForest"
        Me.ExportButton.Size = New System.Drawing.Size(169, 22)
        Me.ExportButton.Text = "Add domains from forest..."
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator10.Visible = False
        '
        'RefreshConnections
        '
        Me.RemoveRuleButton.Image = CType(resources.GetObject("RefreshConnections.Image"), System.Drawing.Image)
        Me.RemoveRuleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveRuleButton.Name = "RefreshConnections"
        Me.RemoveRuleButton.Size = New System.Drawing.Size(66, 22)
        Me.RemoveRuleButton.Tag = "refresh"
        Me.RemoveRuleButton.Text = "Refresh"
        Me.RemoveRuleButton.Visible = False
        '
        'pnlEnumeration
        '
        Me.EncryptionPanel.Controls.Add(Me.WorkstationsCheckBox)
        Me.EncryptionPanel.Controls.Add(Me.ServersCheckBox)
        Me.EncryptionPanel.Controls.Add(Me.DomainControllersCheckBox)
        Me.EncryptionPanel.Controls.Add(Me.StatusLabel)
        Me.EncryptionPanel.Controls.Add(Me.IncludeLastlogonCheckBox)
        Me.EncryptionPanel.Controls.Add(Me.LastlogonDaysInput)
        Me.EncryptionPanel.Controls.Add(Me.EncryptionLabel)
        Me.EncryptionPanel.Controls.Add(Me.AuthenticationLabel)
        Me.EncryptionPanel.Controls.Add(Me.EnableOptionRadio)
        Me.EncryptionPanel.Controls.Add(Me.DisableOptionRadio)
        Me.EncryptionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EncryptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.EncryptionPanel.Name = "pnlEnumeration"
        Me.EncryptionPanel.Size = New System.Drawing.Size(448, 310)
        Me.EncryptionPanel.TabIndex = 2
        '
        'chkADWorkstations
        '
        Me.WorkstationsCheckBox.AutoSize = True
        Me.WorkstationsCheckBox.Location = New System.Drawing.Point(238, 176)
        Me.WorkstationsCheckBox.Name = "chkADWorkstations"
        Me.WorkstationsCheckBox.Size = New System.Drawing.Size(88, 17)
        Me.WorkstationsCheckBox.TabIndex = 19
        Me.WorkstationsCheckBox.Text = "&Workstations"
        Me.WorkstationsCheckBox.UseVisualStyleBackColor = True
        '
        'chkADServers
        '
        Me.ServersCheckBox.AutoSize = True
        Me.ServersCheckBox.Checked = True
        Me.ServersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ServersCheckBox.Location = New System.Drawing.Point(160, 176)
        Me.ServersCheckBox.Name = "chkADServers"
        Me.ServersCheckBox.Size = New System.Drawing.Size(62, 17)
        Me.ServersCheckBox.TabIndex = 18
        Me.ServersCheckBox.Text = "&Servers"
        Me.ServersCheckBox.UseVisualStyleBackColor = True
        '
        'chkADDomainControllers
        '
        Me.DomainControllersCheckBox.AutoSize = True
        Me.DomainControllersCheckBox.Location = New System.Drawing.Point(42, 176)
        Me.DomainControllersCheckBox.Name = "chkADDomainControllers"
        Me.DomainControllersCheckBox.Size = New System.Drawing.Size(114, 17)
        Me.DomainControllersCheckBox.TabIndex = 17
        Me.DomainControllersCheckBox.Text = "&Domain Controllers"
        Me.DomainControllersCheckBox.UseVisualStyleBackColor = True
        '
        'lblDays
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(378, 223)
        Me.StatusLabel.Name = "lblDays"
        Me.StatusLabel.Size = New System.Drawing.Size(29, 13)
        Me.StatusLabel.TabIndex = 16
        Me.StatusLabel.Text = "days"
        Me.StatusLabel.Visible = False
        '
        'chkIncludeLastlogonFilterDate
        '
        Me.IncludeLastlogonCheckBox.AutoSize = True
        Me.IncludeLastlogonCheckBox.Checked = True
        Me.IncludeLastlogonCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludeLastlogonCheckBox.Location = New System.Drawing.Point(42, 223)
        Me.IncludeLastlogonCheckBox.Name = "chkIncludeLastlogonFilterDate"
        Me.IncludeLastlogonCheckBox.Size = New System.Drawing.Size(284, 17)
        Me.IncludeLastlogonCheckBox.TabIndex = 15
        Me.IncludeLastlogonCheckBox.Text = "Enumerate computers that have been active in the last"
        Me.IncludeLastlogonCheckBox.UseVisualStyleBackColor = True
        Me.IncludeLastlogonCheckBox.Visible = False
        '
        'numLastlogonFilterDate
        '
        Me.LastlogonDaysInput.Location = New System.Drawing.Point(332, 220)
        Me.LastlogonDaysInput.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.LastlogonDaysInput.Name = "numLastlogonFilterDate"
        Me.LastlogonDaysInput.Size = New System.Drawing.Size(40, 20)
        Me.LastlogonDaysInput.TabIndex = 14
        Me.LastlogonDaysInput.Value = New Decimal(New Integer() {30, 0, 0, 0})
        Me.LastlogonDaysInput.Visible = False
        '
        'lblADDesc
        '
        Me.EncryptionLabel.Location = New System.Drawing.Point(39, 137)
        Me.EncryptionLabel.Name = "lblADDesc"
        Me.EncryptionLabel.Size = New System.Drawing.Size(405, 51)
        Me.EncryptionLabel.TabIndex = 3
        Me.EncryptionLabel.Text = "Queries your Directory Server to enumerate its computers. This option requires Do" & _
            "main Administrator privilege to connect to your domain controller. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblNetBrowserDesc
        '
        Me.AuthenticationLabel.Location = New System.Drawing.Point(39, 36)
        Me.AuthenticationLabel.Name = "lblNetBrowserDesc"
        Me.AuthenticationLabel.Size = New System.Drawing.Size(396, 47)
        Me.AuthenticationLabel.TabIndex = 2
        Me.AuthenticationLabel.Text = resources.GetString("lblNetBrowserDesc.Text")
        '
        'optNetBrowser
        '
        Me.EnableOptionRadio.AutoSize = True
        Me.EnableOptionRadio.Location = New System.Drawing.Point(19, 11)
        Me.EnableOptionRadio.Name = "optNetBrowser"
        Me.EnableOptionRadio.Size = New System.Drawing.Size(172, 17)
        Me.EnableOptionRadio.TabIndex = 1
        Me.EnableOptionRadio.Text = "Use Computer &Browser Service"
        Me.EnableOptionRadio.UseVisualStyleBackColor = True
        '
        'optAD
        '
        Me.DisableOptionRadio.AutoSize = True
        Me.DisableOptionRadio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisableOptionRadio.Location = New System.Drawing.Point(19, 111)
        Me.DisableOptionRadio.Name = "optAD"
        Me.DisableOptionRadio.Size = New System.Drawing.Size(166, 17)
        Me.DisableOptionRadio.TabIndex = 0
        Me.DisableOptionRadio.Text = "Use &Active Directory Services"
        Me.DisableOptionRadio.UseVisualStyleBackColor = True
        '
        'pnlNTFSMDatabaseOption
        '
        Me.MdbSettingsPanel.Controls.Add(Me.ModuleDisplayRadio)
        Me.MdbSettingsPanel.Location = New System.Drawing.Point(0, 0)
        Me.MdbSettingsPanel.Name = "pnlNTFSMDatabaseOption"
        Me.MdbSettingsPanel.Size = New System.Drawing.Size(466, 310)
        Me.MdbSettingsPanel.TabIndex = 1
        '
        'rdomdb
        '
        Me.ModuleDisplayRadio.AutoSize = True
        Me.ModuleDisplayRadio.Checked = True
        Me.ModuleDisplayRadio.Location = New System.Drawing.Point(26, 25)
        Me.ModuleDisplayRadio.Name = "rdomdb"
        Me.ModuleDisplayRadio.Size = New System.Drawing.Size(79, 17)
        Me.ModuleDisplayRadio.TabIndex = 0
        Me.ModuleDisplayRadio.TabStop = True
        Me.ModuleDisplayRadio.Text = "MS Access"
        Me.ModuleDisplayRadio.UseVisualStyleBackColor = True
        '
        'pnlEmpty
        '
        Me.OptionsPanel.Controls.Add(Me.RuleLabel)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 0)
        Me.OptionsPanel.Name = "pnlEmpty"
        Me.OptionsPanel.Size = New System.Drawing.Size(448, 310)
        Me.OptionsPanel.TabIndex = 0
        '
        'lblemptydetails
        '
        Me.RuleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RuleLabel.Location = New System.Drawing.Point(28, 81)
        Me.RuleLabel.Name = "lblemptydetails"
        Me.RuleLabel.Size = New System.Drawing.Size(402, 40)
        Me.RuleLabel.TabIndex = 0
        Me.RuleLabel.Text = "This option is applicable for Domain\Server enumeration using Active Directory as " & _
            "the source."
        '
        'pnlEmailSettings
        '
        Me.ProfileDetailPanel.Controls.Add(Me.ProfileNameLabel)
        Me.ProfileDetailPanel.Controls.Add(Me.ProfileNameTextBox)
        Me.ProfileDetailPanel.Controls.Add(Me.ProfilePathLabel)
        Me.ProfileDetailPanel.Controls.Add(Me.ProfilePathTextBox)
        Me.ProfileDetailPanel.Controls.Add(Me.ProfileDescriptionLabel)
        Me.ProfileDetailPanel.Controls.Add(Me.ServerLabel)
        Me.ProfileDetailPanel.Controls.Add(Me.PortLabel)
        Me.ProfileDetailPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProfileDetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.ProfileDetailPanel.Name = "pnlEmailSettings"
        Me.ProfileDetailPanel.Size = New System.Drawing.Size(448, 310)
        Me.ProfileDetailPanel.TabIndex = 0
        '
        'lblsampleemail
        '
        Me.ProfileNameLabel.Location = New System.Drawing.Point(96, 154)
        Me.ProfileNameLabel.Name = "lblsampleemail"
        Me.ProfileNameLabel.Size = New System.Drawing.Size(164, 23)
        Me.ProfileNameLabel.TabIndex = 6
        Me.ProfileNameLabel.Text = "E.x: someone@example.com"
        '
        'TextBox2
        '
        Me.ProfileNameTextBox.Location = New System.Drawing.Point(99, 122)
        Me.ProfileNameTextBox.Name = "TextBox2"
        Me.ProfileNameTextBox.Size = New System.Drawing.Size(249, 20)
        Me.ProfileNameTextBox.TabIndex = 2
        '
        'lblemailaddress
        '
        Me.ProfilePathLabel.AutoSize = True
        Me.ProfilePathLabel.Location = New System.Drawing.Point(19, 125)
        Me.ProfilePathLabel.Name = "lblemailaddress"
        Me.ProfilePathLabel.Size = New System.Drawing.Size(73, 13)
        Me.ProfilePathLabel.TabIndex = 4
        Me.ProfilePathLabel.Text = "From address:"
        Me.ProfilePathLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox1
        '
        Me.ProfilePathTextBox.Location = New System.Drawing.Point(99, 43)
        Me.ProfilePathTextBox.Name = "TextBox1"
        Me.ProfilePathTextBox.Size = New System.Drawing.Size(249, 20)
        Me.ProfilePathTextBox.TabIndex = 1
        '
        'lblEmailDescription
        '
        Me.ProfileDescriptionLabel.Location = New System.Drawing.Point(16, 81)
        Me.ProfileDescriptionLabel.Name = "lblEmailDescription"
        Me.ProfileDescriptionLabel.Size = New System.Drawing.Size(332, 35)
        Me.ProfileDescriptionLabel.TabIndex = 2
        Me.ProfileDescriptionLabel.Text = "When you send e-mail, your name will appear in the from of the outgoing message.T" & _
            "ype your name as you would like it to appear."
        '
        'lblServerName
        '
        Me.ServerLabel.Location = New System.Drawing.Point(13, 43)
        Me.ServerLabel.Name = "lblServerName"
        Me.ServerLabel.Size = New System.Drawing.Size(80, 17)
        Me.ServerLabel.TabIndex = 1
        Me.ServerLabel.Text = "SMTP Server:"
        Me.ServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblServerDescription
        '
        Me.PortLabel.Location = New System.Drawing.Point(16, 21)
        Me.PortLabel.Name = "lblServerDescription"
        Me.PortLabel.Size = New System.Drawing.Size(332, 22)
        Me.PortLabel.TabIndex = 0
        Me.PortLabel.Text = "An SMTP server is the server that is used for your outgoing e-mail."
        '
        'pnlProfileManager
        '
        Me.TreePanel.Controls.Add(Me.ProfileToolStrip)
        Me.TreePanel.Controls.Add(Me.lstProfiles)
        Me.TreePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreePanel.Location = New System.Drawing.Point(0, 0)
        Me.TreePanel.Name = "pnlProfileManager"
        Me.TreePanel.Size = New System.Drawing.Size(448, 310)
        Me.TreePanel.TabIndex = 7
        '
        'ProfileToolStrip
        '
        Me.ProfileToolStrip.AutoSize = False
        Me.ProfileToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ProfileToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ProfileToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProfileSaveButton, Me.ToolStripSeparator1, Me.HelpButton, Me.ToolStripSeparator11, Me.RemoveProfile})
        Me.ProfileToolStrip.Location = New System.Drawing.Point(0, 3)
        Me.ProfileToolStrip.Name = "ProfileToolStrip"
        Me.ProfileToolStrip.Size = New System.Drawing.Size(218, 25)
        Me.ProfileToolStrip.TabIndex = 1
        Me.ProfileToolStrip.Text = "ProfileToolStrip"
        '
        'AddProfile
        '
        Me.ProfileSaveButton.Image = CType(resources.GetObject("AddProfile.Image"), System.Drawing.Image)
        Me.ProfileSaveButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ProfileSaveButton.Name = "AddProfile"
        Me.ProfileSaveButton.Size = New System.Drawing.Size(58, 22)
        Me.ProfileSaveButton.Text = "&Add..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'EditProfile
        '
        Me.HelpButton.Image = CType(resources.GetObject("EditProfile.Image"), System.Drawing.Image)
        Me.HelpButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.HelpButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.HelpButton.Name = "EditProfile"
        Me.HelpButton.Size = New System.Drawing.Size(42, 22)
        Me.HelpButton.Text = "Ed&it"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'RemoveProfile
        '
        Me.RemoveProfile.Image = CType(resources.GetObject("RemoveProfile.Image"), System.Drawing.Image)
        Me.RemoveProfile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveProfile.Name = "RemoveProfile"
        Me.RemoveProfile.Size = New System.Drawing.Size(79, 22)
        Me.RemoveProfile.Text = "&Remove..."
        Me.RemoveProfile.ToolTipText = "Remove"
        '
        'lstProfiles
        '
        Me.lstProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProfiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstProfiles.FullRowSelect = True
        Me.lstProfiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstProfiles.HideSelection = False
        Me.lstProfiles.LabelWrap = False
        Me.lstProfiles.Location = New System.Drawing.Point(0, 31)
        Me.lstProfiles.MultiSelect = False
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(433, 276)
        Me.lstProfiles.SmallImageList = Me.IconImageList
        Me.lstProfiles.TabIndex = 1
        Me.lstProfiles.UseCompatibleStateImageBehavior = False
        Me.lstProfiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Profile Name"
        Me.ColumnHeader1.Width = 189
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 230
        '
        'TableLayoutPanel3
        '
        Me.OptionsLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.OptionsLayout.ColumnCount = 1
        Me.OptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OptionsLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsLayout.Location = New System.Drawing.Point(0, 90)
        Me.OptionsLayout.Name = "TableLayoutPanel3"
        Me.OptionsLayout.RowCount = 1
        Me.OptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OptionsLayout.Size = New System.Drawing.Size(675, 3)
        Me.OptionsLayout.TabIndex = 10
        '
        'chkStartup
        '
        Me.StartupWizardCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StartupWizardCheckBox.Location = New System.Drawing.Point(2, 406)
        Me.StartupWizardCheckBox.Name = "chkStartup"
        Me.StartupWizardCheckBox.Size = New System.Drawing.Size(104, 24)
        Me.StartupWizardCheckBox.TabIndex = 11
        Me.StartupWizardCheckBox.Text = "Show at s&tartup"
        Me.StartupWizardCheckBox.UseVisualStyleBackColor = True
        '
        'frmConfigurationSettings
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(675, 434)
        Me.Controls.Add(Me.StartupWizardCheckBox)
        Me.Controls.Add(Me.OptionsLayout)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.ButtonTableLayout)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.MainTableLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurationSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Settings"
        Me.MainTableLayout.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.GroupPanel.ResumeLayout(False)
        Me.GroupPanel.PerformLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionsToolStrip.ResumeLayout(False)
        Me.PermissionsToolStrip.PerformLayout()
        Me.RulePanel.ResumeLayout(False)
        Me.PermissionsGroupBox.ResumeLayout(False)
        Me.PermissionsGroupBox.PerformLayout()
        Me.AdvancedGroupBox.ResumeLayout(False)
        Me.AdvancedGroupBox.PerformLayout()
        CType(Me.AccessPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionsPanel.ResumeLayout(False)
        Me.PermissionsPanel.PerformLayout()
        Me.ModulesPanel.ResumeLayout(False)
        Me.ModulesPanel.PerformLayout()
        Me.SettingsPanel.ResumeLayout(False)
        CType(Me.RulesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SettingsToolStrip.ResumeLayout(False)
        Me.SettingsToolStrip.PerformLayout()
        Me.EncryptionPanel.ResumeLayout(False)
        Me.EncryptionPanel.PerformLayout()
        CType(Me.LastlogonDaysInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MdbSettingsPanel.ResumeLayout(False)
        Me.MdbSettingsPanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.ProfileDetailPanel.ResumeLayout(False)
        Me.ProfileDetailPanel.PerformLayout()
        Me.TreePanel.ResumeLayout(False)
        Me.ProfileToolStrip.ResumeLayout(False)
        Me.ProfileToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
