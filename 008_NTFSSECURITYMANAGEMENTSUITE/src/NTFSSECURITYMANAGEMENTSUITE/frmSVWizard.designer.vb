Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmSVWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSVWizard))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.SecondaryToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.ReportToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.fraReportSelection = New System.Windows.Forms.Panel()
        Me.SelectionGroupBox = New System.Windows.Forms.GroupBox()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.tvwSecurityReport = New System.Windows.Forms.TreeView()
        Me.frFolders = New System.Windows.Forms.Panel()
        Me.FolderGridView = New System.Windows.Forms.DataGridView()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.RunButton = New System.Windows.Forms.Button()
        Me.ShowAccessCheckBox = New System.Windows.Forms.CheckBox()
        Me.chkIncludeMember = New System.Windows.Forms.CheckBox()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.IncludeInheritedCheckBox = New System.Windows.Forms.CheckBox()
        Me.IncludeDenyCheckBox = New System.Windows.Forms.CheckBox()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ReportTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.SelectAllButton = New System.Windows.Forms.Button()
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
        Me.frSelectAccounts = New System.Windows.Forms.Panel()
        Me.AccountGridView = New System.Windows.Forms.DataGridView()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FolderLabel = New System.Windows.Forms.Label()
        Me.DomainComboBox = New System.Windows.Forms.ComboBox()
        Me.ClearSelectionButton = New System.Windows.Forms.Button()
        Me.SelectButton = New System.Windows.Forms.Button()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.AccountsLabel = New System.Windows.Forms.Label()
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.WarningPictureBox = New System.Windows.Forms.PictureBox()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.ButtonTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ScopeComboBox = New System.Windows.Forms.ComboBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lvwAccountsList = New System.Windows.Forms.ListView()
        Me.OutputFormatComboBox = New System.Windows.Forms.ComboBox()
        Me.fraReportSelection.SuspendLayout()
        Me.SelectionGroupBox.SuspendLayout()
        Me.frFolders.SuspendLayout()
        CType(Me.FolderGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frSelectAccounts.SuspendLayout()
        CType(Me.AccountGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WarningPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'img16by16
        '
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
        '
        'fraReportSelection
        '
        Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportSelection.Controls.Add(Me.SelectionGroupBox)
        Me.fraReportSelection.Controls.Add(Me.tvwSecurityReport)
        Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReportSelection.Location = New System.Drawing.Point(0, 85)
        Me.fraReportSelection.Name = "fraReportSelection"
        Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportSelection.Size = New System.Drawing.Size(691, 329)
        Me.fraReportSelection.TabIndex = 86
        Me.fraReportSelection.Text = "Domains/Servers: "
        '
        'SelectionGroupBox
        '
        Me.SelectionGroupBox.Controls.Add(Me.ReportNameTextBox)
        Me.SelectionGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SelectionGroupBox.Location = New System.Drawing.Point(522, 9)
        Me.SelectionGroupBox.Name = "grpDescription"
        Me.SelectionGroupBox.Size = New System.Drawing.Size(156, 316)
        Me.SelectionGroupBox.TabIndex = 27
        Me.SelectionGroupBox.TabStop = False
        Me.SelectionGroupBox.Text = "Description"
        '
        'ReportNameTextBox
        '
        Me.ReportNameTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ReportNameTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportNameTextBox.Location = New System.Drawing.Point(3, 16)
        Me.ReportNameTextBox.Multiline = True
        Me.ReportNameTextBox.Name = "txtDescription"
        Me.ReportNameTextBox.ReadOnly = True
        Me.ReportNameTextBox.Size = New System.Drawing.Size(150, 297)
        Me.ReportNameTextBox.TabIndex = 26
        '
        'tvwSecurityReport
        '
        Me.tvwSecurityReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSecurityReport.HideSelection = False
        Me.tvwSecurityReport.Indent = 20
        Me.tvwSecurityReport.ItemHeight = 20
        Me.tvwSecurityReport.Location = New System.Drawing.Point(10, 12)
        Me.tvwSecurityReport.Name = "tvwSecurityReport"
        Me.tvwSecurityReport.Size = New System.Drawing.Size(506, 313)
        Me.tvwSecurityReport.TabIndex = 25
        '
        'frFolders
        '
        Me.frFolders.BackColor = System.Drawing.SystemColors.Control
        Me.frFolders.Controls.Add(Me.FolderGridView)
        Me.frFolders.Controls.Add(Me.CountLabel)
        Me.frFolders.Controls.Add(Me.RunButton)
        Me.frFolders.Controls.Add(Me.ShowAccessCheckBox)
        Me.frFolders.Controls.Add(Me.chkIncludeMember)
        Me.frFolders.Controls.Add(Me.ApplyButton)
        Me.frFolders.Controls.Add(Me.BrowseButton)
        Me.frFolders.Controls.Add(Me.chkSelectAllFolders)
        Me.frFolders.Controls.Add(Me.IncludeInheritedCheckBox)
        Me.frFolders.Controls.Add(Me.IncludeDenyCheckBox)
        Me.frFolders.Controls.Add(Me.RefreshButton)
        Me.frFolders.Controls.Add(Me.Label10)
        Me.frFolders.Controls.Add(Me.ReportTypeComboBox)
        Me.frFolders.Controls.Add(Me.SelectAllButton)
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
        '
        'FolderGridView
        '
        Me.FolderGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.FolderGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.FolderGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FolderGridView.DefaultCellStyle = DataGridViewCellStyle6
        Me.FolderGridView.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.FolderGridView.Location = New System.Drawing.Point(16, 9)
        Me.FolderGridView.Name = "grdFolders"
        Me.FolderGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.FolderGridView.Size = New System.Drawing.Size(666, 231)
        Me.FolderGridView.TabIndex = 175
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Location = New System.Drawing.Point(13, 51)
        Me.CountLabel.Name = "lblExampleSharedFolder"
        Me.CountLabel.Size = New System.Drawing.Size(165, 14)
        Me.CountLabel.TabIndex = 174
        Me.CountLabel.Text = "e.g., \\fileserver.example or \\fileserver.example\Test folder"
        Me.CountLabel.Visible = False
        '
        'RunButton
        '
        Me.RunButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RunButton.Location = New System.Drawing.Point(550, 282)
        Me.RunButton.Name = "cmdFolderLevels"
        Me.RunButton.Size = New System.Drawing.Size(119, 23)
        Me.RunButton.TabIndex = 173
        Me.RunButton.Text = "&Set sub-folder levels"
        Me.RunButton.UseVisualStyleBackColor = True
        Me.RunButton.Visible = False
        '
        'ShowAccessCheckBox
        '
        Me.ShowAccessCheckBox.AutoSize = True
        Me.ShowAccessCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowAccessCheckBox.Location = New System.Drawing.Point(16, 249)
        Me.ShowAccessCheckBox.Name = "chkFiles"
        Me.ShowAccessCheckBox.Size = New System.Drawing.Size(189, 17)
        Me.ShowAccessCheckBox.TabIndex = 172
        Me.ShowAccessCheckBox.Text = "Include files &present inside folders"
        Me.ShowAccessCheckBox.UseVisualStyleBackColor = True
        '
        'chkIncludeMember
        '
        Me.chkIncludeMember.AutoSize = True
        Me.chkIncludeMember.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMember.Location = New System.Drawing.Point(16, 276)
        Me.chkIncludeMember.Name = "chkIncludeMember"
        Me.chkIncludeMember.Size = New System.Drawing.Size(139, 17)
        Me.chkIncludeMember.TabIndex = 171
        Me.chkIncludeMember.Text = "I&nclude Group members"
        Me.chkIncludeMember.UseVisualStyleBackColor = False
        '
        'ApplyButton
        '
        Me.ApplyButton.Enabled = False
        Me.ApplyButton.Location = New System.Drawing.Point(348, 249)
        Me.ApplyButton.Name = "btnFilter"
        Me.ApplyButton.Size = New System.Drawing.Size(75, 23)
        Me.ApplyButton.TabIndex = 169
        Me.ApplyButton.Text = "A&ccounts..."
        Me.ApplyButton.UseVisualStyleBackColor = True
        Me.ApplyButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(575, 249)
        Me.BrowseButton.Name = "btnCustomize"
        Me.BrowseButton.Size = New System.Drawing.Size(107, 23)
        Me.BrowseButton.TabIndex = 170
        Me.BrowseButton.Text = "C&ustomize reports"
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        '
        'chkSelectAllFolders
        '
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
        '
        'IncludeInheritedCheckBox
        '
        Me.IncludeInheritedCheckBox.AutoSize = True
        Me.IncludeInheritedCheckBox.Location = New System.Drawing.Point(233, 250)
        Me.IncludeInheritedCheckBox.Name = "chkFilterUsers"
        Me.IncludeInheritedCheckBox.Size = New System.Drawing.Size(113, 18)
        Me.IncludeInheritedCheckBox.TabIndex = 168
        Me.IncludeInheritedCheckBox.Text = "E&xclude Accounts"
        Me.IncludeInheritedCheckBox.UseVisualStyleBackColor = True
        Me.IncludeInheritedCheckBox.Visible = False
        '
        'IncludeDenyCheckBox
        '
        Me.IncludeDenyCheckBox.AutoSize = True
        Me.IncludeDenyCheckBox.Location = New System.Drawing.Point(454, 304)
        Me.IncludeDenyCheckBox.Name = "chkExcludeInheritance"
        Me.IncludeDenyCheckBox.Size = New System.Drawing.Size(169, 18)
        Me.IncludeDenyCheckBox.TabIndex = 166
        Me.IncludeDenyCheckBox.Text = "Exclude &inherited permissions"
        Me.IncludeDenyCheckBox.UseVisualStyleBackColor = True
        Me.IncludeDenyCheckBox.Visible = False
        '
        'RefreshButton
        '
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(432, 44)
        Me.RefreshButton.Name = "cmdShareProfileInfo"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 165
        Me.RefreshButton.UseVisualStyleBackColor = False
        Me.RefreshButton.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(25, 47)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(111, 13)
        Me.Label10.TabIndex = 80
        Me.Label10.Text = "Scan Profile (Shares):"
        Me.Label10.Visible = False
        '
        'ReportTypeComboBox
        '
        Me.ReportTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReportTypeComboBox.FormattingEnabled = True
        Me.ReportTypeComboBox.Location = New System.Drawing.Point(142, 44)
        Me.ReportTypeComboBox.Name = "cboSavedShareProfiles"
        Me.ReportTypeComboBox.Size = New System.Drawing.Size(281, 22)
        Me.ReportTypeComboBox.TabIndex = 79
        Me.ReportTypeComboBox.Visible = False
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(622, 135)
        Me.SelectAllButton.Name = "cmdRemove"
        Me.SelectAllButton.Size = New System.Drawing.Size(62, 23)
        Me.SelectAllButton.TabIndex = 78
        Me.SelectAllButton.Text = "Re&move"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        Me.SelectAllButton.Visible = False
        '
        'chkIncludeSID
        '
        Me.chkIncludeSID.AutoSize = True
        Me.chkIncludeSID.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeSID.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeSID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeSID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeSID.Location = New System.Drawing.Point(233, 279)
        Me.chkIncludeSID.Name = "chkIncludeSID"
        Me.chkIncludeSID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeSID.Size = New System.Drawing.Size(81, 17)
        Me.chkIncludeSID.TabIndex = 77
        Me.chkIncludeSID.Text = "Include &SID"
        Me.chkIncludeSID.UseVisualStyleBackColor = False
        Me.chkIncludeSID.Visible = False
        '
        'chkIncludeMembership
        '
        Me.chkIncludeMembership.AutoSize = True
        Me.chkIncludeMembership.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeMembership.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeMembership.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMembership.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeMembership.Location = New System.Drawing.Point(232, 309)
        Me.chkIncludeMembership.Name = "chkIncludeMembership"
        Me.chkIncludeMembership.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeMembership.Size = New System.Drawing.Size(209, 17)
        Me.chkIncludeMembership.TabIndex = 76
        Me.chkIncludeMembership.Text = "Include &group membership information"
        Me.chkIncludeMembership.UseVisualStyleBackColor = False
        Me.chkIncludeMembership.Visible = False
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(550, 24)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(132, 23)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "&Browse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        Me.AddServer.Visible = False
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(622, 104)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        Me.cmdImportFolderUNCPathFromFile.Visible = False
        '
        'chkHideIdenticalPermissions
        '
        Me.chkHideIdenticalPermissions.AutoSize = True
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(16, 297)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(208, 30)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        Me.chkHideIdenticalPermissions.Visible = False
        '
        'cmdEditFolderSettings
        '
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(557, 279)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
        Me.cmdEditFolderSettings.TabIndex = 41
        Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = True
        Me.cmdEditFolderSettings.Visible = False
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(16, 25)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(462, 21)
        Me.txtFolderPath.TabIndex = 35
        Me.txtFolderPath.Visible = False
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(484, 24)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 36
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        Me.cmdAddFolder.Visible = False
        '
        'lvwFolders
        '
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(16, 72)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(600, 167)
        Me.lvwFolders.TabIndex = 37
        Me.lvwFolders.UseCompatibleStateImageBehavior = False
        Me.lvwFolders.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(13, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Server name or Shared Folder path in UNC format:"
        Me.Label1.Visible = False
        '
        'frSelectAccounts
        '
        Me.frSelectAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.frSelectAccounts.Controls.Add(Me.AccountGridView)
        Me.frSelectAccounts.Controls.Add(Me.HintLabel)
        Me.frSelectAccounts.Controls.Add(Me.AddAccountButton)
        Me.frSelectAccounts.Controls.Add(Me.ClearButton)
        Me.frSelectAccounts.Controls.Add(Me.StatusLabel)
        Me.frSelectAccounts.Controls.Add(Me.FolderLabel)
        Me.frSelectAccounts.Controls.Add(Me.DomainComboBox)
        Me.frSelectAccounts.Controls.Add(Me.ClearSelectionButton)
        Me.frSelectAccounts.Controls.Add(Me.SelectButton)
        Me.frSelectAccounts.Controls.Add(Me.HelpButton)
        Me.frSelectAccounts.Controls.Add(Me.SearchTextBox)
        Me.frSelectAccounts.Controls.Add(Me.AccountsLabel)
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
        '
        'AccountGridView
        '
        Me.AccountGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AccountGridView.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.AccountGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.AccountGridView.DefaultCellStyle = DataGridViewCellStyle7
        Me.AccountGridView.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.AccountGridView.Location = New System.Drawing.Point(16, 9)
        Me.AccountGridView.Name = "grdSelectedAccounts"
        Me.AccountGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AccountGridView.Size = New System.Drawing.Size(669, 316)
        Me.AccountGridView.TabIndex = 166
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(90, 38)
        Me.HintLabel.Name = "lblExampleSelectedAccounts"
        Me.HintLabel.Size = New System.Drawing.Size(298, 56)
        Me.HintLabel.TabIndex = 165
        Me.HintLabel.Text = resources.GetString("lblExampleSelectedAccounts.Text")
        Me.HintLabel.Visible = False
        '
        'AddAccountButton
        '
        Me.AddAccountButton.AutoSize = True
        Me.AddAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddAccountButton.FlatAppearance.BorderSize = 0
        Me.AddAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddAccountButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddAccountButton.Location = New System.Drawing.Point(465, 80)
        Me.AddAccountButton.Name = "Button1"
        Me.AddAccountButton.Size = New System.Drawing.Size(22, 22)
        Me.AddAccountButton.TabIndex = 164
        Me.AddAccountButton.UseVisualStyleBackColor = False
        Me.AddAccountButton.Visible = False
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(615, 150)
        Me.ClearButton.Name = "cmdReset"
        Me.ClearButton.Size = New System.Drawing.Size(70, 25)
        Me.ClearButton.TabIndex = 163
        Me.ClearButton.Text = "Re&set"
        Me.ClearButton.UseVisualStyleBackColor = True
        Me.ClearButton.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(17, 52)
        Me.StatusLabel.Name = "Label8"
        Me.StatusLabel.Size = New System.Drawing.Size(154, 14)
        Me.StatusLabel.TabIndex = 162
        Me.StatusLabel.Text = "Accounts from domain\server:"
        Me.StatusLabel.Visible = False
        '
        'FolderLabel
        '
        Me.FolderLabel.AutoSize = True
        Me.FolderLabel.Location = New System.Drawing.Point(12, 15)
        Me.FolderLabel.Name = "Label7"
        Me.FolderLabel.Size = New System.Drawing.Size(80, 14)
        Me.FolderLabel.TabIndex = 161
        Me.FolderLabel.Text = "Account name:"
        Me.FolderLabel.Visible = False
        '
        'DomainComboBox
        '
        Me.DomainComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DomainComboBox.FormattingEnabled = True
        Me.DomainComboBox.Location = New System.Drawing.Point(250, 77)
        Me.DomainComboBox.Name = "cboSavedUserProfiiles"
        Me.DomainComboBox.Size = New System.Drawing.Size(199, 22)
        Me.DomainComboBox.TabIndex = 158
        Me.DomainComboBox.Visible = False
        '
        'ClearSelectionButton
        '
        Me.ClearSelectionButton.Location = New System.Drawing.Point(532, 10)
        Me.ClearSelectionButton.Name = "cmdBrowse"
        Me.ClearSelectionButton.Size = New System.Drawing.Size(147, 23)
        Me.ClearSelectionButton.TabIndex = 92
        Me.ClearSelectionButton.Text = "B&rowse and Select..."
        Me.ClearSelectionButton.UseVisualStyleBackColor = True
        Me.ClearSelectionButton.Visible = False
        '
        'SelectButton
        '
        Me.SelectButton.AutoSize = True
        Me.SelectButton.BackColor = System.Drawing.SystemColors.Control
        Me.SelectButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectButton.FlatAppearance.BorderSize = 0
        Me.SelectButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SelectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SelectButton.Image = CType(resources.GetObject("cmdInfoHelp.Image"), System.Drawing.Image)
        Me.SelectButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SelectButton.Location = New System.Drawing.Point(465, 44)
        Me.SelectButton.Name = "cmdInfoHelp"
        Me.SelectButton.Size = New System.Drawing.Size(22, 22)
        Me.SelectButton.TabIndex = 91
        Me.SelectButton.UseVisualStyleBackColor = False
        Me.SelectButton.Visible = False
        '
        'HelpButton
        '
        Me.HelpButton.Image = CType(resources.GetObject("cmdSpecifyAccountName.Image"), System.Drawing.Image)
        Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.HelpButton.Location = New System.Drawing.Point(465, 10)
        Me.HelpButton.Name = "cmdSpecifyAccountName"
        Me.HelpButton.Size = New System.Drawing.Size(62, 23)
        Me.HelpButton.TabIndex = 90
        Me.HelpButton.Text = "A&dd"
        Me.HelpButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.HelpButton.UseVisualStyleBackColor = True
        Me.HelpButton.Visible = False
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(93, 12)
        Me.SearchTextBox.Name = "txtSpecifyAccountName"
        Me.SearchTextBox.Size = New System.Drawing.Size(366, 20)
        Me.SearchTextBox.TabIndex = 89
        Me.SearchTextBox.Visible = False
        '
        'AccountsLabel
        '
        Me.AccountsLabel.AutoSize = True
        Me.AccountsLabel.Location = New System.Drawing.Point(16, 80)
        Me.AccountsLabel.Name = "lblSpecifyAccountName"
        Me.AccountsLabel.Size = New System.Drawing.Size(228, 14)
        Me.AccountsLabel.TabIndex = 88
        Me.AccountsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.AccountsLabel.Visible = False
        '
        'cmdRemoveAccntFromList
        '
        Me.cmdRemoveAccntFromList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveAccntFromList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveAccntFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveAccntFromList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(615, 119)
        Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
        Me.cmdRemoveAccntFromList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(70, 25)
        Me.cmdRemoveAccntFromList.TabIndex = 34
        Me.cmdRemoveAccntFromList.Text = "Re&move"
        Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = True
        Me.cmdRemoveAccntFromList.Visible = False
        '
        'lvwSelectedAccounts
        '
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
        '
        'Label6
        '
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
        Me.Label6.Visible = False
        '
        'WarningPictureBox
        '
        Me.WarningPictureBox.BackColor = System.Drawing.Color.White
        Me.WarningPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.WarningPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.WarningPictureBox.Name = "PictureBox1"
        Me.WarningPictureBox.Size = New System.Drawing.Size(691, 76)
        Me.WarningPictureBox.TabIndex = 88
        Me.WarningPictureBox.TabStop = False
        '
        'InfoLabel
        '
        Me.InfoLabel.BackColor = System.Drawing.Color.White
        Me.InfoLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(20, 18)
        Me.InfoLabel.Name = "lblDescription"
        Me.InfoLabel.Size = New System.Drawing.Size(586, 58)
        Me.InfoLabel.TabIndex = 15
        Me.InfoLabel.Text = "Label2"
        '
        'IconPictureBox
        '
        Me.IconPictureBox.BackColor = System.Drawing.Color.White
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(612, 18)
        Me.IconPictureBox.Name = "PictureBox2"
        Me.IconPictureBox.Size = New System.Drawing.Size(41, 37)
        Me.IconPictureBox.TabIndex = 89
        Me.IconPictureBox.TabStop = False
        '
        'ButtonTableLayout
        '
        Me.ButtonTableLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonTableLayout.ColumnCount = 1
        Me.ButtonTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.Location = New System.Drawing.Point(0, 416)
        Me.ButtonTableLayout.Name = "Sep2"
        Me.ButtonTableLayout.RowCount = 1
        Me.ButtonTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonTableLayout.Size = New System.Drawing.Size(689, 3)
        Me.ButtonTableLayout.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(20, 424)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(10, 10)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "To view only a desired set of accounts, select the account type using the checkbo" & _
            "xes given below and then click Refresh Accounts."
        Me.Label3.Visible = False
        '
        'cmdCancel
        '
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
        '
        'cmdOK
        '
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
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(612, 423)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ScopeComboBox
        '
        Me.ScopeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScopeComboBox.FormattingEnabled = True
        Me.ScopeComboBox.Location = New System.Drawing.Point(161, 421)
        Me.ScopeComboBox.Name = "cboSavedProfiles"
        Me.ScopeComboBox.Size = New System.Drawing.Size(10, 21)
        Me.ScopeComboBox.TabIndex = 88
        Me.ScopeComboBox.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.White
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(7, -2)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(85, 21)
        Me.lblInfo.TabIndex = 88
        Me.lblInfo.Text = "Step 2 of 3"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(79, -2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 14
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MainTableLayout
        '
        Me.MainTableLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.Location = New System.Drawing.Point(0, 79)
        Me.MainTableLayout.Name = "Sep1"
        Me.MainTableLayout.RowCount = 1
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(685, 3)
        Me.MainTableLayout.TabIndex = 13
        '
        'lvwAccountsList
        '
        Me.lvwAccountsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAccountsList.LabelEdit = True
        Me.lvwAccountsList.Location = New System.Drawing.Point(70, 422)
        Me.lvwAccountsList.Name = "lvwAccountsList"
        Me.lvwAccountsList.Size = New System.Drawing.Size(10, 10)
        Me.lvwAccountsList.TabIndex = 31
        Me.lvwAccountsList.UseCompatibleStateImageBehavior = False
        Me.lvwAccountsList.Visible = False
        '
        'OutputFormatComboBox
        '
        Me.OutputFormatComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutputFormatComboBox.FormattingEnabled = True
        Me.OutputFormatComboBox.Location = New System.Drawing.Point(214, 426)
        Me.OutputFormatComboBox.Name = "cboSavedAccProfile"
        Me.OutputFormatComboBox.Size = New System.Drawing.Size(10, 21)
        Me.OutputFormatComboBox.TabIndex = 99
        Me.OutputFormatComboBox.Visible = False
        '
        'frmSVWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 451)
        Me.Controls.Add(Me.frSelectAccounts)
        Me.Controls.Add(Me.frFolders)
        Me.Controls.Add(Me.OutputFormatComboBox)
        Me.Controls.Add(Me.lvwAccountsList)
        Me.Controls.Add(Me.MainTableLayout)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.ScopeComboBox)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonTableLayout)
        Me.Controls.Add(Me.IconPictureBox)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.WarningPictureBox)
        Me.Controls.Add(Me.fraReportSelection)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSVWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Security Vulnerabilities"
        Me.fraReportSelection.ResumeLayout(False)
        Me.SelectionGroupBox.ResumeLayout(False)
        Me.SelectionGroupBox.PerformLayout()
        Me.frFolders.ResumeLayout(False)
        Me.frFolders.PerformLayout()
        CType(Me.FolderGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frSelectAccounts.ResumeLayout(False)
        Me.frSelectAccounts.PerformLayout()
        CType(Me.AccountGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WarningPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
