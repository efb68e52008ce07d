Namespace NtfsSecurityReports
Partial Class frmEnterpriseWithShares
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterpriseWithShares))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
		Me.cmdEditProfile = New System.Windows.Forms.Button()
		Me.cmdNewProfile = New System.Windows.Forms.Button()
		Me.optScanOption1 = New System.Windows.Forms.RadioButton()
		Me.cboScanProfiles = New System.Windows.Forms.ComboBox()
		Me.tvwEnterprise = New System.Windows.Forms.TreeView()
		Me.optScanOption0 = New System.Windows.Forms.RadioButton()
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.cmdApplyTo = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.FraSeparator = New System.Windows.Forms.GroupBox()
		Me.tvwSelected = New System.Windows.Forms.TreeView()
		Me.tvwApplyToReports = New System.Windows.Forms.TreeView()
		Me.lblDescription = New System.Windows.Forms.Label()
		Me.addstrip = New System.Windows.Forms.ToolStrip()
		Me.AddDomainsToolButton = New System.Windows.Forms.ToolStripButton()
		Me.BrowserServiceGroup = New System.Windows.Forms.GroupBox()
		Me.BrowserPictureBox = New System.Windows.Forms.PictureBox()
		Me.BrowserServiceLabel = New System.Windows.Forms.Label()
		Me.FileServerPanel = New System.Windows.Forms.Panel()
		Me.MainTabs = New System.Windows.Forms.TabControl()
		Me.ScanTab = New System.Windows.Forms.TabPage()
		Me.CloseButton = New System.Windows.Forms.Button()
		Me.ScanAllCheck = New System.Windows.Forms.CheckBox()
		Me.ScanSelectedCheck = New System.Windows.Forms.CheckBox()
		Me.ScanNoneCheck = New System.Windows.Forms.CheckBox()
		Me.ApplyButton = New System.Windows.Forms.Button()
		Me.HelpButton = New System.Windows.Forms.Button()
		Me.SelectButton = New System.Windows.Forms.Button()
		Me.ScanProfileRadio = New System.Windows.Forms.RadioButton()
		Me.ScanOptionRadio = New System.Windows.Forms.RadioButton()
		Me.ApplyTab = New System.Windows.Forms.TabPage()
		Me.ReportTreeView = New System.Windows.Forms.TreeView()
		Me.addstrip.SuspendLayout()
		Me.BrowserServiceGroup.SuspendLayout()
		CType(Me.BrowserPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.FileServerPanel.SuspendLayout()
		Me.MainTabs.SuspendLayout()
		Me.ScanTab.SuspendLayout()
		Me.ApplyTab.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdEditProfile
		'
		Me.cmdEditProfile.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEditProfile.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEditProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEditProfile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
		Me.cmdEditProfile.Location = New System.Drawing.Point(141, 368)
		Me.cmdEditProfile.Name = "cmdEditProfile"
		Me.cmdEditProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEditProfile.Size = New System.Drawing.Size(10, 10)
		Me.cmdEditProfile.TabIndex = 5
		Me.cmdEditProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.cmdEditProfile, "Edit Profile")
		Me.cmdEditProfile.UseVisualStyleBackColor = False
		Me.cmdEditProfile.Visible = False
		'
		'cmdNewProfile
		'
		Me.cmdNewProfile.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNewProfile.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNewProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNewProfile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
		Me.cmdNewProfile.Location = New System.Drawing.Point(111, 368)
		Me.cmdNewProfile.Name = "cmdNewProfile"
		Me.cmdNewProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNewProfile.Size = New System.Drawing.Size(10, 10)
		Me.cmdNewProfile.TabIndex = 4
		Me.cmdNewProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.ToolTip1.SetToolTip(Me.cmdNewProfile, "New Profile")
		Me.cmdNewProfile.UseVisualStyleBackColor = False
		Me.cmdNewProfile.Visible = False
		'
		'optScanOption1
		'
		Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
		Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
		Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optScanOption1.Location = New System.Drawing.Point(4, 360)
		Me.optScanOption1.Name = "optScanOption1"
		Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optScanOption1.Size = New System.Drawing.Size(18, 10)
		Me.optScanOption1.TabIndex = 2
		Me.optScanOption1.Text = "Select Scan &Profile:"
		Me.optScanOption1.UseVisualStyleBackColor = False
		Me.optScanOption1.Visible = False
		'
		'cboScanProfiles
		'
		Me.cboScanProfiles.BackColor = System.Drawing.SystemColors.Window
		Me.cboScanProfiles.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboScanProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboScanProfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboScanProfiles.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboScanProfiles.Location = New System.Drawing.Point(122, 356)
		Me.cboScanProfiles.Name = "cboScanProfiles"
		Me.cboScanProfiles.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboScanProfiles.Size = New System.Drawing.Size(10, 21)
		Me.cboScanProfiles.TabIndex = 3
		Me.cboScanProfiles.Visible = False
		'
		'tvwEnterprise
		'
		Me.tvwEnterprise.BackColor = System.Drawing.Color.White
		Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwEnterprise.Indent = 20
		Me.tvwEnterprise.ItemHeight = 20
		Me.tvwEnterprise.Location = New System.Drawing.Point(3, 80)
		Me.tvwEnterprise.Name = "tvwEnterprise"
		Me.tvwEnterprise.Size = New System.Drawing.Size(428, 215)
		Me.tvwEnterprise.TabIndex = 1
		'
		'optScanOption0
		'
		Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
		Me.optScanOption0.Checked = True
		Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optScanOption0.Location = New System.Drawing.Point(24, 366)
		Me.optScanOption0.Name = "optScanOption0"
		Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optScanOption0.Size = New System.Drawing.Size(111, 10)
		Me.optScanOption0.TabIndex = 0
		Me.optScanOption0.TabStop = True
		Me.optScanOption0.Text = "&Select Domain/Server"
		Me.optScanOption0.UseVisualStyleBackColor = False
		Me.optScanOption0.Visible = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(0, 35)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(443, 2)
		Me.Frame2.TabIndex = 13
		Me.Frame2.TabStop = False
		'
		'cmdApplyTo
		'
		Me.cmdApplyTo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdApplyTo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdApplyTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdApplyTo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdApplyTo.Location = New System.Drawing.Point(4, 368)
		Me.cmdApplyTo.Name = "cmdApplyTo"
		Me.cmdApplyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdApplyTo.Size = New System.Drawing.Size(10, 10)
		Me.cmdApplyTo.TabIndex = 6
		Me.cmdApplyTo.Text = "&Apply to Reports..."
		Me.cmdApplyTo.UseVisualStyleBackColor = True
		Me.cmdApplyTo.Visible = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(369, 362)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(71, 23)
		Me.cmdCancel.TabIndex = 8
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(294, 362)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(71, 23)
		Me.cmdOK.TabIndex = 7
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'FraSeparator
		'
		Me.FraSeparator.BackColor = System.Drawing.SystemColors.Control
		Me.FraSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FraSeparator.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FraSeparator.Location = New System.Drawing.Point(1, 347)
		Me.FraSeparator.Name = "FraSeparator"
		Me.FraSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FraSeparator.Size = New System.Drawing.Size(450, 2)
		Me.FraSeparator.TabIndex = 9
		Me.FraSeparator.TabStop = False
		'
		'tvwSelected
		'
		Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwSelected.Indent = 20
		Me.tvwSelected.ItemHeight = 20
		Me.tvwSelected.Location = New System.Drawing.Point(0, 122)
		Me.tvwSelected.Name = "tvwSelected"
		Me.tvwSelected.Size = New System.Drawing.Size(333, 171)
		Me.tvwSelected.TabIndex = 10
		Me.tvwSelected.Visible = False
		'
		'tvwApplyToReports
		'
		Me.tvwApplyToReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwApplyToReports.Indent = 20
		Me.tvwApplyToReports.Location = New System.Drawing.Point(0, 122)
		Me.tvwApplyToReports.Name = "tvwApplyToReports"
		Me.tvwApplyToReports.Size = New System.Drawing.Size(329, 177)
		Me.tvwApplyToReports.TabIndex = 11
		Me.tvwApplyToReports.Visible = False
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
		Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDescription.Location = New System.Drawing.Point(1, 0)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDescription.Size = New System.Drawing.Size(443, 30)
		Me.lblDescription.TabIndex = 12
		Me.lblDescription.Text = resources.GetString("lblDescription.Text")
		'
		'addstrip
		'
		Me.addstrip.AutoSize = False
		Me.addstrip.CanOverflow = False
		Me.addstrip.Dock = System.Windows.Forms.DockStyle.None
		Me.addstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDomainsToolButton})
		Me.addstrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
		Me.addstrip.Location = New System.Drawing.Point(345, 39)
		Me.addstrip.Name = "addstrip"
		Me.addstrip.Size = New System.Drawing.Size(93, 19)
		Me.addstrip.TabIndex = 15
		Me.addstrip.Text = "ToolStrip1"
		'
		'ToolStripButton1
		'
		Me.AddDomainsToolButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
		Me.AddDomainsToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.AddDomainsToolButton.Name = "ToolStripButton1"
		Me.AddDomainsToolButton.Size = New System.Drawing.Size(99, 20)
		Me.AddDomainsToolButton.Text = "&Add Domains"
		'
		'grpBrowserService
		'
		Me.BrowserServiceGroup.BackColor = System.Drawing.Color.White
		Me.BrowserServiceGroup.Controls.Add(Me.BrowserPictureBox)
		Me.BrowserServiceGroup.Controls.Add(Me.BrowserServiceLabel)
		Me.BrowserServiceGroup.Location = New System.Drawing.Point(2, 273)
		Me.BrowserServiceGroup.Name = "grpBrowserService"
		Me.BrowserServiceGroup.Size = New System.Drawing.Size(436, 72)
		Me.BrowserServiceGroup.TabIndex = 16
		Me.BrowserServiceGroup.TabStop = False
		Me.BrowserServiceGroup.Visible = False
		'
		'PictureBox1
		'
		Me.BrowserPictureBox.Location = New System.Drawing.Point(3, 10)
		Me.BrowserPictureBox.Name = "PictureBox1"
		Me.BrowserPictureBox.Size = New System.Drawing.Size(32, 32)
		Me.BrowserPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.BrowserPictureBox.TabIndex = 1
		Me.BrowserPictureBox.TabStop = False
		'
		'lblBrowserService
		'
		Me.BrowserServiceLabel.BackColor = System.Drawing.Color.White
		Me.BrowserServiceLabel.Location = New System.Drawing.Point(36, 12)
		Me.BrowserServiceLabel.Name = "lblBrowserService"
		Me.BrowserServiceLabel.Size = New System.Drawing.Size(394, 57)
		Me.BrowserServiceLabel.TabIndex = 0
		'
		'pnlFileServer
		'
		Me.FileServerPanel.Controls.Add(Me.MainTabs)
		Me.FileServerPanel.Location = New System.Drawing.Point(1, 38)
		Me.FileServerPanel.Name = "pnlFileServer"
		Me.FileServerPanel.Size = New System.Drawing.Size(442, 322)
		Me.FileServerPanel.TabIndex = 17
		'
		'TabFileServer
		'
		Me.MainTabs.Controls.Add(Me.ScanTab)
		Me.MainTabs.Controls.Add(Me.ApplyTab)
		Me.MainTabs.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainTabs.Location = New System.Drawing.Point(0, 0)
		Me.MainTabs.Name = "TabFileServer"
		Me.MainTabs.SelectedIndex = 0
		Me.MainTabs.Size = New System.Drawing.Size(442, 322)
		Me.MainTabs.TabIndex = 0
		'
		'tbShareDomain
		'
		Me.ScanTab.Controls.Add(Me.CloseButton)
		Me.ScanTab.Controls.Add(Me.ScanAllCheck)
		Me.ScanTab.Controls.Add(Me.ScanSelectedCheck)
		Me.ScanTab.Controls.Add(Me.ScanNoneCheck)
		Me.ScanTab.Controls.Add(Me.ApplyButton)
		Me.ScanTab.Controls.Add(Me.HelpButton)
		Me.ScanTab.Controls.Add(Me.SelectButton)
		Me.ScanTab.Controls.Add(Me.ScanProfileRadio)
		Me.ScanTab.Controls.Add(Me.ScanOptionRadio)
		Me.ScanTab.Controls.Add(Me.tvwEnterprise)
		Me.ScanTab.Location = New System.Drawing.Point(4, 23)
		Me.ScanTab.Name = "tbShareDomain"
		Me.ScanTab.Padding = New System.Windows.Forms.Padding(3)
		Me.ScanTab.Size = New System.Drawing.Size(434, 295)
		Me.ScanTab.TabIndex = 0
		Me.ScanTab.Text = "Add Shares From Domains"
		Me.ScanTab.UseVisualStyleBackColor = True
		'
		'btnRefresh
		'
		Me.CloseButton.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
		Me.CloseButton.Location = New System.Drawing.Point(402, 84)
		Me.CloseButton.Name = "btnRefresh"
		Me.CloseButton.Size = New System.Drawing.Size(25, 25)
		Me.CloseButton.TabIndex = 102
		Me.CloseButton.UseVisualStyleBackColor = True
		'
		'chkADWorkstations
		'
		Me.ScanAllCheck.AutoSize = True
		Me.ScanAllCheck.Location = New System.Drawing.Point(198, 56)
		Me.ScanAllCheck.Name = "chkADWorkstations"
		Me.ScanAllCheck.Size = New System.Drawing.Size(89, 18)
		Me.ScanAllCheck.TabIndex = 52
		Me.ScanAllCheck.Text = "&Workstations"
		Me.ScanAllCheck.UseVisualStyleBackColor = True
		'
		'chkADServers
		'
		Me.ScanSelectedCheck.AutoSize = True
		Me.ScanSelectedCheck.Checked = True
		Me.ScanSelectedCheck.CheckState = System.Windows.Forms.CheckState.Checked
		Me.ScanSelectedCheck.Location = New System.Drawing.Point(132, 56)
		Me.ScanSelectedCheck.Name = "chkADServers"
		Me.ScanSelectedCheck.Size = New System.Drawing.Size(65, 18)
		Me.ScanSelectedCheck.TabIndex = 51
		Me.ScanSelectedCheck.Text = "&Servers"
		Me.ScanSelectedCheck.UseVisualStyleBackColor = True
		'
		'chkADDomainControllers
		'
		Me.ScanNoneCheck.AutoSize = True
		Me.ScanNoneCheck.Location = New System.Drawing.Point(18, 56)
		Me.ScanNoneCheck.Name = "chkADDomainControllers"
		Me.ScanNoneCheck.Size = New System.Drawing.Size(116, 18)
		Me.ScanNoneCheck.TabIndex = 50
		Me.ScanNoneCheck.Text = "&Domain Controllers"
		Me.ScanNoneCheck.UseVisualStyleBackColor = True
		'
		'btnAddDomains
		'
		Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.ApplyButton.Location = New System.Drawing.Point(202, 26)
		Me.ApplyButton.Name = "btnAddDomains"
		Me.ApplyButton.Size = New System.Drawing.Size(81, 23)
		Me.ApplyButton.TabIndex = 49
		Me.ApplyButton.Text = "A&dd Domains"
		Me.ApplyButton.UseVisualStyleBackColor = True
		'
		'btnAD
		'
		Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.HelpButton.ForeColor = System.Drawing.SystemColors.Control
		Me.HelpButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
		Me.HelpButton.Location = New System.Drawing.Point(170, 23)
		Me.HelpButton.Name = "btnAD"
		Me.HelpButton.Size = New System.Drawing.Size(29, 29)
		Me.HelpButton.TabIndex = 48
		Me.HelpButton.UseVisualStyleBackColor = True
		'
		'btnBrowse
		'
		Me.SelectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.SelectButton.ForeColor = System.Drawing.SystemColors.Control
		Me.SelectButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
		Me.SelectButton.Location = New System.Drawing.Point(188, -4)
		Me.SelectButton.Name = "btnBrowse"
		Me.SelectButton.Size = New System.Drawing.Size(29, 29)
		Me.SelectButton.TabIndex = 47
		Me.SelectButton.UseVisualStyleBackColor = True
		'
		'optAD
		'
		Me.ScanProfileRadio.AutoSize = True
		Me.ScanProfileRadio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ScanProfileRadio.Location = New System.Drawing.Point(8, 30)
		Me.ScanProfileRadio.Name = "optAD"
		Me.ScanProfileRadio.Size = New System.Drawing.Size(166, 17)
		Me.ScanProfileRadio.TabIndex = 46
		Me.ScanProfileRadio.Text = "Use &Active Directory Services"
		Me.ScanProfileRadio.UseVisualStyleBackColor = True
		'
		'optNetBrowser
		'
		Me.ScanOptionRadio.AutoSize = True
		Me.ScanOptionRadio.Checked = True
		Me.ScanOptionRadio.Location = New System.Drawing.Point(8, 3)
		Me.ScanOptionRadio.Name = "optNetBrowser"
		Me.ScanOptionRadio.Size = New System.Drawing.Size(179, 18)
		Me.ScanOptionRadio.TabIndex = 45
		Me.ScanOptionRadio.TabStop = True
		Me.ScanOptionRadio.Text = "Use Computer &Browser Service"
		Me.ScanOptionRadio.UseVisualStyleBackColor = True
		'
		'tbScanprofile
		'
		Me.ApplyTab.Controls.Add(Me.ReportTreeView)
		Me.ApplyTab.Location = New System.Drawing.Point(4, 23)
		Me.ApplyTab.Name = "tbScanprofile"
		Me.ApplyTab.Padding = New System.Windows.Forms.Padding(3)
		Me.ApplyTab.Size = New System.Drawing.Size(434, 295)
		Me.ApplyTab.TabIndex = 1
		Me.ApplyTab.Text = "Scan Profiles"
		Me.ApplyTab.UseVisualStyleBackColor = True
		'
		'tvwScanProfiles
		'
		Me.ReportTreeView.BackColor = System.Drawing.Color.White
		Me.ReportTreeView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ReportTreeView.HideSelection = False
		Me.ReportTreeView.Indent = 20
		Me.ReportTreeView.ItemHeight = 20
		Me.ReportTreeView.Location = New System.Drawing.Point(3, 3)
		Me.ReportTreeView.Name = "tvwScanProfiles"
		Me.ReportTreeView.Size = New System.Drawing.Size(428, 289)
		Me.ReportTreeView.TabIndex = 0
		'
		'frmEnterpriseWithShares
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(444, 388)
		Me.Controls.Add(Me.FileServerPanel)
		Me.Controls.Add(Me.BrowserServiceGroup)
		Me.Controls.Add(Me.cmdEditProfile)
		Me.Controls.Add(Me.optScanOption1)
		Me.Controls.Add(Me.cboScanProfiles)
		Me.Controls.Add(Me.cmdNewProfile)
		Me.Controls.Add(Me.optScanOption0)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.cmdApplyTo)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.FraSeparator)
		Me.Controls.Add(Me.tvwSelected)
		Me.Controls.Add(Me.tvwApplyToReports)
		Me.Controls.Add(Me.lblDescription)
		Me.Controls.Add(Me.addstrip)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmEnterpriseWithShares"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "enterprise"
		Me.Text = "Select Shares "
		Me.addstrip.ResumeLayout(False)
		Me.addstrip.PerformLayout()
		Me.BrowserServiceGroup.ResumeLayout(False)
		Me.BrowserServiceGroup.PerformLayout()
		CType(Me.BrowserPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.FileServerPanel.ResumeLayout(False)
		Me.MainTabs.ResumeLayout(False)
		Me.ScanTab.ResumeLayout(False)
		Me.ScanTab.PerformLayout()
		Me.ApplyTab.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents addstrip As System.Windows.Forms.ToolStrip
	Friend WithEvents AddDomainsToolButton As System.Windows.Forms.ToolStripButton
	Friend WithEvents BrowserServiceGroup As System.Windows.Forms.GroupBox
	Friend WithEvents BrowserServiceLabel As System.Windows.Forms.Label
	Friend WithEvents BrowserPictureBox As System.Windows.Forms.PictureBox
	Friend WithEvents FileServerPanel As System.Windows.Forms.Panel
#End Region
End Class
End Namespace
