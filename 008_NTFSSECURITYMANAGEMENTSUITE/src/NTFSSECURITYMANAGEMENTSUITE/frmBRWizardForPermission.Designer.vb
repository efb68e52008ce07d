Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmBRWizardForPermission
	Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBRWizardForPermission))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.frUserListServerSelection = New System.Windows.Forms.Panel()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.DomainComboBox = New System.Windows.Forms.ComboBox()
        Me.ToolBar = New System.Windows.Forms.ToolStrip()
        Me.RefreshToolButton = New System.Windows.Forms.ToolStripButton()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.PermissionLabel = New System.Windows.Forms.Label()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.InheritRadio = New System.Windows.Forms.RadioButton()
        Me.BrowseFolderButton = New System.Windows.Forms.Button()
        Me.SaveSettingsButton = New System.Windows.Forms.Button()
        Me.AllAccountsRadio = New System.Windows.Forms.RadioButton()
        Me.FolderModeRadio = New System.Windows.Forms.RadioButton()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.lblUserSelection = New System.Windows.Forms.Label()
        Me.PermissionComboBox = New System.Windows.Forms.ComboBox()
        Me.SettingsComboBox = New System.Windows.Forms.ComboBox()
        Me.frShareListServerSelection = New System.Windows.Forms.Panel()
        Me.tvwSharedFolderListServers = New System.Windows.Forms.TreeView()
        Me.lblShareSelection = New System.Windows.Forms.Label()
        Me.frSelectAccounts = New System.Windows.Forms.Panel()
        Me.grdSelectedAccounts = New System.Windows.Forms.DataGridView()
        Me.lblExampleAccounts = New System.Windows.Forms.Label()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.TargetComboBox = New System.Windows.Forms.ComboBox()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.ServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.ServerNameLabel = New System.Windows.Forms.Label()
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ReadOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.lvwAccountsList = New System.Windows.Forms.ListView()
        Me.cmdAddAccntToList = New System.Windows.Forms.Button()
        Me.Frame12 = New System.Windows.Forms.GroupBox()
        Me.cmdShowAccounts = New System.Windows.Forms.Button()
        Me.chkUser = New System.Windows.Forms.CheckBox()
        Me.chkLocalGroup = New System.Windows.Forms.CheckBox()
        Me.chkGlobalGroup = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.frFolders = New System.Windows.Forms.Panel()
        Me.grdFolders = New System.Windows.Forms.DataGridView()
        Me.lblExample = New System.Windows.Forms.Label()
        Me.chkIncludefiles = New System.Windows.Forms.CheckBox()
        Me.chkIncludeMember = New System.Windows.Forms.CheckBox()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.btnCustomize = New System.Windows.Forms.Button()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.chkFilterUsers = New System.Windows.Forms.CheckBox()
        Me.chkExcludeInheritance = New System.Windows.Forms.CheckBox()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ScopeComboBox = New System.Windows.Forms.ComboBox()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.chkIncludeSID = New System.Windows.Forms.CheckBox()
        Me.chkIncludeMembership = New System.Windows.Forms.CheckBox()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.fraReportSelection = New System.Windows.Forms.Panel()
        Me.OptionsGroup = New System.Windows.Forms.GroupBox()
        Me.FilterTextBox = New System.Windows.Forms.TextBox()
        Me.tvwBuiltinReport = New System.Windows.Forms.TreeView()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.StatusToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.NextButton = New System.Windows.Forms.Button()
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FooterIcon = New System.Windows.Forms.PictureBox()
        Me.HeaderIcon = New System.Windows.Forms.PictureBox()
        Me.frUserListServerSelection.SuspendLayout()
        Me.ToolBar.SuspendLayout()
        Me.frShareListServerSelection.SuspendLayout()
        Me.frSelectAccounts.SuspendLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame12.SuspendLayout()
        Me.frFolders.SuspendLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraReportSelection.SuspendLayout()
        Me.OptionsGroup.SuspendLayout()
        CType(Me.FooterIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'MainLayoutPanel
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 1
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 79)
        Me.MainLayoutPanel.Name = "Sep1"
        Me.MainLayoutPanel.RowCount = 1
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(685, 3)
        Me.MainLayoutPanel.TabIndex = 13
        'SubtitleLabel
        Me.SubtitleLabel.BackColor = System.Drawing.Color.White
        Me.SubtitleLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubtitleLabel.Location = New System.Drawing.Point(20, 18)
        Me.SubtitleLabel.Name = "lblDescription"
        Me.SubtitleLabel.Size = New System.Drawing.Size(586, 58)
        Me.SubtitleLabel.TabIndex = 15
        Me.SubtitleLabel.Text = "Label2"
        'lblBanner
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(80, -1)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 14
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'cmdClose
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(612, 423)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = True
        'cmdOK
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(454, 423)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 19
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        'cmdCancel
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(533, 423)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        'ButtonLayoutPanel
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 416)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(689, 3)
        Me.ButtonLayoutPanel.TabIndex = 17
        'frUserListServerSelection
        Me.frUserListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.frUserListServerSelection.Controls.Add(Me.CaptionLabel)
        Me.frUserListServerSelection.Controls.Add(Me.DomainComboBox)
        Me.frUserListServerSelection.Controls.Add(Me.ToolBar)
        Me.frUserListServerSelection.Controls.Add(Me.HelpButton)
        Me.frUserListServerSelection.Controls.Add(Me.PermissionLabel)
        Me.frUserListServerSelection.Controls.Add(Me.BackButton)
        Me.frUserListServerSelection.Controls.Add(Me.InheritRadio)
        Me.frUserListServerSelection.Controls.Add(Me.BrowseFolderButton)
        Me.frUserListServerSelection.Controls.Add(Me.SaveSettingsButton)
        Me.frUserListServerSelection.Controls.Add(Me.AllAccountsRadio)
        Me.frUserListServerSelection.Controls.Add(Me.FolderModeRadio)
        Me.frUserListServerSelection.Controls.Add(Me.tvwUserListServers)
        Me.frUserListServerSelection.Controls.Add(Me.tvwSelected)
        Me.frUserListServerSelection.Controls.Add(Me.lblUserSelection)
        Me.frUserListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.frUserListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frUserListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frUserListServerSelection.Location = New System.Drawing.Point(0, 85)
        Me.frUserListServerSelection.Name = "frUserListServerSelection"
        Me.frUserListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frUserListServerSelection.Size = New System.Drawing.Size(691, 329)
        Me.frUserListServerSelection.TabIndex = 84
        Me.frUserListServerSelection.Text = "Domains/Servers: "
        'CaptionLabel
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(20, 11)
        Me.CaptionLabel.Name = "Label5"
        Me.CaptionLabel.Size = New System.Drawing.Size(81, 14)
        Me.CaptionLabel.TabIndex = 106
        Me.CaptionLabel.Text = "Select a option:"
        'DomainComboBox
        Me.DomainComboBox.FormattingEnabled = True
        Me.DomainComboBox.Location = New System.Drawing.Point(113, 8)
        Me.DomainComboBox.Name = "ComboBox1"
        Me.DomainComboBox.Size = New System.Drawing.Size(226, 22)
        Me.DomainComboBox.TabIndex = 105
        'ToolBar
        Me.ToolBar.AutoSize = False
        Me.ToolBar.CanOverflow = False
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshToolButton})
        Me.ToolBar.Location = New System.Drawing.Point(457, 27)
        Me.ToolBar.Name = "tsAdd"
        Me.ToolBar.Size = New System.Drawing.Size(91, 20)
        Me.ToolBar.TabIndex = 104
        Me.ToolBar.Text = "ToolStrip1"
        'RefreshToolButton
        Me.RefreshToolButton.Image = CType(resources.GetObject("tsbAddDomain.Image"), System.Drawing.Image)
        Me.RefreshToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshToolButton.Name = "tsbAddDomain"
        Me.RefreshToolButton.Size = New System.Drawing.Size(99, 17)
        Me.RefreshToolButton.Text = "Add Domains"
        'HelpButton
        Me.HelpButton.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.HelpButton.Location = New System.Drawing.Point(661, 192)
        Me.HelpButton.Name = "cmdAddDomain"
        Me.HelpButton.Size = New System.Drawing.Size(10, 19)
        Me.HelpButton.TabIndex = 103
        Me.HelpButton.Text = "Add Domains"
        Me.HelpButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.HelpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.HelpButton.UseVisualStyleBackColor = True
        Me.HelpButton.Visible = False
        'PermissionLabel
        Me.PermissionLabel.Location = New System.Drawing.Point(664, 229)
        Me.PermissionLabel.Name = "Label4"
        Me.PermissionLabel.Size = New System.Drawing.Size(10, 10)
        Me.PermissionLabel.TabIndex = 102
        Me.PermissionLabel.Text = "Profile Name:"
        Me.PermissionLabel.Visible = False
        'BackButton
        Me.BackButton.Image = CType(resources.GetObject("cmdNewAccountProf.Image"), System.Drawing.Image)
        Me.BackButton.Location = New System.Drawing.Point(668, 295)
        Me.BackButton.Name = "cmdNewAccountProf"
        Me.BackButton.Size = New System.Drawing.Size(10, 10)
        Me.BackButton.TabIndex = 99
        Me.StatusToolTip.SetToolTip(Me.BackButton, "New Profile")
        Me.BackButton.UseVisualStyleBackColor = True
        Me.BackButton.Visible = False
        'InheritRadio
        Me.InheritRadio.Location = New System.Drawing.Point(660, 254)
        Me.InheritRadio.Name = "optProfUserGroup"
        Me.InheritRadio.Size = New System.Drawing.Size(11, 18)
        Me.InheritRadio.TabIndex = 97
        Me.InheritRadio.TabStop = True
        Me.InheritRadio.Text = "Select a Scan Profile (Users / Groups)"
        Me.InheritRadio.UseVisualStyleBackColor = True
        Me.InheritRadio.Visible = False
        'BrowseFolderButton
        Me.BrowseFolderButton.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.BrowseFolderButton.Location = New System.Drawing.Point(667, 244)
        Me.BrowseFolderButton.Name = "cmdEditProfile"
        Me.BrowseFolderButton.Size = New System.Drawing.Size(10, 10)
        Me.BrowseFolderButton.TabIndex = 90
        Me.StatusToolTip.SetToolTip(Me.BrowseFolderButton, "Edit Profile")
        Me.BrowseFolderButton.UseVisualStyleBackColor = True
        Me.BrowseFolderButton.Visible = False
        'SaveSettingsButton
        Me.SaveSettingsButton.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.SaveSettingsButton.Location = New System.Drawing.Point(664, 176)
        Me.SaveSettingsButton.Name = "cmdNewProfile"
        Me.SaveSettingsButton.Size = New System.Drawing.Size(10, 10)
        Me.SaveSettingsButton.TabIndex = 89
        Me.StatusToolTip.SetToolTip(Me.SaveSettingsButton, "New Profile")
        Me.SaveSettingsButton.UseVisualStyleBackColor = True
        Me.SaveSettingsButton.Visible = False
        'AllAccountsRadio
        Me.AllAccountsRadio.Location = New System.Drawing.Point(664, 217)
        Me.AllAccountsRadio.Name = "optProfComputer"
        Me.AllAccountsRadio.Size = New System.Drawing.Size(10, 18)
        Me.AllAccountsRadio.TabIndex = 87
        Me.AllAccountsRadio.Text = "Select a Scan Profile (Computers)"
        Me.AllAccountsRadio.UseVisualStyleBackColor = True
        Me.AllAccountsRadio.Visible = False
        'FolderModeRadio
        Me.FolderModeRadio.Checked = True
        Me.FolderModeRadio.Location = New System.Drawing.Point(659, 36)
        Me.FolderModeRadio.Name = "optSelectServer"
        Me.FolderModeRadio.Size = New System.Drawing.Size(10, 10)
        Me.FolderModeRadio.TabIndex = 86
        Me.FolderModeRadio.TabStop = True
        Me.FolderModeRadio.Text = "Select a server to view all the available accounts"
        Me.FolderModeRadio.UseVisualStyleBackColor = True
        Me.FolderModeRadio.Visible = False
        'tvwUserListServers
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.ImageIndex = 0
        Me.tvwUserListServers.ImageList = Me.img16by16
        Me.tvwUserListServers.Indent = 20
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(19, 50)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.SelectedImageIndex = 0
        Me.tvwUserListServers.Size = New System.Drawing.Size(529, 239)
        Me.tvwUserListServers.TabIndex = 24
        'img16by16
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "report")
        Me.img16by16.Images.SetKeyName(2, "new")
        Me.img16by16.Images.SetKeyName(3, "refresh1")
        Me.img16by16.Images.SetKeyName(4, "export_old")
        Me.img16by16.Images.SetKeyName(5, "ipsecurity")
        Me.img16by16.Images.SetKeyName(6, "password")
        Me.img16by16.Images.SetKeyName(7, "lockout")
        Me.img16by16.Images.SetKeyName(8, "saasanam")
        Me.img16by16.Images.SetKeyName(9, "key")
        Me.img16by16.Images.SetKeyName(10, "printer")
        Me.img16by16.Images.SetKeyName(11, "print")
        Me.img16by16.Images.SetKeyName(12, "props")
        Me.img16by16.Images.SetKeyName(13, "net1")
        Me.img16by16.Images.SetKeyName(14, "preview_old")
        Me.img16by16.Images.SetKeyName(15, "event")
        Me.img16by16.Images.SetKeyName(16, "net")
        Me.img16by16.Images.SetKeyName(17, "computer")
        Me.img16by16.Images.SetKeyName(18, "user")
        Me.img16by16.Images.SetKeyName(19, "share")
        Me.img16by16.Images.SetKeyName(20, "share1")
        Me.img16by16.Images.SetKeyName(21, "users")
        Me.img16by16.Images.SetKeyName(22, "close_all")
        Me.img16by16.Images.SetKeyName(23, "minimize_all")
        Me.img16by16.Images.SetKeyName(24, "service")
        Me.img16by16.Images.SetKeyName(25, "restore_all")
        Me.img16by16.Images.SetKeyName(26, "print_setup")
        Me.img16by16.Images.SetKeyName(27, "props1")
        Me.img16by16.Images.SetKeyName(28, "torch")
        Me.img16by16.Images.SetKeyName(29, "computererror")
        Me.img16by16.Images.SetKeyName(30, "stand")
        Me.img16by16.Images.SetKeyName(31, "domainerror")
        Me.img16by16.Images.SetKeyName(32, "custom")
        Me.img16by16.Images.SetKeyName(33, "filter_old")
        Me.img16by16.Images.SetKeyName(34, "filterold1")
        Me.img16by16.Images.SetKeyName(35, "customize")
        Me.img16by16.Images.SetKeyName(36, "exportplus")
        Me.img16by16.Images.SetKeyName(37, "printplus")
        Me.img16by16.Images.SetKeyName(38, "favorites")
        Me.img16by16.Images.SetKeyName(39, "warn")
        Me.img16by16.Images.SetKeyName(40, "clock")
        Me.img16by16.Images.SetKeyName(41, "unchecked1")
        Me.img16by16.Images.SetKeyName(42, "checked1")
        Me.img16by16.Images.SetKeyName(43, "greencomputersel")
        Me.img16by16.Images.SetKeyName(44, "greencomputer")
        Me.img16by16.Images.SetKeyName(45, "dots")
        Me.img16by16.Images.SetKeyName(46, "dotsexp")
        Me.img16by16.Images.SetKeyName(47, "branch_old")
        Me.img16by16.Images.SetKeyName(48, "value")
        Me.img16by16.Images.SetKeyName(49, "error")
        Me.img16by16.Images.SetKeyName(50, "cancelled")
        Me.img16by16.Images.SetKeyName(51, "export1")
        Me.img16by16.Images.SetKeyName(52, "preview1")
        Me.img16by16.Images.SetKeyName(53, "branch")
        Me.img16by16.Images.SetKeyName(54, "systeminfo")
        Me.img16by16.Images.SetKeyName(55, "preview3")
        Me.img16by16.Images.SetKeyName(56, "filter2")
        Me.img16by16.Images.SetKeyName(57, "email")
        Me.img16by16.Images.SetKeyName(58, "find")
        Me.img16by16.Images.SetKeyName(59, "filter1")
        Me.img16by16.Images.SetKeyName(60, "refresh")
        Me.img16by16.Images.SetKeyName(61, "filter")
        Me.img16by16.Images.SetKeyName(62, "export")
        Me.img16by16.Images.SetKeyName(63, "preview")
        Me.img16by16.Images.SetKeyName(64, "Forest")
        'tvwSelected
        Me.tvwSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 20
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(629, 201)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(10, 10)
        Me.tvwSelected.TabIndex = 84
        Me.tvwSelected.Visible = False
        'lblUserSelection
        Me.lblUserSelection.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserSelection.Location = New System.Drawing.Point(662, 11)
        Me.lblUserSelection.Name = "lblUserSelection"
        Me.lblUserSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserSelection.Size = New System.Drawing.Size(10, 22)
        Me.lblUserSelection.TabIndex = 85
        Me.lblUserSelection.Text = "Select a server to view all the available accounts"
        Me.lblUserSelection.Visible = False
        'PermissionComboBox
        Me.PermissionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PermissionComboBox.FormattingEnabled = True
        Me.PermissionComboBox.Location = New System.Drawing.Point(193, 428)
        Me.PermissionComboBox.Name = "cboSavedAccProfile"
        Me.PermissionComboBox.Size = New System.Drawing.Size(10, 21)
        Me.PermissionComboBox.TabIndex = 98
        Me.PermissionComboBox.Visible = False
        'SettingsComboBox
        Me.SettingsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SettingsComboBox.FormattingEnabled = True
        Me.SettingsComboBox.Location = New System.Drawing.Point(161, 421)
        Me.SettingsComboBox.Name = "cboSavedProfiles"
        Me.SettingsComboBox.Size = New System.Drawing.Size(10, 21)
        Me.SettingsComboBox.TabIndex = 88
        Me.SettingsComboBox.Visible = False
        'frShareListServerSelection
        Me.frShareListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.frShareListServerSelection.Controls.Add(Me.tvwSharedFolderListServers)
        Me.frShareListServerSelection.Controls.Add(Me.lblShareSelection)
        Me.frShareListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.frShareListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frShareListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frShareListServerSelection.Location = New System.Drawing.Point(0, 85)
        Me.frShareListServerSelection.Name = "frShareListServerSelection"
        Me.frShareListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frShareListServerSelection.Size = New System.Drawing.Size(691, 329)
        Me.frShareListServerSelection.TabIndex = 85
        Me.frShareListServerSelection.Text = "Domains/Servers: "
        'tvwSharedFolderListServers
        Me.tvwSharedFolderListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSharedFolderListServers.Indent = 20
        Me.tvwSharedFolderListServers.Location = New System.Drawing.Point(13, 36)
        Me.tvwSharedFolderListServers.Name = "tvwSharedFolderListServers"
        Me.tvwSharedFolderListServers.Size = New System.Drawing.Size(268, 266)
        Me.tvwSharedFolderListServers.TabIndex = 25
        'lblShareSelection
        Me.lblShareSelection.AutoSize = True
        Me.lblShareSelection.BackColor = System.Drawing.SystemColors.Control
        Me.lblShareSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShareSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShareSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShareSelection.Location = New System.Drawing.Point(13, 14)
        Me.lblShareSelection.Name = "lblShareSelection"
        Me.lblShareSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShareSelection.Size = New System.Drawing.Size(284, 13)
        Me.lblShareSelection.TabIndex = 81
        Me.lblShareSelection.Text = "Select one or more server(s) to enumerate shared folders"
        'frSelectAccounts
        Me.frSelectAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.frSelectAccounts.Controls.Add(Me.grdSelectedAccounts)
        Me.frSelectAccounts.Controls.Add(Me.lblExampleAccounts)
        Me.frSelectAccounts.Controls.Add(Me.ClearButton)
        Me.frSelectAccounts.Controls.Add(Me.SearchButton)
        Me.frSelectAccounts.Controls.Add(Me.WarningLabel)
        Me.frSelectAccounts.Controls.Add(Me.DescriptionLabel)
        Me.frSelectAccounts.Controls.Add(Me.TargetComboBox)
        Me.frSelectAccounts.Controls.Add(Me.ExportButton)
        Me.frSelectAccounts.Controls.Add(Me.ApplyButton)
        Me.frSelectAccounts.Controls.Add(Me.ResetButton)
        Me.frSelectAccounts.Controls.Add(Me.ServerNameTextBox)
        Me.frSelectAccounts.Controls.Add(Me.ServerNameLabel)
        Me.frSelectAccounts.Controls.Add(Me.cmdRemoveAccntFromList)
        Me.frSelectAccounts.Controls.Add(Me.lvwSelectedAccounts)
        Me.frSelectAccounts.Controls.Add(Me.Label6)
        Me.frSelectAccounts.Cursor = System.Windows.Forms.Cursors.Default
        Me.frSelectAccounts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frSelectAccounts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frSelectAccounts.Location = New System.Drawing.Point(0, 85)
        Me.frSelectAccounts.Name = "frSelectAccounts"
        Me.frSelectAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frSelectAccounts.Size = New System.Drawing.Size(691, 329)
        Me.frSelectAccounts.TabIndex = 86
        Me.frSelectAccounts.Text = "Domains/Servers: "
        'grdSelectedAccounts
        Me.grdSelectedAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdSelectedAccounts.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdSelectedAccounts.DefaultCellStyle = DataGridViewCellStyle1
        Me.grdSelectedAccounts.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.Location = New System.Drawing.Point(10, 8)
        Me.grdSelectedAccounts.Name = "grdSelectedAccounts"
        Me.grdSelectedAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSelectedAccounts.Size = New System.Drawing.Size(672, 314)
        Me.grdSelectedAccounts.TabIndex = 166
        'lblExampleAccounts
        Me.lblExampleAccounts.AutoSize = True
        Me.lblExampleAccounts.Location = New System.Drawing.Point(95, 36)
        Me.lblExampleAccounts.Name = "lblExampleAccounts"
        Me.lblExampleAccounts.Size = New System.Drawing.Size(298, 70)
        Me.lblExampleAccounts.TabIndex = 165
        Me.lblExampleAccounts.Text = resources.GetString("lblExampleAccounts.Text")
        'ClearButton
        Me.ClearButton.AutoSize = True
        Me.ClearButton.BackColor = System.Drawing.SystemColors.Control
        Me.ClearButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearButton.FlatAppearance.BorderSize = 0
        Me.ClearButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.ClearButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearButton.Location = New System.Drawing.Point(465, 69)
        Me.ClearButton.Name = "Button1"
        Me.ClearButton.Size = New System.Drawing.Size(22, 22)
        Me.ClearButton.TabIndex = 164
        Me.ClearButton.UseVisualStyleBackColor = False
        'SearchButton
        Me.SearchButton.Location = New System.Drawing.Point(601, 128)
        Me.SearchButton.Name = "cmdReset"
        Me.SearchButton.Size = New System.Drawing.Size(70, 25)
        Me.SearchButton.TabIndex = 163
        Me.SearchButton.Text = "Re&set"
        Me.SearchButton.UseVisualStyleBackColor = True
        'WarningLabel
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.Location = New System.Drawing.Point(90, 47)
        Me.WarningLabel.Name = "Label8"
        Me.WarningLabel.Size = New System.Drawing.Size(154, 14)
        Me.WarningLabel.TabIndex = 162
        Me.WarningLabel.Text = "Accounts from domain/server:"
        'DescriptionLabel
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(16, 15)
        Me.DescriptionLabel.Name = "Label7"
        Me.DescriptionLabel.Size = New System.Drawing.Size(80, 14)
        Me.DescriptionLabel.TabIndex = 161
        Me.DescriptionLabel.Text = "Account name:"
        'TargetComboBox
        Me.TargetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetComboBox.FormattingEnabled = True
        Me.TargetComboBox.Location = New System.Drawing.Point(250, 72)
        Me.TargetComboBox.Name = "cboSavedUserProfiiles"
        Me.TargetComboBox.Size = New System.Drawing.Size(199, 22)
        Me.TargetComboBox.TabIndex = 158
        'ExportButton
        Me.ExportButton.Location = New System.Drawing.Point(554, 11)
        Me.ExportButton.Name = "cmdBrowse"
        Me.ExportButton.Size = New System.Drawing.Size(128, 23)
        Me.ExportButton.TabIndex = 92
        Me.ExportButton.Text = "&Browse and Select..."
        Me.ExportButton.UseVisualStyleBackColor = True
        'ApplyButton
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyButton.FlatAppearance.BorderSize = 0
        Me.ApplyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Image = CType(resources.GetObject("cmdInfoHelp.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(465, 40)
        Me.ApplyButton.Name = "cmdInfoHelp"
        Me.ApplyButton.Size = New System.Drawing.Size(22, 22)
        Me.ApplyButton.TabIndex = 91
        Me.ApplyButton.UseVisualStyleBackColor = False
        'ResetButton
        Me.ResetButton.Image = CType(resources.GetObject("cmdSpecifyAccountName.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ResetButton.Location = New System.Drawing.Point(492, 11)
        Me.ResetButton.Name = "cmdSpecifyAccountName"
        Me.ResetButton.Size = New System.Drawing.Size(56, 23)
        Me.ResetButton.TabIndex = 90
        Me.ResetButton.Text = "A&dd"
        Me.ResetButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ResetButton.UseVisualStyleBackColor = True
        'ServerNameTextBox
        Me.ServerNameTextBox.Location = New System.Drawing.Point(98, 12)
        Me.ServerNameTextBox.Name = "txtSpecifyAccountName"
        Me.ServerNameTextBox.Size = New System.Drawing.Size(388, 20)
        Me.ServerNameTextBox.TabIndex = 89
        'ServerNameLabel
        Me.ServerNameLabel.AutoSize = True
        Me.ServerNameLabel.Location = New System.Drawing.Point(16, 80)
        Me.ServerNameLabel.Name = "lblSpecifyAccountName"
        Me.ServerNameLabel.Size = New System.Drawing.Size(228, 14)
        Me.ServerNameLabel.TabIndex = 88
        Me.ServerNameLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        'cmdRemoveAccntFromList
        Me.cmdRemoveAccntFromList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveAccntFromList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveAccntFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveAccntFromList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(601, 97)
        Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
        Me.cmdRemoveAccntFromList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(70, 25)
        Me.cmdRemoveAccntFromList.TabIndex = 34
        Me.cmdRemoveAccntFromList.Text = "Re&move"
        Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = True
        Me.cmdRemoveAccntFromList.Visible = False
        'lvwSelectedAccounts
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(16, 119)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(593, 206)
        Me.lvwSelectedAccounts.TabIndex = 33
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.Visible = False
        'Label6
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(15, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(145, 18)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Selected Accounts:"
        'ReadOnlyCheckBox
        Me.ReadOnlyCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadOnlyCheckBox.Location = New System.Drawing.Point(48, 421)
        Me.ReadOnlyCheckBox.Name = "chkUsethisEnum"
        Me.ReadOnlyCheckBox.Size = New System.Drawing.Size(10, 10)
        Me.ReadOnlyCheckBox.TabIndex = 87
        Me.ReadOnlyCheckBox.Text = "&Use this enumeration for future use"
        Me.ReadOnlyCheckBox.UseVisualStyleBackColor = False
        Me.ReadOnlyCheckBox.Visible = False
        'lvwAccountsList
        Me.lvwAccountsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAccountsList.LabelEdit = True
        Me.lvwAccountsList.Location = New System.Drawing.Point(70, 422)
        Me.lvwAccountsList.Name = "lvwAccountsList"
        Me.lvwAccountsList.Size = New System.Drawing.Size(10, 10)
        Me.lvwAccountsList.TabIndex = 31
        Me.lvwAccountsList.UseCompatibleStateImageBehavior = False
        Me.lvwAccountsList.Visible = False
        'cmdAddAccntToList
        Me.cmdAddAccntToList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddAccntToList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddAccntToList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddAccntToList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddAccntToList.Location = New System.Drawing.Point(93, 422)
        Me.cmdAddAccntToList.Name = "cmdAddAccntToList"
        Me.cmdAddAccntToList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddAccntToList.Size = New System.Drawing.Size(10, 10)
        Me.cmdAddAccntToList.TabIndex = 32
        Me.cmdAddAccntToList.Text = "Ad&d ->"
        Me.cmdAddAccntToList.UseVisualStyleBackColor = True
        Me.cmdAddAccntToList.Visible = False
        'Frame12
        Me.Frame12.BackColor = System.Drawing.SystemColors.Control
        Me.Frame12.Controls.Add(Me.cmdShowAccounts)
        Me.Frame12.Controls.Add(Me.chkUser)
        Me.Frame12.Controls.Add(Me.chkLocalGroup)
        Me.Frame12.Controls.Add(Me.chkGlobalGroup)
        Me.Frame12.Controls.Add(Me.Label9)
        Me.Frame12.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame12.Location = New System.Drawing.Point(35, 401)
        Me.Frame12.Name = "Frame12"
        Me.Frame12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame12.Size = New System.Drawing.Size(10, 10)
        Me.Frame12.TabIndex = 76
        Me.Frame12.TabStop = False
        Me.Frame12.Visible = False
        'cmdShowAccounts
        Me.cmdShowAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShowAccounts.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShowAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowAccounts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShowAccounts.Location = New System.Drawing.Point(442, 7)
        Me.cmdShowAccounts.Name = "cmdShowAccounts"
        Me.cmdShowAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShowAccounts.Size = New System.Drawing.Size(10, 24)
        Me.cmdShowAccounts.TabIndex = 29
        Me.cmdShowAccounts.Text = "Re&fresh Accounts"
        Me.cmdShowAccounts.UseVisualStyleBackColor = True
        'chkUser
        Me.chkUser.AutoSize = True
        Me.chkUser.BackColor = System.Drawing.SystemColors.Control
        Me.chkUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUser.Location = New System.Drawing.Point(90, 11)
        Me.chkUser.Name = "chkUser"
        Me.chkUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUser.Size = New System.Drawing.Size(90, 17)
        Me.chkUser.TabIndex = 26
        Me.chkUser.Text = "User Account"
        Me.chkUser.UseVisualStyleBackColor = False
        'chkLocalGroup
        Me.chkLocalGroup.AutoSize = True
        Me.chkLocalGroup.BackColor = System.Drawing.SystemColors.Control
        Me.chkLocalGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLocalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLocalGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLocalGroup.Location = New System.Drawing.Point(186, 12)
        Me.chkLocalGroup.Name = "chkLocalGroup"
        Me.chkLocalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLocalGroup.Size = New System.Drawing.Size(82, 17)
        Me.chkLocalGroup.TabIndex = 27
        Me.chkLocalGroup.Text = "Local Group"
        Me.chkLocalGroup.UseVisualStyleBackColor = False
        'chkGlobalGroup
        Me.chkGlobalGroup.AutoSize = True
        Me.chkGlobalGroup.BackColor = System.Drawing.SystemColors.Control
        Me.chkGlobalGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkGlobalGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGlobalGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkGlobalGroup.Location = New System.Drawing.Point(274, 12)
        Me.chkGlobalGroup.Name = "chkGlobalGroup"
        Me.chkGlobalGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkGlobalGroup.Size = New System.Drawing.Size(87, 17)
        Me.chkGlobalGroup.TabIndex = 28
        Me.chkGlobalGroup.Text = "Global Group"
        Me.chkGlobalGroup.UseVisualStyleBackColor = False
        'Label9
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(10, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(82, 16)
        Me.Label9.TabIndex = 87
        Me.Label9.Text = "Account Type:"
        'Label3
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(20, 424)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(10, 10)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "To view only a desired set of accounts, select the account type using the checkb" & _
    "oxes given below and then click Refresh Accounts."
        Me.Label3.Visible = False
        'frFolders
        Me.frFolders.BackColor = System.Drawing.SystemColors.Control
        Me.frFolders.Controls.Add(Me.grdFolders)
        Me.frFolders.Controls.Add(Me.lblExample)
        Me.frFolders.Controls.Add(Me.chkIncludefiles)
        Me.frFolders.Controls.Add(Me.chkIncludeMember)
        Me.frFolders.Controls.Add(Me.btnFilter)
        Me.frFolders.Controls.Add(Me.btnCustomize)
        Me.frFolders.Controls.Add(Me.chkSelectAllFolders)
        Me.frFolders.Controls.Add(Me.chkFilterUsers)
        Me.frFolders.Controls.Add(Me.chkExcludeInheritance)
        Me.frFolders.Controls.Add(Me.ValidateButton)
        Me.frFolders.Controls.Add(Me.Label10)
        Me.frFolders.Controls.Add(Me.ScopeComboBox)
        Me.frFolders.Controls.Add(Me.FinishButton)
        Me.frFolders.Controls.Add(Me.chkIncludeSID)
        Me.frFolders.Controls.Add(Me.chkIncludeMembership)
        Me.frFolders.Controls.Add(Me.AddServer)
        Me.frFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.frFolders.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.frFolders.Controls.Add(Me.cmdEditFolderSettings)
        Me.frFolders.Controls.Add(Me.txtFolderPath)
        Me.frFolders.Controls.Add(Me.cmdAddFolder)
        Me.frFolders.Controls.Add(Me.lvwFolders)
        Me.frFolders.Controls.Add(Me.Label1)
        Me.frFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.frFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frFolders.Location = New System.Drawing.Point(0, 85)
        Me.frFolders.Name = "frFolders"
        Me.frFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frFolders.Size = New System.Drawing.Size(691, 329)
        Me.frFolders.TabIndex = 87
        Me.frFolders.Text = "Domains/Servers: "
        'grdFolders
        Me.grdFolders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdFolders.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFolders.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdFolders.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.Location = New System.Drawing.Point(16, 8)
        Me.grdFolders.Name = "grdFolders"
        Me.grdFolders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdFolders.Size = New System.Drawing.Size(661, 230)
        Me.grdFolders.TabIndex = 174
        'lblExample
        Me.lblExample.AutoSize = True
        Me.lblExample.Location = New System.Drawing.Point(13, 49)
        Me.lblExample.Name = "lblExample"
        Me.lblExample.Size = New System.Drawing.Size(165, 14)
        Me.lblExample.TabIndex = 173
        Me.lblExample.Text = "e.g., \\srv.example or \\srv.example\Test folder"
        'chkIncludefiles
        Me.chkIncludefiles.AutoSize = True
        Me.chkIncludefiles.Location = New System.Drawing.Point(348, 281)
        Me.chkIncludefiles.Name = "chkIncludefiles"
        Me.chkIncludefiles.Size = New System.Drawing.Size(85, 18)
        Me.chkIncludefiles.TabIndex = 172
        Me.chkIncludefiles.Text = "Incl&ude Files"
        Me.chkIncludefiles.UseVisualStyleBackColor = True
        'chkIncludeMember
        Me.chkIncludeMember.AutoSize = True
        Me.chkIncludeMember.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMember.Location = New System.Drawing.Point(16, 279)
        Me.chkIncludeMember.Name = "chkIncludeMember"
        Me.chkIncludeMember.Size = New System.Drawing.Size(138, 17)
        Me.chkIncludeMember.TabIndex = 171
        Me.chkIncludeMember.Text = "I&nclude group members"
        Me.chkIncludeMember.UseVisualStyleBackColor = False
        'btnFilter
        Me.btnFilter.Enabled = False
        Me.btnFilter.Location = New System.Drawing.Point(379, 249)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(75, 23)
        Me.btnFilter.TabIndex = 169
        Me.btnFilter.Text = "A&ccounts..."
        Me.btnFilter.UseVisualStyleBackColor = True
        Me.btnFilter.Visible = False
        'btnCustomize
        Me.btnCustomize.Location = New System.Drawing.Point(570, 249)
        Me.btnCustomize.Name = "btnCustomize"
        Me.btnCustomize.Size = New System.Drawing.Size(107, 23)
        Me.btnCustomize.TabIndex = 170
        Me.btnCustomize.Text = "C&ustomize reports"
        Me.btnCustomize.UseVisualStyleBackColor = True
        Me.btnCustomize.Visible = False
        'chkSelectAllFolders
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(465, 255)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
        Me.chkSelectAllFolders.TabIndex = 167
        Me.chkSelectAllFolders.Text = "&Select all"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        Me.chkSelectAllFolders.Visible = False
        'chkFilterUsers
        Me.chkFilterUsers.AutoSize = True
        Me.chkFilterUsers.Location = New System.Drawing.Point(260, 252)
        Me.chkFilterUsers.Name = "chkFilterUsers"
        Me.chkFilterUsers.Size = New System.Drawing.Size(113, 18)
        Me.chkFilterUsers.TabIndex = 168
        Me.chkFilterUsers.Text = "E&xclude Accounts"
        Me.chkFilterUsers.UseVisualStyleBackColor = True
        Me.chkFilterUsers.Visible = False
        'chkExcludeInheritance
        Me.chkExcludeInheritance.AutoSize = True
        Me.chkExcludeInheritance.Location = New System.Drawing.Point(260, 307)
        Me.chkExcludeInheritance.Name = "chkExcludeInheritance"
        Me.chkExcludeInheritance.Size = New System.Drawing.Size(169, 18)
        Me.chkExcludeInheritance.TabIndex = 166
        Me.chkExcludeInheritance.Text = "Exclude &inherited permissions"
        Me.chkExcludeInheritance.UseVisualStyleBackColor = True
        'ValidateButton
        Me.ValidateButton.AutoSize = True
        Me.ValidateButton.BackColor = System.Drawing.SystemColors.Control
        Me.ValidateButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ValidateButton.FlatAppearance.BorderSize = 0
        Me.ValidateButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ValidateButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ValidateButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ValidateButton.Location = New System.Drawing.Point(432, 44)
        Me.ValidateButton.Name = "cmdShareProfileInfo"
        Me.ValidateButton.Size = New System.Drawing.Size(22, 22)
        Me.ValidateButton.TabIndex = 165
        Me.ValidateButton.UseVisualStyleBackColor = False
        'Label10
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(24, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(111, 13)
        Me.Label10.TabIndex = 80
        Me.Label10.Text = "Scan Profile (Shares):"
        'ScopeComboBox
        Me.ScopeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScopeComboBox.FormattingEnabled = True
        Me.ScopeComboBox.Location = New System.Drawing.Point(142, 44)
        Me.ScopeComboBox.Name = "cboSavedShareProfiles"
        Me.ScopeComboBox.Size = New System.Drawing.Size(281, 22)
        Me.ScopeComboBox.TabIndex = 79
        'FinishButton
        Me.FinishButton.Location = New System.Drawing.Point(502, 250)
        Me.FinishButton.Name = "cmdRemove"
        Me.FinishButton.Size = New System.Drawing.Size(62, 23)
        Me.FinishButton.TabIndex = 78
        Me.FinishButton.Text = "Re&move"
        Me.FinishButton.UseVisualStyleBackColor = True
        'chkIncludeSID
        Me.chkIncludeSID.AutoSize = True
        Me.chkIncludeSID.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeSID.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeSID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeSID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeSID.Location = New System.Drawing.Point(260, 279)
        Me.chkIncludeSID.Name = "chkIncludeSID"
        Me.chkIncludeSID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeSID.Size = New System.Drawing.Size(81, 17)
        Me.chkIncludeSID.TabIndex = 77
        Me.chkIncludeSID.Text = "Include &SID"
        Me.chkIncludeSID.UseVisualStyleBackColor = False
        'chkIncludeMembership
        Me.chkIncludeMembership.AutoSize = True
        Me.chkIncludeMembership.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeMembership.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeMembership.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMembership.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeMembership.Location = New System.Drawing.Point(16, 307)
        Me.chkIncludeMembership.Name = "chkIncludeMembership"
        Me.chkIncludeMembership.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeMembership.Size = New System.Drawing.Size(152, 17)
        Me.chkIncludeMembership.TabIndex = 76
        Me.chkIncludeMembership.Text = "Include &group membership"
        Me.chkIncludeMembership.UseVisualStyleBackColor = False
        'AddServer
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(551, 22)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(126, 23)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "B&rowse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        Me.AddServer.Visible = False
        'cmdImportFolderUNCPathFromFile
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(502, 279)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        'chkHideIdenticalPermissions
        Me.chkHideIdenticalPermissions.AutoSize = True
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(16, 245)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(208, 30)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same permissions as the parent f" & _
    "older"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        'cmdEditFolderSettings
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(570, 279)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
        Me.cmdEditFolderSettings.TabIndex = 41
        Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = True
        'txtFolderPath
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(16, 23)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(465, 21)
        Me.txtFolderPath.TabIndex = 35
        Me.txtFolderPath.Visible = False
        'cmdAddFolder
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(487, 22)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 36
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        Me.cmdAddFolder.Visible = False
        'lvwFolders
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(16, 72)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(661, 167)
        Me.lvwFolders.TabIndex = 37
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        Me.lvwFolders.Visible = False
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(13, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Server name or Shared Folder path in UNC format:"
        Me.Label1.Visible = False
        'lblInfo
        Me.lblInfo.BackColor = System.Drawing.Color.White
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(7, -2)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(94, 21)
        Me.lblInfo.TabIndex = 88
        Me.lblInfo.Text = "Step 2 of 3"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'fraReportSelection
        Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportSelection.Controls.Add(Me.OptionsGroup)
        Me.fraReportSelection.Controls.Add(Me.tvwBuiltinReport)
        Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReportSelection.Location = New System.Drawing.Point(0, 85)
        Me.fraReportSelection.Name = "fraReportSelection"
        Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportSelection.Size = New System.Drawing.Size(691, 329)
        Me.fraReportSelection.TabIndex = 86
        Me.fraReportSelection.Text = "Domains/Servers: "
        'OptionsGroup
        Me.OptionsGroup.Controls.Add(Me.FilterTextBox)
        Me.OptionsGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptionsGroup.Location = New System.Drawing.Point(522, 9)
        Me.OptionsGroup.Name = "grpDescription"
        Me.OptionsGroup.Size = New System.Drawing.Size(156, 316)
        Me.OptionsGroup.TabIndex = 27
        Me.OptionsGroup.TabStop = False
        Me.OptionsGroup.Text = "Description"
        'FilterTextBox
        Me.FilterTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.FilterTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterTextBox.Location = New System.Drawing.Point(3, 16)
        Me.FilterTextBox.Multiline = True
        Me.FilterTextBox.Name = "txtDescription"
        Me.FilterTextBox.ReadOnly = True
        Me.FilterTextBox.Size = New System.Drawing.Size(150, 297)
        Me.FilterTextBox.TabIndex = 26
        'tvwBuiltinReport
        Me.tvwBuiltinReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwBuiltinReport.HideSelection = False
        Me.tvwBuiltinReport.Indent = 20
        Me.tvwBuiltinReport.ItemHeight = 20
        Me.tvwBuiltinReport.Location = New System.Drawing.Point(10, 12)
        Me.tvwBuiltinReport.Name = "tvwBuiltinReport"
        Me.tvwBuiltinReport.Size = New System.Drawing.Size(506, 313)
        Me.tvwBuiltinReport.TabIndex = 25
        'NextButton
        Me.NextButton.Image = CType(resources.GetObject("cmdEditAccountProf.Image"), System.Drawing.Image)
        Me.NextButton.Location = New System.Drawing.Point(125, 432)
        Me.NextButton.Name = "cmdEditAccountProf"
        Me.NextButton.Size = New System.Drawing.Size(10, 10)
        Me.NextButton.TabIndex = 100
        Me.StatusToolTip.SetToolTip(Me.NextButton, "Edit Profile")
        Me.NextButton.UseVisualStyleBackColor = True
        Me.NextButton.Visible = False
        'StatusLabel
        Me.StatusLabel.Location = New System.Drawing.Point(145, 419)
        Me.StatusLabel.Name = "Label2"
        Me.StatusLabel.Size = New System.Drawing.Size(10, 10)
        Me.StatusLabel.TabIndex = 101
        Me.StatusLabel.Text = "Profile Name:"
        Me.StatusLabel.Visible = False
        'FooterIcon
        Me.FooterIcon.BackColor = System.Drawing.Color.White
        Me.FooterIcon.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.FooterIcon.Location = New System.Drawing.Point(612, 18)
        Me.FooterIcon.Name = "PictureBox2"
        Me.FooterIcon.Size = New System.Drawing.Size(41, 37)
        Me.FooterIcon.TabIndex = 16
        Me.FooterIcon.TabStop = False
        'HeaderIcon
        Me.HeaderIcon.BackColor = System.Drawing.Color.White
        Me.HeaderIcon.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderIcon.Location = New System.Drawing.Point(0, 0)
        Me.HeaderIcon.Name = "PictureBox1"
        Me.HeaderIcon.Size = New System.Drawing.Size(691, 76)
        Me.HeaderIcon.TabIndex = 12
        Me.HeaderIcon.TabStop = False
        'frmBRWizardForPermission
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(691, 451)
        Me.Controls.Add(Me.frFolders)
        Me.Controls.Add(Me.frSelectAccounts)
        Me.Controls.Add(Me.fraReportSelection)
        Me.Controls.Add(Me.frUserListServerSelection)
        Me.Controls.Add(Me.MainLayoutPanel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.PermissionComboBox)
        Me.Controls.Add(Me.frShareListServerSelection)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.lvwAccountsList)
        Me.Controls.Add(Me.cmdAddAccntToList)
        Me.Controls.Add(Me.ReadOnlyCheckBox)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.SettingsComboBox)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Frame12)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.FooterIcon)
        Me.Controls.Add(Me.SubtitleLabel)
        Me.Controls.Add(Me.HeaderIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBRWizardForPermission"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizardForPermission"
        Me.frUserListServerSelection.ResumeLayout(False)
        Me.frUserListServerSelection.PerformLayout()
        Me.ToolBar.ResumeLayout(False)
        Me.ToolBar.PerformLayout()
        Me.frShareListServerSelection.ResumeLayout(False)
        Me.frShareListServerSelection.PerformLayout()
        Me.frSelectAccounts.ResumeLayout(False)
        Me.frSelectAccounts.PerformLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        Me.frFolders.ResumeLayout(False)
        Me.frFolders.PerformLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraReportSelection.ResumeLayout(False)
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        CType(Me.FooterIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
