Namespace NtfsSecurityReports
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim TreeNode147 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Built-in Reports     ")
        Dim TreeNode267 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Effective DAC permissions for specific users and groups on folders")
        Dim TreeNode268 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Effective DAC permissions for Accounts having permissions on specific folders")
        Dim TreeNode269 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Central Access Policies (CAP) and Central Access Rules on the Domain")
        Dim TreeNode270 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Folders affected/not affected by DAC Central Access Policies")
        Dim TreeNode180 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DAC Reports   ", New System.Windows.Forms.TreeNode() {TreeNode267, TreeNode268, TreeNode269, TreeNode270})
        Dim TreeNode271 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of all explicit permissions for folders")
        Dim TreeNode272 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of folders with broken inheritance and their permissions")
        Dim TreeNode273 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of permissions for orphaned accounts on folders")
        Dim TreeNode274 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of permissions for disabled user accounts on folders")
        Dim TreeNode275 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of permissions for accounts having destructive access on folders")
        Dim TreeNode276 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of folders that have Deny permissions set ( both Explicit and Inherited)")
        Dim TreeNode277 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of user accounts that have indirect access to folders due to nested group membership")
        Dim TreeNode278 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Effective access for specific users and groups on folders")
        Dim TreeNode279 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of folders that have permissions for ‘Everyone’ group")
        Dim TreeNode280 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of folders that have different permissions from parent folder")
        Dim TreeNode281 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Security Vulnerabilities Reports         ", New System.Windows.Forms.TreeNode() {TreeNode271, TreeNode272, TreeNode273, TreeNode274, TreeNode275, TreeNode276, TreeNode277, TreeNode278, TreeNode279, TreeNode280})
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.ImgToolBar = New System.Windows.Forms.ImageList(Me._components)
        Me.SbrMain = New System.Windows.Forms.StatusStrip()
        Me.WarningLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.filterStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.custom = New System.Windows.Forms.ToolStripStatusLabel()
        Me.msg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SmallIconImages = New System.Windows.Forms.ImageList(Me._components)
        Me.LargeIconImages = New System.Windows.Forms.ImageList(Me._components)
        Me.img13by13 = New System.Windows.Forms.ImageList(Me._components)
        Me.ImgEvent = New System.Windows.Forms.ImageList(Me._components)
        Me.CdlgPrint = New System.Windows.Forms.PrintDialog()
        Me.ImgPolicy = New System.Windows.Forms.ImageList(Me._components)
        Me.hlpProvider = New System.Windows.Forms.HelpProvider()
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.img = New System.Windows.Forms.ImageList(Me._components)
        Me.sbrPanel = New System.Windows.Forms.Panel()
        Me.btnEvntVwrPane = New System.Windows.Forms.Button()
        Me.btnShowReportsPane = New System.Windows.Forms.Button()
        Me.fennodexProgBar = New System.Windows.Forms.DataGridView()
        Me.ImgListTvw = New System.Windows.Forms.ImageList(Me._components)
        Me.tmrAction = New System.Windows.Forms.Timer(Me._components)
        Me.fswWatcher = New System.IO.FileSystemWatcher()
        Me.iml16by16BMPbackup = New System.Windows.Forms.ImageList(Me._components)
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.MnuPopupSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupCustomize = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupExportP = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupPrintP = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupCompare = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupSep5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuPopupFav = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuPopupPowerExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuActionOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuActionAutoHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuActionClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMenuForActionPane = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.fraActionPane = New System.Windows.Forms.Panel()
        Me.pbDown = New System.Windows.Forms.PictureBox()
        Me.pbUP = New System.Windows.Forms.PictureBox()
        Me.fraStandardAction = New System.Windows.Forms.Panel()
        Me.TvwActionStandard = New System.Windows.Forms.TreeView()
        Me.fraActionOpenButton = New System.Windows.Forms.Panel()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.txtFind = New System.Windows.Forms.TextBox()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.pbHideOFF = New System.Windows.Forms.PictureBox()
        Me.fraActionTitle = New System.Windows.Forms.Panel()
        Me.pbClose = New System.Windows.Forms.PictureBox()
        Me.pbAutoHide = New System.Windows.Forms.PictureBox()
        Me.lblActionTitle = New System.Windows.Forms.Label()
        Me.pbHideON = New System.Windows.Forms.PictureBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.tbAction = New System.Windows.Forms.ToolStrip()
        Me.tlpShowActionFrame = New System.Windows.Forms.ToolStripButton()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.SbrMain.SuspendLayout()
        Me.sbrPanel.SuspendLayout()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fswWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuContextMenu.SuspendLayout()
        Me.CMenuForActionPane.SuspendLayout()
        Me.fraActionPane.SuspendLayout()
        CType(Me.pbDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbUP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStandardAction.SuspendLayout()
        Me.fraActionOpenButton.SuspendLayout()
        CType(Me.pbHideOFF, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraActionTitle.SuspendLayout()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbAutoHide, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHideON, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbAction.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImgToolBar
        '
        Me.ImgToolBar.ImageStream = CType(resources.GetObject("ImgToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgToolBar.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgToolBar.Images.SetKeyName(0, "domains")
        Me.ImgToolBar.Images.SetKeyName(1, "compare")
        Me.ImgToolBar.Images.SetKeyName(2, "registry")
        Me.ImgToolBar.Images.SetKeyName(3, "users11")
        Me.ImgToolBar.Images.SetKeyName(4, "powerexport1")
        Me.ImgToolBar.Images.SetKeyName(5, "policies")
        Me.ImgToolBar.Images.SetKeyName(6, "events")
        Me.ImgToolBar.Images.SetKeyName(7, "services")
        Me.ImgToolBar.Images.SetKeyName(8, "resources")
        Me.ImgToolBar.Images.SetKeyName(9, "tools")
        Me.ImgToolBar.Images.SetKeyName(10, "print")
        Me.ImgToolBar.Images.SetKeyName(11, "preview")
        Me.ImgToolBar.Images.SetKeyName(12, "help")
        Me.ImgToolBar.Images.SetKeyName(13, "applications")
        Me.ImgToolBar.Images.SetKeyName(14, "unchecked")
        Me.ImgToolBar.Images.SetKeyName(15, "checked")
        Me.ImgToolBar.Images.SetKeyName(16, "builtin_old")
        Me.ImgToolBar.Images.SetKeyName(17, "newreports")
        Me.ImgToolBar.Images.SetKeyName(18, "powerexport")
        Me.ImgToolBar.Images.SetKeyName(19, "ScanProfileManager")
        Me.ImgToolBar.Images.SetKeyName(20, "ScanProfileManager 1")
        Me.ImgToolBar.Images.SetKeyName(21, "builtin")
        Me.ImgToolBar.Images.SetKeyName(22, "ARKHIVE1")
        Me.ImgToolBar.Images.SetKeyName(23, "ARKHIVE11")
        Me.ImgToolBar.Images.SetKeyName(24, "ARKHIVE2")
        Me.ImgToolBar.Images.SetKeyName(25, "ARKHIVEold1")
        Me.ImgToolBar.Images.SetKeyName(26, "ARKHIVEt")
        Me.ImgToolBar.Images.SetKeyName(27, "UserProfileManager")
        Me.ImgToolBar.Images.SetKeyName(28, "ARKHIVE")
        Me.ImgToolBar.Images.SetKeyName(29, "Power Search1")
        Me.ImgToolBar.Images.SetKeyName(30, "Power Search2")
        Me.ImgToolBar.Images.SetKeyName(31, "Power Search3")
        Me.ImgToolBar.Images.SetKeyName(32, "Power Search")
        Me.ImgToolBar.Images.SetKeyName(33, "users")
        Me.ImgToolBar.Images.SetKeyName(34, "ExplorerReporter")
        Me.ImgToolBar.Images.SetKeyName(35, "DAC Reports")
        '
        'SbrMain
        '
        Me.SbrMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WarningLabel, Me.filterStatus, Me.custom, Me.msg, Me.ProgressLabel})
        Me.SbrMain.Location = New System.Drawing.Point(0, -2)
        Me.SbrMain.Name = "SbrMain"
        Me.SbrMain.Size = New System.Drawing.Size(745, 22)
        Me.SbrMain.TabIndex = 1
        '
        'WarningLabel
        '
        Me.WarningLabel.AutoSize = False
        Me.WarningLabel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.WarningLabel.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.WarningLabel.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.WarningLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WarningLabel.Image = CType(resources.GetObject("warn.Image"), System.Drawing.Image)
        Me.WarningLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.WarningLabel.Name = "warn"
        Me.WarningLabel.Size = New System.Drawing.Size(100, 22)
        Me.WarningLabel.Tag = "warn"
        Me.WarningLabel.Text = " Canceled  "
        Me.WarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.WarningLabel.ToolTipText = "The previous process has been canceled"
        Me.WarningLabel.Visible = False
        '
        'filterStatus
        '
        Me.filterStatus.AutoSize = False
        Me.filterStatus.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.filterStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.filterStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filterStatus.Image = CType(resources.GetObject("filterStatus.Image"), System.Drawing.Image)
        Me.filterStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.filterStatus.Name = "filterStatus"
        Me.filterStatus.Size = New System.Drawing.Size(100, 22)
        Me.filterStatus.Tag = "filter"
        Me.filterStatus.Text = "  Filtered  "
        Me.filterStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.filterStatus.Visible = False
        '
        'custom
        '
        Me.custom.AutoSize = False
        Me.custom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.custom.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.custom.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.custom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.custom.Image = CType(resources.GetObject("custom.Image"), System.Drawing.Image)
        Me.custom.Margin = New System.Windows.Forms.Padding(0)
        Me.custom.Name = "custom"
        Me.custom.Size = New System.Drawing.Size(100, 22)
        Me.custom.Tag = "custom"
        Me.custom.Text = "  Customized  "
        Me.custom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.custom.Visible = False
        '
        'msg
        '
        Me.msg.AutoSize = False
        Me.msg.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.msg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.msg.Margin = New System.Windows.Forms.Padding(0)
        Me.msg.Name = "msg"
        Me.msg.Size = New System.Drawing.Size(300, 22)
        Me.msg.Tag = "msg"
        Me.msg.Text = " Displaying Reports"
        Me.msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressLabel
        '
        Me.ProgressLabel.AutoSize = False
        Me.ProgressLabel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ProgressLabel.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ProgressLabel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ProgressLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.ProgressLabel.Name = "pb"
        Me.ProgressLabel.Size = New System.Drawing.Size(100, 22)
        Me.ProgressLabel.Tag = "pb"
        Me.ProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ProgressLabel.Visible = False
        '
        'SmallIconImages
        '
        Me.SmallIconImages.ImageStream = CType(resources.GetObject("iml16by16BMP.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallIconImages.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SmallIconImages.Images.SetKeyName(0, "video adapter info1")
        Me.SmallIconImages.Images.SetKeyName(1, "monitor info")
        Me.SmallIconImages.Images.SetKeyName(2, "disk drives1")
        Me.SmallIconImages.Images.SetKeyName(3, "bios info")
        Me.SmallIconImages.Images.SetKeyName(4, "physical memory1")
        Me.SmallIconImages.Images.SetKeyName(5, "processors1")
        Me.SmallIconImages.Images.SetKeyName(6, "summary1")
        Me.SmallIconImages.Images.SetKeyName(7, "network protocols")
        Me.SmallIconImages.Images.SetKeyName(8, "operating system configuration")
        Me.SmallIconImages.Images.SetKeyName(9, "hot fixes")
        Me.SmallIconImages.Images.SetKeyName(10, "login profiles1")
        Me.SmallIconImages.Images.SetKeyName(11, "network adapters1")
        Me.SmallIconImages.Images.SetKeyName(12, "ip configuration1")
        Me.SmallIconImages.Images.SetKeyName(13, "files1")
        Me.SmallIconImages.Images.SetKeyName(14, "folders1")
        Me.SmallIconImages.Images.SetKeyName(15, "appinstalled")
        Me.SmallIconImages.Images.SetKeyName(16, "datasrc1")
        Me.SmallIconImages.Images.SetKeyName(17, "domains2")
        Me.SmallIconImages.Images.SetKeyName(18, "policies1")
        Me.SmallIconImages.Images.SetKeyName(19, "events")
        Me.SmallIconImages.Images.SetKeyName(20, "scales")
        Me.SmallIconImages.Images.SetKeyName(21, "stand")
        Me.SmallIconImages.Images.SetKeyName(22, "control")
        Me.SmallIconImages.Images.SetKeyName(23, "props1")
        Me.SmallIconImages.Images.SetKeyName(24, "priv1")
        Me.SmallIconImages.Images.SetKeyName(25, "key3")
        Me.SmallIconImages.Images.SetKeyName(26, "diskshare1")
        Me.SmallIconImages.Images.SetKeyName(27, "use1")
        Me.SmallIconImages.Images.SetKeyName(28, "printshare")
        Me.SmallIconImages.Images.SetKeyName(29, "othershare")
        Me.SmallIconImages.Images.SetKeyName(30, "printers1")
        Me.SmallIconImages.Images.SetKeyName(31, "repl")
        Me.SmallIconImages.Images.SetKeyName(32, "custom")
        Me.SmallIconImages.Images.SetKeyName(33, "eventlog_old")
        Me.SmallIconImages.Images.SetKeyName(34, "disks1")
        Me.SmallIconImages.Images.SetKeyName(35, "schedule1")
        Me.SmallIconImages.Images.SetKeyName(36, "openfiles1")
        Me.SmallIconImages.Images.SetKeyName(37, "openfiles")
        Me.SmallIconImages.Images.SetKeyName(38, "instapplications")
        Me.SmallIconImages.Images.SetKeyName(39, "builtin")
        Me.SmallIconImages.Images.SetKeyName(40, "newreports")
        Me.SmallIconImages.Images.SetKeyName(41, "systeminfo")
        Me.SmallIconImages.Images.SetKeyName(42, "report")
        Me.SmallIconImages.Images.SetKeyName(43, "audit1")
        Me.SmallIconImages.Images.SetKeyName(44, "password-old")
        Me.SmallIconImages.Images.SetKeyName(45, "ipsecurity1")
        Me.SmallIconImages.Images.SetKeyName(46, "userright1")
        Me.SmallIconImages.Images.SetKeyName(47, "lockout1")
        Me.SmallIconImages.Images.SetKeyName(48, "systemex1")
        Me.SmallIconImages.Images.SetKeyName(49, "backup1")
        Me.SmallIconImages.Images.SetKeyName(50, "Users and Groups1")
        Me.SmallIconImages.Images.SetKeyName(51, "Shares and Resources")
        Me.SmallIconImages.Images.SetKeyName(52, "Domains1")
        Me.SmallIconImages.Images.SetKeyName(53, "Permissions1")
        Me.SmallIconImages.Images.SetKeyName(54, "singleuser1")
        Me.SmallIconImages.Images.SetKeyName(55, "users1")
        Me.SmallIconImages.Images.SetKeyName(56, "security")
        Me.SmallIconImages.Images.SetKeyName(57, "eventlog1")
        Me.SmallIconImages.Images.SetKeyName(58, "secoptions1")
        Me.SmallIconImages.Images.SetKeyName(59, "disks")
        Me.SmallIconImages.Images.SetKeyName(60, "password")
        Me.SmallIconImages.Images.SetKeyName(61, "environmentrpt")
        Me.SmallIconImages.Images.SetKeyName(62, "rasinforpt")
        Me.SmallIconImages.Images.SetKeyName(63, "singleuser2")
        Me.SmallIconImages.Images.SetKeyName(64, "users2")
        Me.SmallIconImages.Images.SetKeyName(65, "users3")
        Me.SmallIconImages.Images.SetKeyName(66, "priv2")
        Me.SmallIconImages.Images.SetKeyName(67, "key1")
        Me.SmallIconImages.Images.SetKeyName(68, "summary")
        Me.SmallIconImages.Images.SetKeyName(69, "props")
        Me.SmallIconImages.Images.SetKeyName(70, "priv")
        Me.SmallIconImages.Images.SetKeyName(71, "users")
        Me.SmallIconImages.Images.SetKeyName(72, "singleuser")
        Me.SmallIconImages.Images.SetKeyName(73, "login profiles34")
        Me.SmallIconImages.Images.SetKeyName(74, "printers3")
        Me.SmallIconImages.Images.SetKeyName(75, "ip configuration45")
        Me.SmallIconImages.Images.SetKeyName(76, "diskshare2")
        Me.SmallIconImages.Images.SetKeyName(77, "diskshare")
        Me.SmallIconImages.Images.SetKeyName(78, "printers")
        Me.SmallIconImages.Images.SetKeyName(79, "key")
        Me.SmallIconImages.Images.SetKeyName(80, "datasrc_ol")
        Me.SmallIconImages.Images.SetKeyName(81, "schedule")
        Me.SmallIconImages.Images.SetKeyName(82, "audit")
        Me.SmallIconImages.Images.SetKeyName(83, "userright")
        Me.SmallIconImages.Images.SetKeyName(84, "folders")
        Me.SmallIconImages.Images.SetKeyName(85, "secoptions")
        Me.SmallIconImages.Images.SetKeyName(86, "systemex")
        Me.SmallIconImages.Images.SetKeyName(87, "datasrc")
        Me.SmallIconImages.Images.SetKeyName(88, "use")
        Me.SmallIconImages.Images.SetKeyName(89, "policies")
        Me.SmallIconImages.Images.SetKeyName(90, "regedit")
        Me.SmallIconImages.Images.SetKeyName(91, "Users and Groups")
        Me.SmallIconImages.Images.SetKeyName(92, "files")
        Me.SmallIconImages.Images.SetKeyName(93, "printshare1")
        Me.SmallIconImages.Images.SetKeyName(94, "eventlog")
        Me.SmallIconImages.Images.SetKeyName(95, "backup")
        Me.SmallIconImages.Images.SetKeyName(96, "Permissions25")
        Me.SmallIconImages.Images.SetKeyName(97, "services")
        Me.SmallIconImages.Images.SetKeyName(98, "ipsecurity")
        Me.SmallIconImages.Images.SetKeyName(99, "disk drives")
        Me.SmallIconImages.Images.SetKeyName(100, "printshare1")
        Me.SmallIconImages.Images.SetKeyName(101, "wmi")
        Me.SmallIconImages.Images.SetKeyName(102, "domains455")
        Me.SmallIconImages.Images.SetKeyName(103, "video adapter info")
        Me.SmallIconImages.Images.SetKeyName(104, "lockout45")
        Me.SmallIconImages.Images.SetKeyName(105, "lockout")
        Me.SmallIconImages.Images.SetKeyName(106, "network adapters33")
        Me.SmallIconImages.Images.SetKeyName(107, "network adapters")
        Me.SmallIconImages.Images.SetKeyName(108, "domains")
        Me.SmallIconImages.Images.SetKeyName(109, "physical memory")
        Me.SmallIconImages.Images.SetKeyName(110, "processors")
        Me.SmallIconImages.Images.SetKeyName(111, "login profiles")
        Me.SmallIconImages.Images.SetKeyName(112, "ip configuration")
        Me.SmallIconImages.Images.SetKeyName(113, "computerinfo")
        Me.SmallIconImages.Images.SetKeyName(114, "Envinfo")
        Me.SmallIconImages.Images.SetKeyName(115, "newprinter")
        Me.SmallIconImages.Images.SetKeyName(116, "statuscuurent")
        Me.SmallIconImages.Images.SetKeyName(117, "Ieexplorer")
        Me.SmallIconImages.Images.SetKeyName(118, "displayconfigu")
        Me.SmallIconImages.Images.SetKeyName(119, "hardwareinfonew")
        Me.SmallIconImages.Images.SetKeyName(120, "netconfigu")
        Me.SmallIconImages.Images.SetKeyName(121, "osconfigu")
        Me.SmallIconImages.Images.SetKeyName(122, "ShareandResource")
        Me.SmallIconImages.Images.SetKeyName(123, "Permissions")
        Me.SmallIconImages.Images.SetKeyName(124, "Permissions1.png")
        '
        'LargeIconImages
        '
        Me.LargeIconImages.ImageStream = CType(resources.GetObject("iml64by64.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeIconImages.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LargeIconImages.Images.SetKeyName(0, "user")
        Me.LargeIconImages.Images.SetKeyName(1, "help")
        Me.LargeIconImages.Images.SetKeyName(2, "options")
        Me.LargeIconImages.Images.SetKeyName(3, "print")
        Me.LargeIconImages.Images.SetKeyName(4, "resource1")
        Me.LargeIconImages.Images.SetKeyName(5, "resource")
        Me.LargeIconImages.Images.SetKeyName(6, "service")
        Me.LargeIconImages.Images.SetKeyName(7, "event")
        Me.LargeIconImages.Images.SetKeyName(8, "preview2")
        Me.LargeIconImages.Images.SetKeyName(9, "preview")
        Me.LargeIconImages.Images.SetKeyName(10, "domain")
        Me.LargeIconImages.Images.SetKeyName(11, "print_disabled")
        Me.LargeIconImages.Images.SetKeyName(12, "preview_disabled")
        Me.LargeIconImages.Images.SetKeyName(13, "options_disabled")
        Me.LargeIconImages.Images.SetKeyName(14, "filter")
        Me.LargeIconImages.Images.SetKeyName(15, "fav")
        '
        'img13by13
        '
        Me.img13by13.ImageStream = CType(resources.GetObject("img13by13.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img13by13.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img13by13.Images.SetKeyName(0, "")
        '
        'ImgEvent
        '
        Me.ImgEvent.ImageStream = CType(resources.GetObject("ImgEvent.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgEvent.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgEvent.Images.SetKeyName(0, "application1")
        Me.ImgEvent.Images.SetKeyName(1, "security1")
        Me.ImgEvent.Images.SetKeyName(2, "system1")
        Me.ImgEvent.Images.SetKeyName(3, "backup1")
        Me.ImgEvent.Images.SetKeyName(4, "system")
        Me.ImgEvent.Images.SetKeyName(5, "application")
        Me.ImgEvent.Images.SetKeyName(6, "backup")
        Me.ImgEvent.Images.SetKeyName(7, "security")
        '
        'ImgPolicy
        '
        Me.ImgPolicy.ImageStream = CType(resources.GetObject("ImgPolicy.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgPolicy.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgPolicy.Images.SetKeyName(0, "ipsecurity1")
        Me.ImgPolicy.Images.SetKeyName(1, "secoptions_old")
        Me.ImgPolicy.Images.SetKeyName(2, "password_old")
        Me.ImgPolicy.Images.SetKeyName(3, "lockout1")
        Me.ImgPolicy.Images.SetKeyName(4, "audit_old")
        Me.ImgPolicy.Images.SetKeyName(5, "userright1")
        Me.ImgPolicy.Images.SetKeyName(6, "password")
        Me.ImgPolicy.Images.SetKeyName(7, "secoptions1")
        Me.ImgPolicy.Images.SetKeyName(8, "audit1")
        Me.ImgPolicy.Images.SetKeyName(9, "secoptions")
        Me.ImgPolicy.Images.SetKeyName(10, "audit")
        Me.ImgPolicy.Images.SetKeyName(11, "userright")
        Me.ImgPolicy.Images.SetKeyName(12, "ipsecurity")
        Me.ImgPolicy.Images.SetKeyName(13, "lockout45")
        Me.ImgPolicy.Images.SetKeyName(14, "lockout55")
        Me.ImgPolicy.Images.SetKeyName(15, "lockout")
        '
        'dlgOpenFile
        '
        Me.dlgOpenFile.FileName = "OpenFileDialog1"
        '
        'img
        '
        Me.img.ImageStream = CType(resources.GetObject("img.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img.TransparentColor = System.Drawing.Color.Transparent
        Me.img.Images.SetKeyName(0, "print")
        Me.img.Images.SetKeyName(1, "Print Preeview")
        '
        'sbrPanel
        '
        Me.sbrPanel.Controls.Add(Me.btnEvntVwrPane)
        Me.sbrPanel.Controls.Add(Me.btnShowReportsPane)
        Me.sbrPanel.Controls.Add(Me.SbrMain)
        Me.sbrPanel.Controls.Add(Me.fennodexProgBar)
        Me.sbrPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.sbrPanel.Location = New System.Drawing.Point(0, 569)
        Me.sbrPanel.Name = "sbrPanel"
        Me.sbrPanel.Size = New System.Drawing.Size(745, 20)
        Me.sbrPanel.TabIndex = 9
        '
        'btnEvntVwrPane
        '
        Me.btnEvntVwrPane.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnEvntVwrPane.Image = CType(resources.GetObject("btnEvntVwrPane.Image"), System.Drawing.Image)
        Me.btnEvntVwrPane.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEvntVwrPane.Location = New System.Drawing.Point(588, 0)
        Me.btnEvntVwrPane.Name = "btnEvntVwrPane"
        Me.btnEvntVwrPane.Size = New System.Drawing.Size(157, 20)
        Me.btnEvntVwrPane.TabIndex = 13
        Me.btnEvntVwrPane.Text = "Show Event Viewer Pane"
        Me.btnEvntVwrPane.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEvntVwrPane.UseVisualStyleBackColor = True
        Me.btnEvntVwrPane.Visible = False
        '
        'btnShowReportsPane
        '
        Me.btnShowReportsPane.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnShowReportsPane.Location = New System.Drawing.Point(618, -1)
        Me.btnShowReportsPane.Name = "btnShowReportsPane"
        Me.btnShowReportsPane.Size = New System.Drawing.Size(126, 21)
        Me.btnShowReportsPane.TabIndex = 12
        Me.btnShowReportsPane.Text = "Show Reports Pane"
        Me.btnShowReportsPane.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnShowReportsPane.UseVisualStyleBackColor = True
        '
        'fennodexProgBar
        '
        Me.fennodexProgBar.AllowUserToAddRows = False
        Me.fennodexProgBar.AllowUserToResizeColumns = False
        Me.fennodexProgBar.AllowUserToResizeRows = False
        Me.fennodexProgBar.BackgroundColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fennodexProgBar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.fennodexProgBar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.fennodexProgBar.ColumnHeadersVisible = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fennodexProgBar.DefaultCellStyle = DataGridViewCellStyle1
        Me.fennodexProgBar.GridColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.Location = New System.Drawing.Point(511, 3)
        Me.fennodexProgBar.Name = "fennodexProgBar"
        Me.fennodexProgBar.RowHeadersVisible = False
        Me.fennodexProgBar.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fennodexProgBar.Size = New System.Drawing.Size(214, 22)
        Me.fennodexProgBar.TabIndex = 11
        '
        'ImgListTvw
        '
        Me.ImgListTvw.ImageStream = CType(resources.GetObject("ImgListTvw.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListTvw.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgListTvw.Images.SetKeyName(0, "Report")
        Me.ImgListTvw.Images.SetKeyName(1, "SiteConnector")
        Me.ImgListTvw.Images.SetKeyName(2, "Permissions Reports_old")
        Me.ImgListTvw.Images.SetKeyName(3, "Domain Reports_old")
        Me.ImgListTvw.Images.SetKeyName(4, "Contact")
        Me.ImgListTvw.Images.SetKeyName(5, "Mailbox")
        Me.ImgListTvw.Images.SetKeyName(6, "MEGroup")
        Me.ImgListTvw.Images.SetKeyName(7, "Uncheck")
        Me.ImgListTvw.Images.SetKeyName(8, "Check")
        Me.ImgListTvw.Images.SetKeyName(9, "Favorites")
        Me.ImgListTvw.Images.SetKeyName(10, "PrivateIS")
        Me.ImgListTvw.Images.SetKeyName(11, "PublicIS")
        Me.ImgListTvw.Images.SetKeyName(12, "SA")
        Me.ImgListTvw.Images.SetKeyName(13, "MTA")
        Me.ImgListTvw.Images.SetKeyName(14, "Organization")
        Me.ImgListTvw.Images.SetKeyName(15, "Connections")
        Me.ImgListTvw.Images.SetKeyName(16, "Connector")
        Me.ImgListTvw.Images.SetKeyName(17, "CR")
        Me.ImgListTvw.Images.SetKeyName(18, "DL")
        Me.ImgListTvw.Images.SetKeyName(19, "MB")
        Me.ImgListTvw.Images.SetKeyName(20, "Newsfeed")
        Me.ImgListTvw.Images.SetKeyName(21, "PF")
        Me.ImgListTvw.Images.SetKeyName(22, "Protocols")
        Me.ImgListTvw.Images.SetKeyName(23, "User Reports_old")
        Me.ImgListTvw.Images.SetKeyName(24, "Server")
        Me.ImgListTvw.Images.SetKeyName(25, "Shares and Resources")
        Me.ImgListTvw.Images.SetKeyName(26, "Servers")
        Me.ImgListTvw.Images.SetKeyName(27, "Site")
        Me.ImgListTvw.Images.SetKeyName(28, "Configuration")
        Me.ImgListTvw.Images.SetKeyName(29, "systeminfo")
        Me.ImgListTvw.Images.SetKeyName(30, "newreports")
        Me.ImgListTvw.Images.SetKeyName(31, "builtin")
        Me.ImgListTvw.Images.SetKeyName(32, "Users and Groups1")
        Me.ImgListTvw.Images.SetKeyName(33, "Domains1")
        Me.ImgListTvw.Images.SetKeyName(34, "Permissions1")
        Me.ImgListTvw.Images.SetKeyName(35, "Domains")
        Me.ImgListTvw.Images.SetKeyName(36, "Users and Groups")
        Me.ImgListTvw.Images.SetKeyName(37, "Permissions")
        '
        'tmrAction
        '
        Me.tmrAction.Interval = 20
        '
        'fswWatcher
        '
        Me.fswWatcher.EnableRaisingEvents = True
        Me.fswWatcher.SynchronizingObject = Me
        '
        'iml16by16BMPbackup
        '
        Me.iml16by16BMPbackup.ImageStream = CType(resources.GetObject("iml16by16BMPbackup.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml16by16BMPbackup.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.iml16by16BMPbackup.Images.SetKeyName(0, "video adapter info")
        Me.iml16by16BMPbackup.Images.SetKeyName(1, "monitor info")
        Me.iml16by16BMPbackup.Images.SetKeyName(2, "disk drives")
        Me.iml16by16BMPbackup.Images.SetKeyName(3, "bios info")
        Me.iml16by16BMPbackup.Images.SetKeyName(4, "physical memory")
        Me.iml16by16BMPbackup.Images.SetKeyName(5, "processors")
        Me.iml16by16BMPbackup.Images.SetKeyName(6, "summary1")
        Me.iml16by16BMPbackup.Images.SetKeyName(7, "network protocols")
        Me.iml16by16BMPbackup.Images.SetKeyName(8, "operating system configuration")
        Me.iml16by16BMPbackup.Images.SetKeyName(9, "hot fixes")
        Me.iml16by16BMPbackup.Images.SetKeyName(10, "login profiles1")
        Me.iml16by16BMPbackup.Images.SetKeyName(11, "network adapters")
        Me.iml16by16BMPbackup.Images.SetKeyName(12, "ip configuration")
        Me.iml16by16BMPbackup.Images.SetKeyName(13, "files")
        Me.iml16by16BMPbackup.Images.SetKeyName(14, "folders")
        Me.iml16by16BMPbackup.Images.SetKeyName(15, "appinstalled")
        Me.iml16by16BMPbackup.Images.SetKeyName(16, "datasrc")
        Me.iml16by16BMPbackup.Images.SetKeyName(17, "domains")
        Me.iml16by16BMPbackup.Images.SetKeyName(18, "policies")
        Me.iml16by16BMPbackup.Images.SetKeyName(19, "events")
        Me.iml16by16BMPbackup.Images.SetKeyName(20, "scales")
        Me.iml16by16BMPbackup.Images.SetKeyName(21, "stand")
        Me.iml16by16BMPbackup.Images.SetKeyName(22, "control")
        Me.iml16by16BMPbackup.Images.SetKeyName(23, "props1")
        Me.iml16by16BMPbackup.Images.SetKeyName(24, "priv1")
        Me.iml16by16BMPbackup.Images.SetKeyName(25, "key")
        Me.iml16by16BMPbackup.Images.SetKeyName(26, "diskshare")
        Me.iml16by16BMPbackup.Images.SetKeyName(27, "use")
        Me.iml16by16BMPbackup.Images.SetKeyName(28, "printshare")
        Me.iml16by16BMPbackup.Images.SetKeyName(29, "othershare")
        Me.iml16by16BMPbackup.Images.SetKeyName(30, "printers")
        Me.iml16by16BMPbackup.Images.SetKeyName(31, "repl")
        Me.iml16by16BMPbackup.Images.SetKeyName(32, "custom")
        Me.iml16by16BMPbackup.Images.SetKeyName(33, "eventlog_old")
        Me.iml16by16BMPbackup.Images.SetKeyName(34, "disks1")
        Me.iml16by16BMPbackup.Images.SetKeyName(35, "schedule")
        Me.iml16by16BMPbackup.Images.SetKeyName(36, "openfiles1")
        Me.iml16by16BMPbackup.Images.SetKeyName(37, "openfiles")
        Me.iml16by16BMPbackup.Images.SetKeyName(38, "instapplications")
        Me.iml16by16BMPbackup.Images.SetKeyName(39, "builtin")
        Me.iml16by16BMPbackup.Images.SetKeyName(40, "newreports")
        Me.iml16by16BMPbackup.Images.SetKeyName(41, "systeminfo")
        Me.iml16by16BMPbackup.Images.SetKeyName(42, "report")
        Me.iml16by16BMPbackup.Images.SetKeyName(43, "audit")
        Me.iml16by16BMPbackup.Images.SetKeyName(44, "password-old")
        Me.iml16by16BMPbackup.Images.SetKeyName(45, "ipsecurity")
        Me.iml16by16BMPbackup.Images.SetKeyName(46, "userright")
        Me.iml16by16BMPbackup.Images.SetKeyName(47, "lockout")
        Me.iml16by16BMPbackup.Images.SetKeyName(48, "systemex")
        Me.iml16by16BMPbackup.Images.SetKeyName(49, "backup")
        Me.iml16by16BMPbackup.Images.SetKeyName(50, "Users and Groups")
        Me.iml16by16BMPbackup.Images.SetKeyName(51, "Shares and Resources")
        Me.iml16by16BMPbackup.Images.SetKeyName(52, "Domains")
        Me.iml16by16BMPbackup.Images.SetKeyName(53, "Permissions")
        Me.iml16by16BMPbackup.Images.SetKeyName(54, "singleuser1")
        Me.iml16by16BMPbackup.Images.SetKeyName(55, "users1")
        Me.iml16by16BMPbackup.Images.SetKeyName(56, "security")
        Me.iml16by16BMPbackup.Images.SetKeyName(57, "eventlog")
        Me.iml16by16BMPbackup.Images.SetKeyName(58, "secoptions")
        Me.iml16by16BMPbackup.Images.SetKeyName(59, "disks")
        Me.iml16by16BMPbackup.Images.SetKeyName(60, "password")
        Me.iml16by16BMPbackup.Images.SetKeyName(61, "environmentrpt")
        Me.iml16by16BMPbackup.Images.SetKeyName(62, "rasinforpt")
        Me.iml16by16BMPbackup.Images.SetKeyName(63, "singleuser2")
        Me.iml16by16BMPbackup.Images.SetKeyName(64, "users2")
        Me.iml16by16BMPbackup.Images.SetKeyName(65, "users3")
        Me.iml16by16BMPbackup.Images.SetKeyName(66, "priv2")
        Me.iml16by16BMPbackup.Images.SetKeyName(67, "key1")
        Me.iml16by16BMPbackup.Images.SetKeyName(68, "summary")
        Me.iml16by16BMPbackup.Images.SetKeyName(69, "props")
        Me.iml16by16BMPbackup.Images.SetKeyName(70, "priv")
        Me.iml16by16BMPbackup.Images.SetKeyName(71, "users")
        Me.iml16by16BMPbackup.Images.SetKeyName(72, "singleuser")
        Me.iml16by16BMPbackup.Images.SetKeyName(73, "login profiles")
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
        Me.img16by16.Images.SetKeyName(21, "users12")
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
        Me.img16by16.Images.SetKeyName(65, "checkednew")
        Me.img16by16.Images.SetKeyName(66, "uncheckednew")
        Me.img16by16.Images.SetKeyName(67, "line")
        Me.img16by16.Images.SetKeyName(68, "users")
        Me.img16by16.Images.SetKeyName(69, "File")
        Me.img16by16.Images.SetKeyName(70, "Folder")
        Me.img16by16.Images.SetKeyName(71, "Openfolder.jk")
        Me.img16by16.Images.SetKeyName(72, "shares")
        Me.img16by16.Images.SetKeyName(73, "Openfolder")
        Me.img16by16.Images.SetKeyName(74, "System")
        Me.img16by16.Images.SetKeyName(75, "RootDir")
        Me.img16by16.Images.SetKeyName(76, "editfilter")
        Me.img16by16.Images.SetKeyName(77, "deletefilter")
        '
        'MnuPopupSep1
        '
        Me.MnuPopupSep1.Name = "MnuPopupSep1"
        Me.MnuPopupSep1.Size = New System.Drawing.Size(158, 6)
        '
        'MnuPopupCustomize
        '
        Me.MnuPopupCustomize.Name = "MnuPopupCustomize"
        Me.MnuPopupCustomize.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupCustomize.Text = "&Customize"
        '
        'MnuPopupFilter
        '
        Me.MnuPopupFilter.Name = "MnuPopupFilter"
        Me.MnuPopupFilter.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupFilter.Text = "&Filter"
        '
        'MnuPopupSep3
        '
        Me.MnuPopupSep3.Name = "MnuPopupSep3"
        Me.MnuPopupSep3.Size = New System.Drawing.Size(158, 6)
        '
        'MnuPopupExport
        '
        Me.MnuPopupExport.Name = "MnuPopupExport"
        Me.MnuPopupExport.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupExport.Text = "&Export"
        '
        'MnuPopupExportP
        '
        Me.MnuPopupExportP.Name = "MnuPopupExportP"
        Me.MnuPopupExportP.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupExportP.Text = "Export+"
        Me.MnuPopupExportP.Visible = False
        '
        'MnuPopupPrintP
        '
        Me.MnuPopupPrintP.Name = "MnuPopupPrintP"
        Me.MnuPopupPrintP.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupPrintP.Text = "Print+"
        Me.MnuPopupPrintP.Visible = False
        '
        'MnuPopupSep4
        '
        Me.MnuPopupSep4.Name = "MnuPopupSep4"
        Me.MnuPopupSep4.Size = New System.Drawing.Size(158, 6)
        '
        'MnuPopupCompare
        '
        Me.MnuPopupCompare.Name = "MnuPopupCompare"
        Me.MnuPopupCompare.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupCompare.Text = "Co&mpare"
        Me.MnuPopupCompare.Visible = False
        '
        'MnuPopupSep5
        '
        Me.MnuPopupSep5.Name = "MnuPopupSep5"
        Me.MnuPopupSep5.Size = New System.Drawing.Size(158, 6)
        Me.MnuPopupSep5.Visible = False
        '
        'MnuPopupFav
        '
        Me.MnuPopupFav.Name = "MnuPopupFav"
        Me.MnuPopupFav.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupFav.Text = "&Favorites"
        Me.MnuPopupFav.Visible = False
        '
        'mnuContextMenu
        '
        Me.mnuContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh, Me.MnuPopupSep1, Me.MnuPopupCustomize, Me.MnuPopupFilter, Me.MnuPopupSep3, Me.MnuPopupExport, Me.MnuPopupExportP, Me.MnuPopupPrintP, Me.MnuPopupSep4, Me.MnuPopupPowerExport, Me.MnuPopupCompare, Me.MnuPopupSep5, Me.MnuPopupFav})
        Me.mnuContextMenu.Name = "mnuContectMenu"
        Me.mnuContextMenu.Size = New System.Drawing.Size(162, 226)
        '
        'MnuPopupRefresh
        '
        Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
        Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
        Me.MnuPopupRefresh.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupRefresh.Text = "&Refresh"
        '
        'MnuPopupPowerExport
        '
        Me.MnuPopupPowerExport.Image = CType(resources.GetObject("MnuPopupPowerExport.Image"), System.Drawing.Image)
        Me.MnuPopupPowerExport.Name = "MnuPopupPowerExport"
        Me.MnuPopupPowerExport.Size = New System.Drawing.Size(161, 22)
        Me.MnuPopupPowerExport.Text = "&Scheduled Tasks"
        '
        'cmnuActionOpen
        '
        Me.cmnuActionOpen.Name = "cmnuActionOpen"
        Me.cmnuActionOpen.Size = New System.Drawing.Size(128, 22)
        Me.cmnuActionOpen.Text = "&Open"
        '
        'cmnuActionAutoHide
        '
        Me.cmnuActionAutoHide.Name = "cmnuActionAutoHide"
        Me.cmnuActionAutoHide.Size = New System.Drawing.Size(128, 22)
        Me.cmnuActionAutoHide.Text = "Auto &Hide"
        '
        'cmnuActionClose
        '
        Me.cmnuActionClose.Name = "cmnuActionClose"
        Me.cmnuActionClose.Size = New System.Drawing.Size(128, 22)
        Me.cmnuActionClose.Text = "&Close"
        '
        'CMenuForActionPane
        '
        Me.CMenuForActionPane.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuActionOpen, Me.cmnuActionAutoHide, Me.cmnuActionClose})
        Me.CMenuForActionPane.Name = "CMenuForActonPane"
        Me.CMenuForActionPane.Size = New System.Drawing.Size(129, 70)
        '
        'fraActionPane
        '
        Me.fraActionPane.BackColor = System.Drawing.SystemColors.Window
        Me.fraActionPane.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraActionPane.Controls.Add(Me.pbDown)
        Me.fraActionPane.Controls.Add(Me.pbUP)
        Me.fraActionPane.Controls.Add(Me.fraStandardAction)
        Me.fraActionPane.Controls.Add(Me.pbHideOFF)
        Me.fraActionPane.Controls.Add(Me.fraActionTitle)
        Me.fraActionPane.Controls.Add(Me.pbHideON)
        Me.fraActionPane.Dock = System.Windows.Forms.DockStyle.Right
        Me.fraActionPane.Location = New System.Drawing.Point(502, 0)
        Me.fraActionPane.Name = "fraActionPane"
        Me.fraActionPane.Size = New System.Drawing.Size(243, 569)
        Me.fraActionPane.TabIndex = 19
        Me.fraActionPane.Visible = False
        '
        'pbDown
        '
        Me.pbDown.Image = CType(resources.GetObject("pbDown.Image"), System.Drawing.Image)
        Me.pbDown.Location = New System.Drawing.Point(126, 466)
        Me.pbDown.Name = "pbDown"
        Me.pbDown.Size = New System.Drawing.Size(16, 16)
        Me.pbDown.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbDown.TabIndex = 9
        Me.pbDown.TabStop = False
        Me.pbDown.Visible = False
        '
        'pbUP
        '
        Me.pbUP.Image = CType(resources.GetObject("pbUP.Image"), System.Drawing.Image)
        Me.pbUP.Location = New System.Drawing.Point(104, 466)
        Me.pbUP.Name = "pbUP"
        Me.pbUP.Size = New System.Drawing.Size(16, 16)
        Me.pbUP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbUP.TabIndex = 8
        Me.pbUP.TabStop = False
        Me.pbUP.Visible = False
        '
        'fraStandardAction
        '
        Me.fraStandardAction.BackColor = System.Drawing.SystemColors.Control
        Me.fraStandardAction.Controls.Add(Me.TvwActionStandard)
        Me.fraStandardAction.Controls.Add(Me.fraActionOpenButton)
        Me.fraStandardAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraStandardAction.Location = New System.Drawing.Point(0, 21)
        Me.fraStandardAction.Name = "fraStandardAction"
        Me.fraStandardAction.Size = New System.Drawing.Size(239, 544)
        Me.fraStandardAction.TabIndex = 13
        '
        'TvwActionStandard
        '
        Me.TvwActionStandard.ContextMenuStrip = Me.CMenuForActionPane
        Me.TvwActionStandard.Cursor = System.Windows.Forms.Cursors.Default
        Me.TvwActionStandard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TvwActionStandard.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TvwActionStandard.HideSelection = False
        Me.TvwActionStandard.ImageIndex = 0
        Me.TvwActionStandard.ImageList = Me.SmallIconImages
        Me.TvwActionStandard.Indent = 20
        Me.TvwActionStandard.ItemHeight = 20
        Me.TvwActionStandard.Location = New System.Drawing.Point(0, 0)
        Me.TvwActionStandard.Name = "TvwActionStandard"
        TreeNode147.ImageKey = "builtin"
        TreeNode147.Name = "builtinrpt"
        TreeNode147.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode147.SelectedImageKey = "builtin"
        TreeNode147.Tag = "BR"
        TreeNode147.Text = "Built-in Reports     "
        TreeNode267.ImageKey = "priv"
        TreeNode267.Name = "Report226"
        TreeNode267.SelectedImageKey = "priv"
        TreeNode267.Tag = "dacrpt"
        TreeNode267.Text = "Effective DAC permissions for specific users and groups on folders"
        TreeNode268.ImageKey = "priv"
        TreeNode268.Name = "Report216"
        TreeNode268.SelectedImageKey = "priv"
        TreeNode268.Tag = "dacrpt"
        TreeNode268.Text = "Effective DAC permissions for Accounts having permissions on specific folders"
        TreeNode269.ImageKey = "priv"
        TreeNode269.Name = "Report217"
        TreeNode269.SelectedImageKey = "priv"
        TreeNode269.Tag = "dacrpt"
        TreeNode269.Text = "List of Central Access Policies (CAP) and Central Access Rules on the Domain"
        TreeNode270.ImageKey = "priv"
        TreeNode270.Name = "Report218"
        TreeNode270.SelectedImageKey = "priv"
        TreeNode270.Tag = "dacrpt"
        TreeNode270.Text = "Folders affected/not affected by DAC Central Access Policies"
        TreeNode180.ImageKey = "summary1"
        TreeNode180.Name = "DACReport"
        TreeNode180.NodeFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode180.SelectedImageKey = "summary1"
        TreeNode180.Tag = "DR"
        TreeNode180.Text = "DAC Reports   "
        TreeNode271.ImageKey = "report"
        TreeNode271.Name = "Report231"
        TreeNode271.SelectedImageKey = "report"
        TreeNode271.Tag = "svrpt"
        TreeNode271.Text = "List of all explicit permissions for folders"
        TreeNode272.ImageKey = "report"
        TreeNode272.Name = "Report232"
        TreeNode272.SelectedImageKey = "report"
        TreeNode272.Tag = "svrpt"
        TreeNode272.Text = "List of folders with broken inheritance and their permissions"
        TreeNode273.ImageKey = "report"
        TreeNode273.Name = "Report233"
        TreeNode273.SelectedImageKey = "report"
        TreeNode273.Tag = "svrpt"
        TreeNode273.Text = "List of permissions for orphaned accounts on folders"
        TreeNode274.ImageKey = "report"
        TreeNode274.Name = "Report234"
        TreeNode274.SelectedImageKey = "report"
        TreeNode274.Tag = "svrpt"
        TreeNode274.Text = "List of permissions for disabled user accounts on folders"
        TreeNode275.ImageKey = "report"
        TreeNode275.Name = "Report235"
        TreeNode275.SelectedImageKey = "report"
        TreeNode275.Tag = "svrpt"
        TreeNode275.Text = "List of permissions for accounts having destructive access on folders"
        TreeNode276.ImageKey = "report"
        TreeNode276.Name = "Report236"
        TreeNode276.SelectedImageKey = "report"
        TreeNode276.Tag = "svrpt"
        TreeNode276.Text = "List of folders that have Deny permissions set ( both Explicit and Inherited)"
        TreeNode277.ImageKey = "report"
        TreeNode277.Name = "Report237"
        TreeNode277.SelectedImageKey = "report"
        TreeNode277.Tag = "svrpt"
        TreeNode277.Text = "List of user accounts that have indirect access to folders due to nested group mem" & _
    "bership"
        TreeNode278.ImageKey = "report"
        TreeNode278.Name = "Report238"
        TreeNode278.SelectedImageKey = "report"
        TreeNode278.Tag = "svrpt"
        TreeNode278.Text = "List of Effective access for specific users and groups on folders"
        TreeNode279.ImageKey = "report"
        TreeNode279.Name = "Report239"
        TreeNode279.SelectedImageKey = "report"
        TreeNode279.Tag = "svrpt"
        TreeNode279.Text = "List of folders that have permissions for ‘Everyone’ group"
        TreeNode280.ImageKey = "report"
        TreeNode280.Name = "Report240"
        TreeNode280.SelectedImageKey = "report"
        TreeNode280.Tag = "svrpt"
        TreeNode280.Text = "List of folders that have different permissions from parent folder"
        TreeNode281.ImageKey = "Permissions1.png"
        TreeNode281.Name = "SecVulner"
        TreeNode281.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode281.SelectedImageKey = "Permissions1.png"
        TreeNode281.Tag = "SV"
        TreeNode281.Text = "Security Vulnerabilities Reports         "
        Me.TvwActionStandard.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode147, TreeNode180, TreeNode281})
        Me.TvwActionStandard.SelectedImageIndex = 0
        Me.TvwActionStandard.Size = New System.Drawing.Size(239, 512)
        Me.TvwActionStandard.TabIndex = 7
        '
        'fraActionOpenButton
        '
        Me.fraActionOpenButton.BackColor = System.Drawing.SystemColors.Control
        Me.fraActionOpenButton.Controls.Add(Me.cmdFind)
        Me.fraActionOpenButton.Controls.Add(Me.txtFind)
        Me.fraActionOpenButton.Controls.Add(Me.cmdOpen)
        Me.fraActionOpenButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraActionOpenButton.Location = New System.Drawing.Point(0, 512)
        Me.fraActionOpenButton.Name = "fraActionOpenButton"
        Me.fraActionOpenButton.Size = New System.Drawing.Size(239, 32)
        Me.fraActionOpenButton.TabIndex = 10
        '
        'cmdFind
        '
        Me.cmdFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdFind.Location = New System.Drawing.Point(82, 6)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(25, 21)
        Me.cmdFind.TabIndex = 11
        Me.cmdFind.Tag = "Find"
        Me.cmdFind.UseVisualStyleBackColor = True
        Me.cmdFind.Visible = False
        '
        'txtFind
        '
        Me.txtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFind.Location = New System.Drawing.Point(4, 6)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(81, 20)
        Me.txtFind.TabIndex = 10
        Me.txtFind.Visible = False
        '
        'cmdOpen
        '
        Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpen.Location = New System.Drawing.Point(159, 6)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(72, 21)
        Me.cmdOpen.TabIndex = 9
        Me.cmdOpen.Text = "&Open"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'pbHideOFF
        '
        Me.pbHideOFF.Image = CType(resources.GetObject("pbHideOFF.Image"), System.Drawing.Image)
        Me.pbHideOFF.Location = New System.Drawing.Point(15, 467)
        Me.pbHideOFF.Name = "pbHideOFF"
        Me.pbHideOFF.Size = New System.Drawing.Size(16, 16)
        Me.pbHideOFF.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbHideOFF.TabIndex = 0
        Me.pbHideOFF.TabStop = False
        Me.pbHideOFF.Visible = False
        '
        'fraActionTitle
        '
        Me.fraActionTitle.Controls.Add(Me.pbClose)
        Me.fraActionTitle.Controls.Add(Me.pbAutoHide)
        Me.fraActionTitle.Controls.Add(Me.lblActionTitle)
        Me.fraActionTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraActionTitle.Location = New System.Drawing.Point(0, 0)
        Me.fraActionTitle.Name = "fraActionTitle"
        Me.fraActionTitle.Size = New System.Drawing.Size(239, 21)
        Me.fraActionTitle.TabIndex = 1
        '
        'pbClose
        '
        Me.pbClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbClose.BackColor = System.Drawing.SystemColors.Control
        Me.pbClose.Image = CType(resources.GetObject("pbClose.Image"), System.Drawing.Image)
        Me.pbClose.Location = New System.Drawing.Point(222, 1)
        Me.pbClose.Name = "pbClose"
        Me.pbClose.Size = New System.Drawing.Size(16, 16)
        Me.pbClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbClose.TabIndex = 12
        Me.pbClose.TabStop = False
        '
        'pbAutoHide
        '
        Me.pbAutoHide.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbAutoHide.BackColor = System.Drawing.SystemColors.Control
        Me.pbAutoHide.Image = CType(resources.GetObject("pbAutoHide.Image"), System.Drawing.Image)
        Me.pbAutoHide.Location = New System.Drawing.Point(204, 1)
        Me.pbAutoHide.Name = "pbAutoHide"
        Me.pbAutoHide.Size = New System.Drawing.Size(16, 16)
        Me.pbAutoHide.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbAutoHide.TabIndex = 1
        Me.pbAutoHide.TabStop = False
        '
        'lblActionTitle
        '
        Me.lblActionTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblActionTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblActionTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActionTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblActionTitle.Name = "lblActionTitle"
        Me.lblActionTitle.Size = New System.Drawing.Size(239, 20)
        Me.lblActionTitle.TabIndex = 0
        Me.lblActionTitle.Text = "Reports"
        '
        'pbHideON
        '
        Me.pbHideON.Image = CType(resources.GetObject("pbHideON.Image"), System.Drawing.Image)
        Me.pbHideON.Location = New System.Drawing.Point(37, 467)
        Me.pbHideON.Name = "pbHideON"
        Me.pbHideON.Size = New System.Drawing.Size(16, 16)
        Me.pbHideON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbHideON.TabIndex = 1
        Me.pbHideON.TabStop = False
        Me.pbHideON.Visible = False
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter1.Location = New System.Drawing.Point(499, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 569)
        Me.Splitter1.TabIndex = 20
        Me.Splitter1.TabStop = False
        Me.Splitter1.Visible = False
        '
        'tbAction
        '
        Me.tbAction.BackColor = System.Drawing.SystemColors.Control
        Me.tbAction.Dock = System.Windows.Forms.DockStyle.Right
        Me.tbAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbAction.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbAction.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlpShowActionFrame})
        Me.tbAction.Location = New System.Drawing.Point(713, 0)
        Me.tbAction.Name = "tbAction"
        Me.tbAction.Size = New System.Drawing.Size(32, 569)
        Me.tbAction.TabIndex = 18
        Me.tbAction.Text = "ToolStrip1"
        Me.tbAction.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
        Me.tbAction.Visible = False
        '
        'tlpShowActionFrame
        '
        Me.tlpShowActionFrame.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tlpShowActionFrame.Image = CType(resources.GetObject("tlpShowActionFrame.Image"), System.Drawing.Image)
        Me.tlpShowActionFrame.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlpShowActionFrame.Name = "tlpShowActionFrame"
        Me.tlpShowActionFrame.Size = New System.Drawing.Size(21, 65)
        Me.tlpShowActionFrame.Text = "Reports"
        Me.tlpShowActionFrame.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
        Me.tlpShowActionFrame.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Location = New System.Drawing.Point(0, 0)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(745, 0)
        Me.Picture1.TabIndex = 2
        Me.Picture1.TabStop = False
        '
        'MdiMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(745, 589)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.fraActionPane)
        Me.Controls.Add(Me.tbAction)
        Me.Controls.Add(Me.sbrPanel)
        Me.Controls.Add(Me.Picture1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Location = New System.Drawing.Point(11, 30)
        Me.Name = "mdiARK"
        Me.Text = "Pelvera NTFS Security Management Suite"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SbrMain.ResumeLayout(False)
        Me.SbrMain.PerformLayout()
        Me.sbrPanel.ResumeLayout(False)
        Me.sbrPanel.PerformLayout()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fswWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuContextMenu.ResumeLayout(False)
        Me.CMenuForActionPane.ResumeLayout(False)
        Me.fraActionPane.ResumeLayout(False)
        Me.fraActionPane.PerformLayout()
        CType(Me.pbDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbUP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStandardAction.ResumeLayout(False)
        Me.fraActionOpenButton.ResumeLayout(False)
        Me.fraActionOpenButton.PerformLayout()
        CType(Me.pbHideOFF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraActionTitle.ResumeLayout(False)
        Me.fraActionTitle.PerformLayout()
        CType(Me.pbClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbAutoHide, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHideON, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbAction.ResumeLayout(False)
        Me.tbAction.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
