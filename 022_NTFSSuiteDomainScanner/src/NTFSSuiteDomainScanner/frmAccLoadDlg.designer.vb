Namespace NTFSSuiteDomainScanner
Partial Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer

    Public Const MODULE_NAME As String = "frmAccLoadDlg"

    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccLoadDlg))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.cmdFind = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.tsAdd = New System.Windows.Forms.Button
        Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
        Me.pnlDomains = New System.Windows.Forms.Panel
        Me.tbrTools = New System.Windows.Forms.ToolStrip
        Me.cmdRefresh = New System.Windows.Forms.ToolStripButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.tvwUserListServers = New System.Windows.Forms.TreeView
        Me.chkADServers = New System.Windows.Forms.CheckBox
        Me.chkADDomainControllers = New System.Windows.Forms.CheckBox
        Me.chkADWorkstations = New System.Windows.Forms.CheckBox
        Me.btnAddDomains = New System.Windows.Forms.Button
        Me.btnAD = New System.Windows.Forms.Button
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.optAD = New System.Windows.Forms.RadioButton
        Me.optNetBrowser = New System.Windows.Forms.RadioButton
        Me.tvwScanProfiles = New System.Windows.Forms.TreeView
        Me.pnlScanProfiles = New System.Windows.Forms.Panel
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.lblDomain = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdNetworkShares = New System.Windows.Forms.Button
        Me.cmdScanProfiles = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.ImgChecklist = New System.Windows.Forms.ImageList(Me._components)
        Me.pnlDomains.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.pnlScanProfiles.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(394, 483)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 27)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(474, 483)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 27)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 15)
        Me.Label5.TabIndex = 110
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(550, 54)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 55)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(589, 3)
        Me.GroupBox2.TabIndex = 113
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        Me.GroupBox2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 490)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 15)
        Me.Label1.TabIndex = 115
        Me.Label1.Text = "Find:"
        Me.Label1.Visible = False
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(41, 487)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(179, 21)
        Me.txtSearch.TabIndex = 116
        Me.txtSearch.Visible = False
        '
        'cmdFind
        '
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.Location = New System.Drawing.Point(227, 480)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(37, 33)
        Me.cmdFind.TabIndex = 117
        Me.cmdFind.UseVisualStyleBackColor = True
        Me.cmdFind.Visible = False
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(272, 483)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(51, 27)
        Me.cmdClear.TabIndex = 118
        Me.cmdClear.Text = "Cl&ear"
        Me.cmdClear.UseVisualStyleBackColor = True
        Me.cmdClear.Visible = False
        '
        'tsAdd
        '
        Me.tsAdd.Image = CType(resources.GetObject("tsAdd.Image"), System.Drawing.Image)
        Me.tsAdd.Location = New System.Drawing.Point(332, 450)
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(117, 27)
        Me.tsAdd.TabIndex = 121
        Me.tsAdd.Text = "Add &Domains"
        Me.tsAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.tsAdd.UseVisualStyleBackColor = True
        Me.tsAdd.Visible = False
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
        '
        'pnlDomains
        '
        Me.pnlDomains.Controls.Add(Me.tbrTools)
        Me.pnlDomains.Controls.Add(Me.GroupBox3)
        Me.pnlDomains.Controls.Add(Me.Label3)
        Me.pnlDomains.Controls.Add(Me.tvwUserListServers)
        Me.pnlDomains.Controls.Add(Me.chkADServers)
        Me.pnlDomains.Controls.Add(Me.chkADDomainControllers)
        Me.pnlDomains.Controls.Add(Me.chkADWorkstations)
        Me.pnlDomains.Controls.Add(Me.btnAddDomains)
        Me.pnlDomains.Controls.Add(Me.btnAD)
        Me.pnlDomains.Controls.Add(Me.btnBrowse)
        Me.pnlDomains.Controls.Add(Me.optAD)
        Me.pnlDomains.Controls.Add(Me.optNetBrowser)
        Me.pnlDomains.Location = New System.Drawing.Point(0, 137)
        Me.pnlDomains.Name = "pnlDomains"
        Me.pnlDomains.Size = New System.Drawing.Size(550, 336)
        Me.pnlDomains.TabIndex = 125
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdRefresh})
        Me.tbrTools.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tbrTools.Location = New System.Drawing.Point(3, 109)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 168
        '
        'cmdRefresh
        '
        Me.cmdRefresh.ForeColor = System.Drawing.Color.OrangeRed
        Me.cmdRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(50, 19)
        Me.cmdRefresh.Tag = "Refresh"
        Me.cmdRefresh.Text = "&Refresh"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(-1, 60)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(540, 2)
        Me.GroupBox3.TabIndex = 113
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox3"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(536, 57)
        Me.Label3.TabIndex = 112
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 24
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(3, 132)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(547, 200)
        Me.tvwUserListServers.TabIndex = 108
        '
        'chkADServers
        '
        Me.chkADServers.AutoSize = True
        Me.chkADServers.Checked = True
        Me.chkADServers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkADServers.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkADServers.Location = New System.Drawing.Point(299, 98)
        Me.chkADServers.Name = "chkADServers"
        Me.chkADServers.Size = New System.Drawing.Size(66, 18)
        Me.chkADServers.TabIndex = 57
        Me.chkADServers.Text = "&Servers"
        Me.chkADServers.UseVisualStyleBackColor = True
        '
        'chkADDomainControllers
        '
        Me.chkADDomainControllers.AutoSize = True
        Me.chkADDomainControllers.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkADDomainControllers.Location = New System.Drawing.Point(166, 98)
        Me.chkADDomainControllers.Name = "chkADDomainControllers"
        Me.chkADDomainControllers.Size = New System.Drawing.Size(127, 18)
        Me.chkADDomainControllers.TabIndex = 56
        Me.chkADDomainControllers.Text = "&Domain Controllers"
        Me.chkADDomainControllers.UseVisualStyleBackColor = True
        '
        'chkADWorkstations
        '
        Me.chkADWorkstations.AutoSize = True
        Me.chkADWorkstations.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkADWorkstations.Location = New System.Drawing.Point(371, 98)
        Me.chkADWorkstations.Name = "chkADWorkstations"
        Me.chkADWorkstations.Size = New System.Drawing.Size(97, 18)
        Me.chkADWorkstations.TabIndex = 55
        Me.chkADWorkstations.Text = "&Workstations"
        Me.chkADWorkstations.UseVisualStyleBackColor = True
        '
        'btnAddDomains
        '
        Me.btnAddDomains.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddDomains.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddDomains.Location = New System.Drawing.Point(433, 65)
        Me.btnAddDomains.Name = "btnAddDomains"
        Me.btnAddDomains.Size = New System.Drawing.Size(90, 27)
        Me.btnAddDomains.TabIndex = 54
        Me.btnAddDomains.Text = "Add Do&mains"
        Me.btnAddDomains.UseVisualStyleBackColor = True
        '
        'btnAD
        '
        Me.btnAD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAD.ForeColor = System.Drawing.SystemColors.Control
        Me.btnAD.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.btnAD.Location = New System.Drawing.Point(408, 68)
        Me.btnAD.Name = "btnAD"
        Me.btnAD.Size = New System.Drawing.Size(19, 19)
        Me.btnAD.TabIndex = 53
        Me.btnAD.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowse.ForeColor = System.Drawing.SystemColors.Control
        Me.btnBrowse.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.btnBrowse.Location = New System.Drawing.Point(201, 66)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(19, 19)
        Me.btnBrowse.TabIndex = 52
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'optAD
        '
        Me.optAD.AutoSize = True
        Me.optAD.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAD.Location = New System.Drawing.Point(226, 69)
        Me.optAD.Name = "optAD"
        Me.optAD.Size = New System.Drawing.Size(184, 18)
        Me.optAD.TabIndex = 51
        Me.optAD.Text = "Use &Active Directory Services"
        Me.optAD.UseVisualStyleBackColor = True
        '
        'optNetBrowser
        '
        Me.optNetBrowser.AutoSize = True
        Me.optNetBrowser.Checked = True
        Me.optNetBrowser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optNetBrowser.Location = New System.Drawing.Point(9, 67)
        Me.optNetBrowser.Name = "optNetBrowser"
        Me.optNetBrowser.Size = New System.Drawing.Size(194, 18)
        Me.optNetBrowser.TabIndex = 50
        Me.optNetBrowser.TabStop = True
        Me.optNetBrowser.Text = "Use Computer &Browser Service"
        Me.optNetBrowser.UseVisualStyleBackColor = True
        '
        'tvwScanProfiles
        '
        Me.tvwScanProfiles.Location = New System.Drawing.Point(8, 74)
        Me.tvwScanProfiles.Name = "tvwScanProfiles"
        Me.tvwScanProfiles.Size = New System.Drawing.Size(534, 245)
        Me.tvwScanProfiles.TabIndex = 126
        '
        'pnlScanProfiles
        '
        Me.pnlScanProfiles.Controls.Add(Me.GroupBox6)
        Me.pnlScanProfiles.Controls.Add(Me.lblDomain)
        Me.pnlScanProfiles.Controls.Add(Me.tvwScanProfiles)
        Me.pnlScanProfiles.Location = New System.Drawing.Point(0, 137)
        Me.pnlScanProfiles.Name = "pnlScanProfiles"
        Me.pnlScanProfiles.Size = New System.Drawing.Size(550, 333)
        Me.pnlScanProfiles.TabIndex = 127
        '
        'GroupBox6
        '
        Me.GroupBox6.Location = New System.Drawing.Point(-2, 65)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(583, 2)
        Me.GroupBox6.TabIndex = 128
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "GroupBox6"
        '
        'lblDomain
        '
        Me.lblDomain.BackColor = System.Drawing.Color.Transparent
        Me.lblDomain.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDomain.Location = New System.Drawing.Point(5, 5)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(542, 57)
        Me.lblDomain.TabIndex = 127
        Me.lblDomain.Text = resources.GetString("lblDomain.Text")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Panel1.Controls.Add(Me.cmdNetworkShares)
        Me.Panel1.Controls.Add(Me.cmdScanProfiles)
        Me.Panel1.Location = New System.Drawing.Point(0, 61)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(550, 69)
        Me.Panel1.TabIndex = 128
        '
        'cmdNetworkShares
        '
        Me.cmdNetworkShares.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cmdNetworkShares.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.cmdNetworkShares.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNetworkShares.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNetworkShares.Location = New System.Drawing.Point(6, 8)
        Me.cmdNetworkShares.Name = "cmdNetworkShares"
        Me.cmdNetworkShares.Size = New System.Drawing.Size(198, 54)
        Me.cmdNetworkShares.TabIndex = 4
        Me.cmdNetworkShares.Text = "Brows&e Network domains to select Users and Groups"
        Me.cmdNetworkShares.UseVisualStyleBackColor = False
        '
        'cmdScanProfiles
        '
        Me.cmdScanProfiles.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cmdScanProfiles.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.cmdScanProfiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdScanProfiles.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScanProfiles.Location = New System.Drawing.Point(220, 8)
        Me.cmdScanProfiles.Name = "cmdScanProfiles"
        Me.cmdScanProfiles.Size = New System.Drawing.Size(150, 54)
        Me.cmdScanProfiles.TabIndex = 3
        Me.cmdScanProfiles.Text = "Scan &Profiles"
        Me.cmdScanProfiles.UseVisualStyleBackColor = False
        '
        'ImgChecklist
        '
        Me.ImgChecklist.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgChecklist.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgChecklist.Images.SetKeyName(0, "Refresh")
        '
        'frmAccLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 512)
        Me.Controls.Add(Me.pnlDomains)
        Me.Controls.Add(Me.pnlScanProfiles)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tsAdd)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label5)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = MODULE_NAME
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Accounts"
        Me.pnlDomains.ResumeLayout(False)
        Me.pnlDomains.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.pnlScanProfiles.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
End Class
End Namespace
