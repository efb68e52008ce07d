Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDACWizardForPermission))
        Dim DataGridViewCellStyle33 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle34 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle35 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle36 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.frUserListServerSelection = New System.Windows.Forms.Panel()
        Me.LabelHint = New System.Windows.Forms.Label()
        Me.CmbDomain = New System.Windows.Forms.ComboBox()
        Me.ToolBarMain = New System.Windows.Forms.ToolStrip()
        Me.ToolBarSave = New System.Windows.Forms.ToolStripButton()
        Me._cmdReset = New System.Windows.Forms.Button()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me._cmdSkip = New System.Windows.Forms.Button()
        Me.RadioOptionThree = New System.Windows.Forms.RadioButton()
        Me._cmdBack = New System.Windows.Forms.Button()
        Me._cmdNext = New System.Windows.Forms.Button()
        Me.RadioOptionOne = New System.Windows.Forms.RadioButton()
        Me.RadioOptionTwo = New System.Windows.Forms.RadioButton()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.lblUserSelection = New System.Windows.Forms.Label()
        Me.CmbAccountType = New System.Windows.Forms.ComboBox()
        Me.CmbSharePermission = New System.Windows.Forms.ComboBox()
        Me.frShareListServerSelection = New System.Windows.Forms.Panel()
        Me.tvwSharedFolderListServers = New System.Windows.Forms.TreeView()
        Me.lblShareSelection = New System.Windows.Forms.Label()
        Me.frSelectAccounts = New System.Windows.Forms.Panel()
        Me.UserGrid = New System.Windows.Forms.DataGridView()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me._cmdMoveDown = New System.Windows.Forms.Button()
        Me._cmdMoveUp = New System.Windows.Forms.Button()
        Me.LabelSummary = New System.Windows.Forms.Label()
        Me.LabelCount = New System.Windows.Forms.Label()
        Me.CmbTargetType = New System.Windows.Forms.ComboBox()
        Me._cmdRefresh = New System.Windows.Forms.Button()
        Me._cmdApplyPermissions = New System.Windows.Forms.Button()
        Me._cmdShowHelp = New System.Windows.Forms.Button()
        Me._txtServerName = New System.Windows.Forms.TextBox()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me._chkAllowInheritance = New System.Windows.Forms.CheckBox()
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
        Me.FolderLabel = New System.Windows.Forms.Label()
        Me.FolderGrid = New System.Windows.Forms.DataGridView()
        Me._cmdCancelScan = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CmbInheritance = New System.Windows.Forms.ComboBox()
        Me._cmdEditSecurity = New System.Windows.Forms.Button()
        Me.chkIncludeSID = New System.Windows.Forms.CheckBox()
        Me.chkIncludeMembership = New System.Windows.Forms.CheckBox()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.fraReportSelection = New System.Windows.Forms.Panel()
        Me.GroupPermissions = New System.Windows.Forms.GroupBox()
        Me._txtAccountFilter = New System.Windows.Forms.TextBox()
        Me.tvwBuiltinReport = New System.Windows.Forms.TreeView()
        Me.ToolTipHints = New System.Windows.Forms.ToolTip(Me._components)
        Me.AddButton = New System.Windows.Forms.Button()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.ToolTipHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me._cmdRetry = New System.Windows.Forms.Button()
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox()
        Me.ToolTipFolder = New System.Windows.Forms.ToolTip(Me._components)
        Me.SelectionLabel = New System.Windows.Forms.Label()
        Me.fraServer = New System.Windows.Forms.Panel()
        Me.ServerGrid = New System.Windows.Forms.DataGridView()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ActionButton = New System.Windows.Forms.Button()
        Me.ReportComboBox = New System.Windows.Forms.ComboBox()
        Me.optDomServers0 = New System.Windows.Forms.RadioButton()
        Me.optDomServers2 = New System.Windows.Forms.RadioButton()
        Me.optDomServers1 = New System.Windows.Forms.RadioButton()
        Me.tvwDomServers = New System.Windows.Forms.TreeView()
        Me.frUserListServerSelection.SuspendLayout()
        Me.ToolBarMain.SuspendLayout()
        Me.frShareListServerSelection.SuspendLayout()
        Me.frSelectAccounts.SuspendLayout()
        CType(Me.UserGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame12.SuspendLayout()
        Me.frFolders.SuspendLayout()
        CType(Me.FolderGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraReportSelection.SuspendLayout()
        Me.GroupPermissions.SuspendLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraServer.SuspendLayout()
        CType(Me.ServerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainLayoutPanel
        '
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 1
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 79)
        Me.MainLayoutPanel.Name = "Sep1"
        Me.MainLayoutPanel.RowCount = 1
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(682, 3)
        Me.MainLayoutPanel.TabIndex = 13
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.White
        Me.HeaderLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(20, 18)
        Me.HeaderLabel.Name = "lblDescription"
        Me.HeaderLabel.Size = New System.Drawing.Size(586, 58)
        Me.HeaderLabel.TabIndex = 15
        Me.HeaderLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(80, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 14
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 416)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(689, 3)
        Me.ButtonLayoutPanel.TabIndex = 17
        '
        'frUserListServerSelection
        '
        Me.frUserListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.frUserListServerSelection.Controls.Add(Me.LabelHint)
        Me.frUserListServerSelection.Controls.Add(Me.CmbDomain)
        Me.frUserListServerSelection.Controls.Add(Me.ToolBarMain)
        Me.frUserListServerSelection.Controls.Add(Me._cmdReset)
        Me.frUserListServerSelection.Controls.Add(Me.LabelDescription)
        Me.frUserListServerSelection.Controls.Add(Me._cmdSkip)
        Me.frUserListServerSelection.Controls.Add(Me.RadioOptionThree)
        Me.frUserListServerSelection.Controls.Add(Me._cmdBack)
        Me.frUserListServerSelection.Controls.Add(Me._cmdNext)
        Me.frUserListServerSelection.Controls.Add(Me.RadioOptionOne)
        Me.frUserListServerSelection.Controls.Add(Me.RadioOptionTwo)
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
        '
        'LabelHint
        '
        Me.LabelHint.AutoSize = True
        Me.LabelHint.Location = New System.Drawing.Point(20, 11)
        Me.LabelHint.Name = "Label5"
        Me.LabelHint.Size = New System.Drawing.Size(81, 14)
        Me.LabelHint.TabIndex = 106
        Me.LabelHint.Text = "Select a option:"
        '
        'CmbDomain
        '
        Me.CmbDomain.FormattingEnabled = True
        Me.CmbDomain.Location = New System.Drawing.Point(113, 8)
        Me.CmbDomain.Name = "ComboBox1"
        Me.CmbDomain.Size = New System.Drawing.Size(226, 22)
        Me.CmbDomain.TabIndex = 105
        '
        'ToolBarMain
        '
        Me.ToolBarMain.AutoSize = False
        Me.ToolBarMain.CanOverflow = False
        Me.ToolBarMain.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBarMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBarMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolBarSave})
        Me.ToolBarMain.Location = New System.Drawing.Point(457, 27)
        Me.ToolBarMain.Name = "tsAdd"
        Me.ToolBarMain.Size = New System.Drawing.Size(91, 20)
        Me.ToolBarMain.TabIndex = 104
        Me.ToolBarMain.Text = "ToolStrip1"
        '
        'ToolBarSave
        '
        Me.ToolBarSave.Image = CType(resources.GetObject("tsbAddDomain.Image"), System.Drawing.Image)
        Me.ToolBarSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolBarSave.Name = "tsbAddDomain"
        Me.ToolBarSave.Size = New System.Drawing.Size(99, 17)
        Me.ToolBarSave.Text = "Add Domains"
        '
        '_cmdReset
        '
        Me._cmdReset.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me._cmdReset.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me._cmdReset.Location = New System.Drawing.Point(661, 192)
        Me._cmdReset.Name = "cmdAddDomain"
        Me._cmdReset.Size = New System.Drawing.Size(10, 19)
        Me._cmdReset.TabIndex = 103
        Me._cmdReset.Text = "Add Domains"
        Me._cmdReset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._cmdReset.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._cmdReset.UseVisualStyleBackColor = True
        Me._cmdReset.Visible = False
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(664, 229)
        Me.LabelDescription.Name = "Label4"
        Me.LabelDescription.Size = New System.Drawing.Size(10, 10)
        Me.LabelDescription.TabIndex = 102
        Me.LabelDescription.Text = "Profile Name:"
        Me.LabelDescription.Visible = False
        '
        '_cmdSkip
        '
        Me._cmdSkip.Image = CType(resources.GetObject("cmdNewAccountProf.Image"), System.Drawing.Image)
        Me._cmdSkip.Location = New System.Drawing.Point(668, 295)
        Me._cmdSkip.Name = "cmdNewAccountProf"
        Me._cmdSkip.Size = New System.Drawing.Size(10, 10)
        Me._cmdSkip.TabIndex = 99
        Me.ToolTipHelp.SetToolTip(Me._cmdSkip, "New Profile")
        Me._cmdSkip.UseVisualStyleBackColor = True
        Me._cmdSkip.Visible = False
        '
        'RadioOptionThree
        '
        Me.RadioOptionThree.Location = New System.Drawing.Point(660, 254)
        Me.RadioOptionThree.Name = "optProfUserGroup"
        Me.RadioOptionThree.Size = New System.Drawing.Size(11, 18)
        Me.RadioOptionThree.TabIndex = 97
        Me.RadioOptionThree.TabStop = True
        Me.RadioOptionThree.Text = "Select a Scan Profile (Users / Groups)"
        Me.RadioOptionThree.UseVisualStyleBackColor = True
        Me.RadioOptionThree.Visible = False
        '
        '_cmdBack
        '
        Me._cmdBack.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me._cmdBack.Location = New System.Drawing.Point(667, 244)
        Me._cmdBack.Name = "cmdEditProfile"
        Me._cmdBack.Size = New System.Drawing.Size(10, 10)
        Me._cmdBack.TabIndex = 90
        Me.ToolTipHelp.SetToolTip(Me._cmdBack, "Edit Profile")
        Me._cmdBack.UseVisualStyleBackColor = True
        Me._cmdBack.Visible = False
        '
        '_cmdNext
        '
        Me._cmdNext.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me._cmdNext.Location = New System.Drawing.Point(664, 176)
        Me._cmdNext.Name = "cmdNewProfile"
        Me._cmdNext.Size = New System.Drawing.Size(10, 10)
        Me._cmdNext.TabIndex = 89
        Me.ToolTipHelp.SetToolTip(Me._cmdNext, "New Profile")
        Me._cmdNext.UseVisualStyleBackColor = True
        Me._cmdNext.Visible = False
        '
        'RadioOptionOne
        '
        Me.RadioOptionOne.Location = New System.Drawing.Point(664, 217)
        Me.RadioOptionOne.Name = "optProfComputer"
        Me.RadioOptionOne.Size = New System.Drawing.Size(10, 18)
        Me.RadioOptionOne.TabIndex = 87
        Me.RadioOptionOne.Text = "Select a Scan Profile (Computers)"
        Me.RadioOptionOne.UseVisualStyleBackColor = True
        Me.RadioOptionOne.Visible = False
        '
        'RadioOptionTwo
        '
        Me.RadioOptionTwo.Checked = True
        Me.RadioOptionTwo.Location = New System.Drawing.Point(659, 36)
        Me.RadioOptionTwo.Name = "optSelectServer"
        Me.RadioOptionTwo.Size = New System.Drawing.Size(10, 10)
        Me.RadioOptionTwo.TabIndex = 86
        Me.RadioOptionTwo.TabStop = True
        Me.RadioOptionTwo.Text = "Select a server to view all the available accounts"
        Me.RadioOptionTwo.UseVisualStyleBackColor = True
        Me.RadioOptionTwo.Visible = False
        '
        'tvwUserListServers
        '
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
        'tvwSelected
        '
        Me.tvwSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 20
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(629, 201)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(10, 10)
        Me.tvwSelected.TabIndex = 84
        Me.tvwSelected.Visible = False
        '
        'lblUserSelection
        '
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
        '
        'CmbAccountType
        '
        Me.CmbAccountType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbAccountType.FormattingEnabled = True
        Me.CmbAccountType.Location = New System.Drawing.Point(193, 428)
        Me.CmbAccountType.Name = "cboSavedAccProfile"
        Me.CmbAccountType.Size = New System.Drawing.Size(10, 21)
        Me.CmbAccountType.TabIndex = 98
        Me.CmbAccountType.Visible = False
        '
        'CmbSharePermission
        '
        Me.CmbSharePermission.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSharePermission.FormattingEnabled = True
        Me.CmbSharePermission.Location = New System.Drawing.Point(161, 421)
        Me.CmbSharePermission.Name = "cboSavedProfiles"
        Me.CmbSharePermission.Size = New System.Drawing.Size(10, 21)
        Me.CmbSharePermission.TabIndex = 88
        Me.CmbSharePermission.Visible = False
        '
        'frShareListServerSelection
        '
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
        '
        'tvwSharedFolderListServers
        '
        Me.tvwSharedFolderListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSharedFolderListServers.Indent = 20
        Me.tvwSharedFolderListServers.Location = New System.Drawing.Point(13, 36)
        Me.tvwSharedFolderListServers.Name = "tvwSharedFolderListServers"
        Me.tvwSharedFolderListServers.Size = New System.Drawing.Size(268, 266)
        Me.tvwSharedFolderListServers.TabIndex = 25
        '
        'lblShareSelection
        '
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
        '
        'frSelectAccounts
        '
        Me.frSelectAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.frSelectAccounts.Controls.Add(Me.UserGrid)
        Me.frSelectAccounts.Controls.Add(Me.StatusLabel)
        Me.frSelectAccounts.Controls.Add(Me._cmdMoveDown)
        Me.frSelectAccounts.Controls.Add(Me._cmdMoveUp)
        Me.frSelectAccounts.Controls.Add(Me.LabelSummary)
        Me.frSelectAccounts.Controls.Add(Me.LabelCount)
        Me.frSelectAccounts.Controls.Add(Me.CmbTargetType)
        Me.frSelectAccounts.Controls.Add(Me._cmdRefresh)
        Me.frSelectAccounts.Controls.Add(Me._cmdApplyPermissions)
        Me.frSelectAccounts.Controls.Add(Me._cmdShowHelp)
        Me.frSelectAccounts.Controls.Add(Me._txtServerName)
        Me.frSelectAccounts.Controls.Add(Me.LabelStatus)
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
        'UserGrid
        '
        Me.UserGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.UserGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.UserGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle33.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle33.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle33.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle33.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle33.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle33.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle33.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.UserGrid.DefaultCellStyle = DataGridViewCellStyle33
        Me.UserGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.UserGrid.Location = New System.Drawing.Point(10, 9)
        Me.UserGrid.Name = "grdSelectedAccounts"
        Me.UserGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.UserGrid.Size = New System.Drawing.Size(672, 316)
        Me.UserGrid.TabIndex = 166
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(94, 44)
        Me.StatusLabel.Name = "lblExampleSelectedAccounts"
        Me.StatusLabel.Size = New System.Drawing.Size(298, 56)
        Me.StatusLabel.TabIndex = 165
        Me.StatusLabel.Text = resources.GetString("lblExampleSelectedAccounts.Text")
        Me.StatusLabel.Visible = False
        '
        '_cmdMoveDown
        '
        Me._cmdMoveDown.AutoSize = True
        Me._cmdMoveDown.BackColor = System.Drawing.SystemColors.Control
        Me._cmdMoveDown.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdMoveDown.FlatAppearance.BorderSize = 0
        Me._cmdMoveDown.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdMoveDown.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me._cmdMoveDown.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdMoveDown.Location = New System.Drawing.Point(465, 80)
        Me._cmdMoveDown.Name = "Button1"
        Me._cmdMoveDown.Size = New System.Drawing.Size(22, 22)
        Me._cmdMoveDown.TabIndex = 164
        Me._cmdMoveDown.UseVisualStyleBackColor = False
        Me._cmdMoveDown.Visible = False
        '
        '_cmdMoveUp
        '
        Me._cmdMoveUp.Location = New System.Drawing.Point(615, 150)
        Me._cmdMoveUp.Name = "cmdReset"
        Me._cmdMoveUp.Size = New System.Drawing.Size(70, 25)
        Me._cmdMoveUp.TabIndex = 163
        Me._cmdMoveUp.Text = "Re&set"
        Me._cmdMoveUp.UseVisualStyleBackColor = True
        Me._cmdMoveUp.Visible = False
        '
        'LabelSummary
        '
        Me.LabelSummary.AutoSize = True
        Me.LabelSummary.Location = New System.Drawing.Point(17, 64)
        Me.LabelSummary.Name = "Label8"
        Me.LabelSummary.Size = New System.Drawing.Size(154, 14)
        Me.LabelSummary.TabIndex = 162
        Me.LabelSummary.Text = "Accounts from domain\server:"
        Me.LabelSummary.Visible = False
        '
        'LabelCount
        '
        Me.LabelCount.AutoSize = True
        Me.LabelCount.Location = New System.Drawing.Point(16, 19)
        Me.LabelCount.Name = "Label7"
        Me.LabelCount.Size = New System.Drawing.Size(83, 14)
        Me.LabelCount.TabIndex = 161
        Me.LabelCount.Text = "Account name :"
        Me.LabelCount.Visible = False
        '
        'CmbTargetType
        '
        Me.CmbTargetType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTargetType.FormattingEnabled = True
        Me.CmbTargetType.Location = New System.Drawing.Point(250, 77)
        Me.CmbTargetType.Name = "cboSavedUserProfiiles"
        Me.CmbTargetType.Size = New System.Drawing.Size(199, 22)
        Me.CmbTargetType.TabIndex = 158
        Me.CmbTargetType.Visible = False
        '
        '_cmdRefresh
        '
        Me._cmdRefresh.Location = New System.Drawing.Point(538, 12)
        Me._cmdRefresh.Name = "cmdBrowse"
        Me._cmdRefresh.Size = New System.Drawing.Size(137, 23)
        Me._cmdRefresh.TabIndex = 92
        Me._cmdRefresh.Text = "B&rowse and Select..."
        Me._cmdRefresh.UseVisualStyleBackColor = True
        Me._cmdRefresh.Visible = False
        '
        '_cmdApplyPermissions
        '
        Me._cmdApplyPermissions.AutoSize = True
        Me._cmdApplyPermissions.BackColor = System.Drawing.SystemColors.Control
        Me._cmdApplyPermissions.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdApplyPermissions.FlatAppearance.BorderSize = 0
        Me._cmdApplyPermissions.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdApplyPermissions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdApplyPermissions.Image = CType(resources.GetObject("cmdInfoHelp.Image"), System.Drawing.Image)
        Me._cmdApplyPermissions.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdApplyPermissions.Location = New System.Drawing.Point(477, 47)
        Me._cmdApplyPermissions.Name = "cmdInfoHelp"
        Me._cmdApplyPermissions.Size = New System.Drawing.Size(22, 22)
        Me._cmdApplyPermissions.TabIndex = 91
        Me._cmdApplyPermissions.UseVisualStyleBackColor = False
        Me._cmdApplyPermissions.Visible = False
        '
        '_cmdShowHelp
        '
        Me._cmdShowHelp.Image = CType(resources.GetObject("cmdSpecifyAccountName.Image"), System.Drawing.Image)
        Me._cmdShowHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._cmdShowHelp.Location = New System.Drawing.Point(481, 13)
        Me._cmdShowHelp.Name = "cmdSpecifyAccountName"
        Me._cmdShowHelp.Size = New System.Drawing.Size(54, 23)
        Me._cmdShowHelp.TabIndex = 90
        Me._cmdShowHelp.Text = "A&dd"
        Me._cmdShowHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._cmdShowHelp.UseVisualStyleBackColor = True
        Me._cmdShowHelp.Visible = False
        '
        '_txtServerName
        '
        Me._txtServerName.Location = New System.Drawing.Point(102, 15)
        Me._txtServerName.Name = "txtSpecifyAccountName"
        Me._txtServerName.Size = New System.Drawing.Size(375, 20)
        Me._txtServerName.TabIndex = 89
        Me._txtServerName.Visible = False
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(16, 80)
        Me.LabelStatus.Name = "lblSpecifyAccountName"
        Me.LabelStatus.Size = New System.Drawing.Size(228, 14)
        Me.LabelStatus.TabIndex = 88
        Me.LabelStatus.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.LabelStatus.Visible = False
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
        '_chkAllowInheritance
        '
        Me._chkAllowInheritance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkAllowInheritance.Location = New System.Drawing.Point(48, 421)
        Me._chkAllowInheritance.Name = "chkUsethisEnum"
        Me._chkAllowInheritance.Size = New System.Drawing.Size(10, 10)
        Me._chkAllowInheritance.TabIndex = 87
        Me._chkAllowInheritance.Text = "&Use this enumeration for future use"
        Me._chkAllowInheritance.UseVisualStyleBackColor = False
        Me._chkAllowInheritance.Visible = False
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
        'cmdAddAccntToList
        '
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
        '
        'Frame12
        '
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
        '
        'cmdShowAccounts
        '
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
        '
        'chkUser
        '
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
        '
        'chkLocalGroup
        '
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
        '
        'chkGlobalGroup
        '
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
        '
        'Label9
        '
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
        Me.Label3.Text = "To view only a desired set of accounts, select the account type using the checkb" & _
    "oxes given below and then click Refresh Accounts."
        Me.Label3.Visible = False
        '
        'frFolders
        '
        Me.frFolders.BackColor = System.Drawing.SystemColors.Control
        Me.frFolders.Controls.Add(Me.FolderLabel)
        Me.frFolders.Controls.Add(Me.FolderGrid)
        Me.frFolders.Controls.Add(Me._cmdCancelScan)
        Me.frFolders.Controls.Add(Me.Label10)
        Me.frFolders.Controls.Add(Me.CmbInheritance)
        Me.frFolders.Controls.Add(Me._cmdEditSecurity)
        Me.frFolders.Controls.Add(Me.chkIncludeSID)
        Me.frFolders.Controls.Add(Me.chkIncludeMembership)
        Me.frFolders.Controls.Add(Me.AddServer)
        Me.frFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.frFolders.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.frFolders.Controls.Add(Me.chkSelectAllFolders)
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
        'FolderLabel
        '
        Me.FolderLabel.AutoSize = True
        Me.FolderLabel.Location = New System.Drawing.Point(543, 301)
        Me.FolderLabel.Name = "lblExampleFolders"
        Me.FolderLabel.Size = New System.Drawing.Size(117, 14)
        Me.FolderLabel.TabIndex = 167
        Me.FolderLabel.Text = "e.g., \\fileserver.example\Test folder"
        Me.FolderLabel.Visible = False
        '
        'FolderGrid
        '
        Me.FolderGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.FolderGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle34.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle34.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle34.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle34.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle34.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle34.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle34.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FolderGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle34
        Me.FolderGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle35.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle35.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle35.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle35.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle35.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle35.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle35.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FolderGrid.DefaultCellStyle = DataGridViewCellStyle35
        Me.FolderGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.FolderGrid.Location = New System.Drawing.Point(10, 9)
        Me.FolderGrid.Name = "grdFolders"
        Me.FolderGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.FolderGrid.Size = New System.Drawing.Size(669, 316)
        Me.FolderGrid.TabIndex = 166
        '
        '_cmdCancelScan
        '
        Me._cmdCancelScan.AutoSize = True
        Me._cmdCancelScan.BackColor = System.Drawing.SystemColors.Control
        Me._cmdCancelScan.Cursor = System.Windows.Forms.Cursors.Hand
        Me._cmdCancelScan.FlatAppearance.BorderSize = 0
        Me._cmdCancelScan.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._cmdCancelScan.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._cmdCancelScan.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me._cmdCancelScan.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._cmdCancelScan.Location = New System.Drawing.Point(432, 44)
        Me._cmdCancelScan.Name = "cmdShareProfileInfo"
        Me._cmdCancelScan.Size = New System.Drawing.Size(22, 22)
        Me._cmdCancelScan.TabIndex = 165
        Me._cmdCancelScan.UseVisualStyleBackColor = False
        Me._cmdCancelScan.Visible = False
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
        'CmbInheritance
        '
        Me.CmbInheritance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbInheritance.FormattingEnabled = True
        Me.CmbInheritance.Location = New System.Drawing.Point(142, 44)
        Me.CmbInheritance.Name = "cboSavedShareProfiles"
        Me.CmbInheritance.Size = New System.Drawing.Size(281, 22)
        Me.CmbInheritance.TabIndex = 79
        Me.CmbInheritance.Visible = False
        '
        '_cmdEditSecurity
        '
        Me._cmdEditSecurity.Location = New System.Drawing.Point(622, 135)
        Me._cmdEditSecurity.Name = "cmdRemove"
        Me._cmdEditSecurity.Size = New System.Drawing.Size(62, 23)
        Me._cmdEditSecurity.TabIndex = 78
        Me._cmdEditSecurity.Text = "Re&move"
        Me._cmdEditSecurity.UseVisualStyleBackColor = True
        Me._cmdEditSecurity.Visible = False
        '
        'chkIncludeSID
        '
        Me.chkIncludeSID.AutoSize = True
        Me.chkIncludeSID.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeSID.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeSID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeSID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeSID.Location = New System.Drawing.Point(16, 309)
        Me.chkIncludeSID.Name = "chkIncludeSID"
        Me.chkIncludeSID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeSID.Size = New System.Drawing.Size(81, 17)
        Me.chkIncludeSID.TabIndex = 77
        Me.chkIncludeSID.Text = "Include &SID"
        Me.chkIncludeSID.UseVisualStyleBackColor = False
        '
        'chkIncludeMembership
        '
        Me.chkIncludeMembership.AutoSize = True
        Me.chkIncludeMembership.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeMembership.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeMembership.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMembership.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeMembership.Location = New System.Drawing.Point(16, 286)
        Me.chkIncludeMembership.Name = "chkIncludeMembership"
        Me.chkIncludeMembership.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeMembership.Size = New System.Drawing.Size(209, 17)
        Me.chkIncludeMembership.TabIndex = 76
        Me.chkIncludeMembership.Text = "Include &group membership information"
        Me.chkIncludeMembership.UseVisualStyleBackColor = False
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(541, 22)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(137, 23)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "B&rowse and Select..."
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
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(16, 265)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        Me.chkHideIdenticalPermissions.Visible = False
        '
        'chkSelectAllFolders
        '
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(312, 282)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
        Me.chkSelectAllFolders.TabIndex = 39
        Me.chkSelectAllFolders.Text = "&Select all"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        Me.chkSelectAllFolders.Visible = False
        '
        'cmdEditFolderSettings
        '
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(567, 266)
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
        Me.txtFolderPath.Location = New System.Drawing.Point(16, 23)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(454, 21)
        Me.txtFolderPath.TabIndex = 35
        Me.txtFolderPath.Visible = False
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(476, 22)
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
        Me.lvwFolders.Size = New System.Drawing.Size(600, 183)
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
        Me.Label1.Location = New System.Drawing.Point(13, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Server name or Shared Folder path in UNC format:"
        Me.Label1.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.White
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(7, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(90, 21)
        Me.lblInfo.TabIndex = 88
        Me.lblInfo.Text = "Step 2 of 3"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraReportSelection
        '
        Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportSelection.Controls.Add(Me.GroupPermissions)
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
        '
        'GroupPermissions
        '
        Me.GroupPermissions.Controls.Add(Me._txtAccountFilter)
        Me.GroupPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupPermissions.Location = New System.Drawing.Point(522, 9)
        Me.GroupPermissions.Name = "grpDescription"
        Me.GroupPermissions.Size = New System.Drawing.Size(156, 316)
        Me.GroupPermissions.TabIndex = 27
        Me.GroupPermissions.TabStop = False
        Me.GroupPermissions.Text = "Description"
        '
        '_txtAccountFilter
        '
        Me._txtAccountFilter.BackColor = System.Drawing.SystemColors.Window
        Me._txtAccountFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtAccountFilter.Location = New System.Drawing.Point(3, 16)
        Me._txtAccountFilter.Multiline = True
        Me._txtAccountFilter.Name = "txtDescription"
        Me._txtAccountFilter.ReadOnly = True
        Me._txtAccountFilter.Size = New System.Drawing.Size(150, 297)
        Me._txtAccountFilter.TabIndex = 26
        '
        'tvwBuiltinReport
        '
        Me.tvwBuiltinReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwBuiltinReport.HideSelection = False
        Me.tvwBuiltinReport.Indent = 20
        Me.tvwBuiltinReport.ItemHeight = 20
        Me.tvwBuiltinReport.Location = New System.Drawing.Point(10, 12)
        Me.tvwBuiltinReport.Name = "tvwBuiltinReport"
        Me.tvwBuiltinReport.Size = New System.Drawing.Size(506, 313)
        Me.tvwBuiltinReport.TabIndex = 25
        '
        'AddButton
        '
        Me.AddButton.Image = CType(resources.GetObject("newprofile.Image"), System.Drawing.Image)
        Me.AddButton.Location = New System.Drawing.Point(639, 192)
        Me.AddButton.Name = "newprofile"
        Me.AddButton.Size = New System.Drawing.Size(30, 22)
        Me.AddButton.TabIndex = 24
        Me.ToolTipHints.SetToolTip(Me.AddButton, "New Profile")
        Me.AddButton.UseVisualStyleBackColor = True
        Me.AddButton.Visible = False
        '
        'RemoveButton
        '
        Me.RemoveButton.Image = CType(resources.GetObject("editprofile.Image"), System.Drawing.Image)
        Me.RemoveButton.Location = New System.Drawing.Point(641, 226)
        Me.RemoveButton.Name = "editprofile"
        Me.RemoveButton.Size = New System.Drawing.Size(30, 22)
        Me.RemoveButton.TabIndex = 23
        Me.ToolTipHints.SetToolTip(Me.RemoveButton, "Edit Profile")
        Me.RemoveButton.UseVisualStyleBackColor = True
        Me.RemoveButton.Visible = False
        '
        '_cmdRetry
        '
        Me._cmdRetry.Image = CType(resources.GetObject("cmdEditAccountProf.Image"), System.Drawing.Image)
        Me._cmdRetry.Location = New System.Drawing.Point(125, 432)
        Me._cmdRetry.Name = "cmdEditAccountProf"
        Me._cmdRetry.Size = New System.Drawing.Size(10, 10)
        Me._cmdRetry.TabIndex = 100
        Me.ToolTipHelp.SetToolTip(Me._cmdRetry, "Edit Profile")
        Me._cmdRetry.UseVisualStyleBackColor = True
        Me._cmdRetry.Visible = False
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.BackColor = System.Drawing.Color.White
        Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(691, 76)
        Me.HeaderPictureBox.TabIndex = 12
        Me.HeaderPictureBox.TabStop = False
        '
        'SelectionLabel
        '
        Me.SelectionLabel.Location = New System.Drawing.Point(145, 419)
        Me.SelectionLabel.Name = "Label2"
        Me.SelectionLabel.Size = New System.Drawing.Size(10, 10)
        Me.SelectionLabel.TabIndex = 101
        Me.SelectionLabel.Text = "Profile Name:"
        Me.SelectionLabel.Visible = False
        '
        'fraServer
        '
        Me.fraServer.BackColor = System.Drawing.SystemColors.Control
        Me.fraServer.Controls.Add(Me.ServerGrid)
        Me.fraServer.Controls.Add(Me.ServerLabel)
        Me.fraServer.Controls.Add(Me.BrowseButton)
        Me.fraServer.Controls.Add(Me.ActionButton)
        Me.fraServer.Controls.Add(Me.AddButton)
        Me.fraServer.Controls.Add(Me.RemoveButton)
        Me.fraServer.Controls.Add(Me.ReportComboBox)
        Me.fraServer.Controls.Add(Me.optDomServers0)
        Me.fraServer.Controls.Add(Me.optDomServers2)
        Me.fraServer.Controls.Add(Me.optDomServers1)
        Me.fraServer.Controls.Add(Me.tvwDomServers)
        Me.fraServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraServer.Location = New System.Drawing.Point(0, 85)
        Me.fraServer.Name = "fraServer"
        Me.fraServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraServer.Size = New System.Drawing.Size(691, 329)
        Me.fraServer.TabIndex = 102
        Me.fraServer.Text = "Domains/Servers: "
        '
        'ServerGrid
        '
        Me.ServerGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ServerGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ServerGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle36.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle36.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle36.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle36.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle36.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle36.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle36.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ServerGrid.DefaultCellStyle = DataGridViewCellStyle36
        Me.ServerGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.ServerGrid.Location = New System.Drawing.Point(10, 19)
        Me.ServerGrid.Name = "grdServers"
        Me.ServerGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ServerGrid.Size = New System.Drawing.Size(669, 298)
        Me.ServerGrid.TabIndex = 108
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(20, 19)
        Me.ServerLabel.Name = "Label11"
        Me.ServerLabel.Size = New System.Drawing.Size(117, 14)
        Me.ServerLabel.TabIndex = 107
        Me.ServerLabel.Text = "Select Domain/Server :"
        '
        'BrowseButton
        '
        Me.BrowseButton.BackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton.Location = New System.Drawing.Point(113, 293)
        Me.BrowseButton.Name = "cmdInfo"
        Me.BrowseButton.Size = New System.Drawing.Size(27, 23)
        Me.BrowseButton.TabIndex = 106
        Me.BrowseButton.UseVisualStyleBackColor = False
        Me.BrowseButton.Visible = False
        '
        'ActionButton
        '
        Me.ActionButton.Image = CType(resources.GetObject("tsAdDomain.Image"), System.Drawing.Image)
        Me.ActionButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ActionButton.Location = New System.Drawing.Point(467, 10)
        Me.ActionButton.Name = "tsAdDomain"
        Me.ActionButton.Size = New System.Drawing.Size(102, 23)
        Me.ActionButton.TabIndex = 104
        Me.ActionButton.Text = "Add Domains"
        Me.ActionButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ActionButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ActionButton.UseVisualStyleBackColor = True
        Me.ActionButton.Visible = False
        '
        'ReportComboBox
        '
        Me.ReportComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReportComboBox.FormattingEnabled = True
        Me.ReportComboBox.Location = New System.Drawing.Point(205, 293)
        Me.ReportComboBox.Name = "cboProfilelist"
        Me.ReportComboBox.Size = New System.Drawing.Size(181, 22)
        Me.ReportComboBox.TabIndex = 22
        Me.ReportComboBox.Visible = False
        '
        'optDomServers0
        '
        Me.optDomServers0.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers0.Location = New System.Drawing.Point(574, 289)
        Me.optDomServers0.Name = "optDomServers0"
        Me.optDomServers0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers0.Size = New System.Drawing.Size(105, 21)
        Me.optDomServers0.TabIndex = 20
        Me.optDomServers0.Text = "&All Domains"
        Me.optDomServers0.UseVisualStyleBackColor = False
        Me.optDomServers0.Visible = False
        '
        'optDomServers2
        '
        Me.optDomServers2.AutoSize = True
        Me.optDomServers2.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers2.Location = New System.Drawing.Point(417, 293)
        Me.optDomServers2.Name = "optDomServers2"
        Me.optDomServers2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers2.Size = New System.Drawing.Size(120, 17)
        Me.optDomServers2.TabIndex = 18
        Me.optDomServers2.Text = "Select Scan Profile: "
        Me.optDomServers2.UseVisualStyleBackColor = False
        Me.optDomServers2.Visible = False
        '
        'optDomServers1
        '
        Me.optDomServers1.AutoSize = True
        Me.optDomServers1.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers1.Checked = True
        Me.optDomServers1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers1.Location = New System.Drawing.Point(541, 260)
        Me.optDomServers1.Name = "optDomServers1"
        Me.optDomServers1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers1.Size = New System.Drawing.Size(130, 17)
        Me.optDomServers1.TabIndex = 17
        Me.optDomServers1.TabStop = True
        Me.optDomServers1.Text = "Servers in the Domain"
        Me.optDomServers1.UseVisualStyleBackColor = False
        Me.optDomServers1.Visible = False
        '
        'tvwDomServers
        '
        Me.tvwDomServers.CheckBoxes = True
        Me.tvwDomServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwDomServers.Indent = 20
        Me.tvwDomServers.ItemHeight = 20
        Me.tvwDomServers.Location = New System.Drawing.Point(21, 52)
        Me.tvwDomServers.Name = "tvwDomServers"
        Me.tvwDomServers.Size = New System.Drawing.Size(548, 228)
        Me.tvwDomServers.TabIndex = 21
        '
        'frmDACWizardForPermission
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 451)
        Me.Controls.Add(Me.fraServer)
        Me.Controls.Add(Me.frFolders)
        Me.Controls.Add(Me.frSelectAccounts)
        Me.Controls.Add(Me.fraReportSelection)
        Me.Controls.Add(Me.MainLayoutPanel)
        Me.Controls.Add(Me.frUserListServerSelection)
        Me.Controls.Add(Me.SelectionLabel)
        Me.Controls.Add(Me.CmbAccountType)
        Me.Controls.Add(Me.frShareListServerSelection)
        Me.Controls.Add(Me._cmdRetry)
        Me.Controls.Add(Me.lvwAccountsList)
        Me.Controls.Add(Me.cmdAddAccntToList)
        Me.Controls.Add(Me._chkAllowInheritance)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.CmbSharePermission)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Frame12)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.HeaderPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDACWizardForPermission"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizardForPermission"
        Me.frUserListServerSelection.ResumeLayout(False)
        Me.frUserListServerSelection.PerformLayout()
        Me.ToolBarMain.ResumeLayout(False)
        Me.ToolBarMain.PerformLayout()
        Me.frShareListServerSelection.ResumeLayout(False)
        Me.frShareListServerSelection.PerformLayout()
        Me.frSelectAccounts.ResumeLayout(False)
        Me.frSelectAccounts.PerformLayout()
        CType(Me.UserGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        Me.frFolders.ResumeLayout(False)
        Me.frFolders.PerformLayout()
        CType(Me.FolderGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraReportSelection.ResumeLayout(False)
        Me.GroupPermissions.ResumeLayout(False)
        Me.GroupPermissions.PerformLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraServer.ResumeLayout(False)
        Me.fraServer.PerformLayout()
        CType(Me.ServerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
