Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmCompareShares
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareShares))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.cmdNewProfile = New System.Windows.Forms.Button
        Me.cmdEditProfile = New System.Windows.Forms.Button
        Me.addstrip = New System.Windows.Forms.ToolStrip
        Me.ScanToolButton = New System.Windows.Forms.ToolStripButton
        Me.lblDescription = New System.Windows.Forms.Label
        Me.tvwApplyToReports = New System.Windows.Forms.TreeView
        Me.tvwSelected = New System.Windows.Forms.TreeView
        Me.FraSeparator = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdApplyTo = New System.Windows.Forms.Button
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.optScanOption0 = New System.Windows.Forms.RadioButton
        Me.cboScanProfiles = New System.Windows.Forms.ComboBox
        Me.optScanOption1 = New System.Windows.Forms.RadioButton
        Me.ProfilePanel = New System.Windows.Forms.Panel
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.HelpButton = New System.Windows.Forms.Button
        Me.ExitButton = New System.Windows.Forms.Button
        Me.ReportTree = New System.Windows.Forms.TreeView
        Me.TreePanel = New System.Windows.Forms.Panel
        Me.tbrTools = New System.Windows.Forms.ToolStrip
        Me.RefreshToolButton = New System.Windows.Forms.ToolStripButton
        Me.EnterpriseGroup = New System.Windows.Forms.GroupBox
        Me.HintLabel = New System.Windows.Forms.Label
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.SelectAllCheck = New System.Windows.Forms.CheckBox
        Me.RecurseCheck = New System.Windows.Forms.CheckBox
        Me.FilterCheck = New System.Windows.Forms.CheckBox
        Me.ReportsOption = New System.Windows.Forms.RadioButton
        Me.EnterpriseOption = New System.Windows.Forms.RadioButton
        Me.EnterprisePanel = New System.Windows.Forms.Panel
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.ReportsGroup = New System.Windows.Forms.GroupBox
        Me.IconList = New System.Windows.Forms.ImageList(Me._components)
        Me.addstrip.SuspendLayout()
        Me.ProfilePanel.SuspendLayout()
        Me.TreePanel.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.EnterprisePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdNewProfile
        '
        Me.cmdNewProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.cmdNewProfile.Location = New System.Drawing.Point(13, 396)
        Me.cmdNewProfile.Name = "cmdNewProfile"
        Me.cmdNewProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewProfile.Size = New System.Drawing.Size(12, 11)
        Me.cmdNewProfile.TabIndex = 27
        Me.cmdNewProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdNewProfile, "New Profile")
        Me.cmdNewProfile.UseVisualStyleBackColor = False
        Me.cmdNewProfile.Visible = False
        '
        'cmdEditProfile
        '
        Me.cmdEditProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.cmdEditProfile.Location = New System.Drawing.Point(164, 396)
        Me.cmdEditProfile.Name = "cmdEditProfile"
        Me.cmdEditProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditProfile.Size = New System.Drawing.Size(12, 11)
        Me.cmdEditProfile.TabIndex = 30
        Me.cmdEditProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdEditProfile, "Edit Profile")
        Me.cmdEditProfile.UseVisualStyleBackColor = False
        Me.cmdEditProfile.Visible = False
        '
        'addstrip
        '
        Me.addstrip.AutoSize = False
        Me.addstrip.CanOverflow = False
        Me.addstrip.Dock = System.Windows.Forms.DockStyle.None
        Me.addstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScanToolButton})
        Me.addstrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.addstrip.Location = New System.Drawing.Point(399, 43)
        Me.addstrip.Name = "addstrip"
        Me.addstrip.Size = New System.Drawing.Size(118, 20)
        Me.addstrip.TabIndex = 16
        Me.addstrip.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ScanToolButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ScanToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ScanToolButton.Name = "ToolStripButton1"
        Me.ScanToolButton.Size = New System.Drawing.Size(99, 20)
        Me.ScanToolButton.Text = "&Add Domains"
        Me.ScanToolButton.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(1, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(576, 52)
        Me.lblDescription.TabIndex = 17
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'tvwApplyToReports
        '
        Me.tvwApplyToReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwApplyToReports.Indent = 20
        Me.tvwApplyToReports.Location = New System.Drawing.Point(0, 131)
        Me.tvwApplyToReports.Name = "tvwApplyToReports"
        Me.tvwApplyToReports.Size = New System.Drawing.Size(383, 190)
        Me.tvwApplyToReports.TabIndex = 18
        Me.tvwApplyToReports.Visible = False
        '
        'tvwSelected
        '
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 20
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(0, 131)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(388, 184)
        Me.tvwSelected.TabIndex = 19
        Me.tvwSelected.Visible = False
        '
        'FraSeparator
        '
        Me.FraSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.FraSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraSeparator.Location = New System.Drawing.Point(1, 120)
        Me.FraSeparator.Name = "FraSeparator"
        Me.FraSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraSeparator.Size = New System.Drawing.Size(575, 2)
        Me.FraSeparator.TabIndex = 20
        Me.FraSeparator.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(395, 427)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(83, 25)
        Me.cmdOK.TabIndex = 21
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(485, 427)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(83, 25)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdApplyTo
        '
        Me.cmdApplyTo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyTo.Location = New System.Drawing.Point(5, 396)
        Me.cmdApplyTo.Name = "cmdApplyTo"
        Me.cmdApplyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyTo.Size = New System.Drawing.Size(12, 11)
        Me.cmdApplyTo.TabIndex = 23
        Me.cmdApplyTo.Text = "&Apply to Reports..."
        Me.cmdApplyTo.UseVisualStyleBackColor = True
        Me.cmdApplyTo.Visible = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(0, 55)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(567, 2)
        Me.Frame2.TabIndex = 24
        Me.Frame2.TabStop = False
        '
        'optScanOption0
        '
        Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption0.Checked = True
        Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption0.Location = New System.Drawing.Point(28, 394)
        Me.optScanOption0.Name = "optScanOption0"
        Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption0.Size = New System.Drawing.Size(129, 11)
        Me.optScanOption0.TabIndex = 25
        Me.optScanOption0.TabStop = True
        Me.optScanOption0.Text = "&Select Domain/Server"
        Me.optScanOption0.UseVisualStyleBackColor = False
        Me.optScanOption0.Visible = False
        '
        'cboScanProfiles
        '
        Me.cboScanProfiles.BackColor = System.Drawing.SystemColors.Window
        Me.cboScanProfiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScanProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanProfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScanProfiles.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScanProfiles.Location = New System.Drawing.Point(142, 383)
        Me.cboScanProfiles.Name = "cboScanProfiles"
        Me.cboScanProfiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScanProfiles.Size = New System.Drawing.Size(11, 21)
        Me.cboScanProfiles.TabIndex = 28
        Me.cboScanProfiles.Visible = False
        '
        'optScanOption1
        '
        Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption1.Location = New System.Drawing.Point(5, 388)
        Me.optScanOption1.Name = "optScanOption1"
        Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption1.Size = New System.Drawing.Size(21, 11)
        Me.optScanOption1.TabIndex = 29
        Me.optScanOption1.Text = "Select Scan &Profile:"
        Me.optScanOption1.UseVisualStyleBackColor = False
        Me.optScanOption1.Visible = False
        '
        'pnlFileServer
        '
        Me.ProfilePanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ProfilePanel.Controls.Add(Me.RefreshButton)
        Me.ProfilePanel.Controls.Add(Me.ClearButton)
        Me.ProfilePanel.Location = New System.Drawing.Point(1, 60)
        Me.ProfilePanel.Name = "pnlFileServer"
        Me.ProfilePanel.Size = New System.Drawing.Size(576, 55)
        Me.ProfilePanel.TabIndex = 31
        '
        'btnScanProfileShares
        '
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.RefreshButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefreshButton.Location = New System.Drawing.Point(246, 3)
        Me.RefreshButton.Name = "btnScanProfileShares"
        Me.RefreshButton.Padding = New System.Windows.Forms.Padding(1, 1, 17, 1)
        Me.RefreshButton.Size = New System.Drawing.Size(157, 47)
        Me.RefreshButton.TabIndex = 5
        Me.RefreshButton.Text = "Scan &Profiles"
        Me.RefreshButton.UseVisualStyleBackColor = False
        '
        'btnNetworkShares
        '
        Me.ClearButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ClearButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.ClearButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearButton.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClearButton.Location = New System.Drawing.Point(6, 3)
        Me.ClearButton.Name = "btnNetworkShares"
        Me.ClearButton.Padding = New System.Windows.Forms.Padding(1, 1, 17, 1)
        Me.ClearButton.Size = New System.Drawing.Size(227, 47)
        Me.ClearButton.TabIndex = 4
        Me.ClearButton.Text = "Brows&e Network domains to select Servers and Shares"
        Me.ClearButton.UseVisualStyleBackColor = False
        '
        'btnAddDomains
        '
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BrowseButton.Location = New System.Drawing.Point(437, 71)
        Me.BrowseButton.Name = "btnAddDomains"
        Me.BrowseButton.Size = New System.Drawing.Size(94, 25)
        Me.BrowseButton.TabIndex = 49
        Me.BrowseButton.Text = "Add Do&mains"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'btnAD
        '
        Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpButton.ForeColor = System.Drawing.SystemColors.Control
        Me.HelpButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.HelpButton.Location = New System.Drawing.Point(405, 73)
        Me.HelpButton.Name = "btnAD"
        Me.HelpButton.Size = New System.Drawing.Size(19, 19)
        Me.HelpButton.TabIndex = 48
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.ExitButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExitButton.ForeColor = System.Drawing.SystemColors.Control
        Me.ExitButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.ExitButton.Location = New System.Drawing.Point(197, 73)
        Me.ExitButton.Name = "btnBrowse"
        Me.ExitButton.Size = New System.Drawing.Size(19, 19)
        Me.ExitButton.TabIndex = 47
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'tvwScanProfiles
        '
        Me.ReportTree.BackColor = System.Drawing.Color.White
        Me.ReportTree.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportTree.HideSelection = False
        Me.ReportTree.Indent = 20
        Me.ReportTree.ItemHeight = 20
        Me.ReportTree.Location = New System.Drawing.Point(10, 82)
        Me.ReportTree.Name = "tvwScanProfiles"
        Me.ReportTree.Size = New System.Drawing.Size(554, 213)
        Me.ReportTree.TabIndex = 0
        '
        'pnlSharesFromDomain
        '
        Me.TreePanel.Controls.Add(Me.tbrTools)
        Me.TreePanel.Controls.Add(Me.EnterpriseGroup)
        Me.TreePanel.Controls.Add(Me.HintLabel)
        Me.TreePanel.Controls.Add(Me.ExitButton)
        Me.TreePanel.Controls.Add(Me.tvwEnterprise)
        Me.TreePanel.Controls.Add(Me.SelectAllCheck)
        Me.TreePanel.Controls.Add(Me.RecurseCheck)
        Me.TreePanel.Controls.Add(Me.FilterCheck)
        Me.TreePanel.Controls.Add(Me.HelpButton)
        Me.TreePanel.Controls.Add(Me.BrowseButton)
        Me.TreePanel.Controls.Add(Me.ReportsOption)
        Me.TreePanel.Controls.Add(Me.EnterpriseOption)
        Me.TreePanel.Location = New System.Drawing.Point(3, 125)
        Me.TreePanel.Name = "pnlSharesFromDomain"
        Me.TreePanel.Size = New System.Drawing.Size(574, 300)
        Me.TreePanel.TabIndex = 53
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshToolButton})
        Me.tbrTools.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tbrTools.Location = New System.Drawing.Point(7, 112)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 168
        '
        'cmdRefresh
        '
        Me.RefreshToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.RefreshToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshToolButton.Name = "cmdRefresh"
        Me.RefreshToolButton.Size = New System.Drawing.Size(50, 19)
        Me.RefreshToolButton.Tag = "Refresh"
        Me.RefreshToolButton.Text = "&Refresh"
        '
        'GroupBox6
        '
        Me.EnterpriseGroup.Location = New System.Drawing.Point(2, 65)
        Me.EnterpriseGroup.Name = "GroupBox6"
        Me.EnterpriseGroup.Size = New System.Drawing.Size(573, 2)
        Me.EnterpriseGroup.TabIndex = 109
        Me.EnterpriseGroup.TabStop = False
        Me.EnterpriseGroup.Text = "GroupBox6"
        '
        'lblDomain
        '
        Me.HintLabel.BackColor = System.Drawing.Color.Transparent
        Me.HintLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(3, 10)
        Me.HintLabel.Name = "lblDomain"
        Me.HintLabel.Size = New System.Drawing.Size(553, 51)
        Me.HintLabel.TabIndex = 108
        Me.HintLabel.Text = resources.GetString("lblDomain.Text")
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(7, 135)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(564, 160)
        Me.tvwEnterprise.TabIndex = 57
        '
        'chkADWorkstations
        '
        Me.SelectAllCheck.AutoSize = True
        Me.SelectAllCheck.Location = New System.Drawing.Point(405, 100)
        Me.SelectAllCheck.Name = "chkADWorkstations"
        Me.SelectAllCheck.Size = New System.Drawing.Size(97, 18)
        Me.SelectAllCheck.TabIndex = 56
        Me.SelectAllCheck.Text = "&Workstations"
        Me.SelectAllCheck.UseVisualStyleBackColor = True
        '
        'chkADServers
        '
        Me.RecurseCheck.AutoSize = True
        Me.RecurseCheck.Checked = True
        Me.RecurseCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RecurseCheck.Location = New System.Drawing.Point(330, 100)
        Me.RecurseCheck.Name = "chkADServers"
        Me.RecurseCheck.Size = New System.Drawing.Size(66, 18)
        Me.RecurseCheck.TabIndex = 55
        Me.RecurseCheck.Text = "&Servers"
        Me.RecurseCheck.UseVisualStyleBackColor = True
        '
        'chkADDomainControllers
        '
        Me.FilterCheck.AutoSize = True
        Me.FilterCheck.Location = New System.Drawing.Point(197, 100)
        Me.FilterCheck.Name = "chkADDomainControllers"
        Me.FilterCheck.Size = New System.Drawing.Size(127, 18)
        Me.FilterCheck.TabIndex = 54
        Me.FilterCheck.Text = "&Domain Controllers"
        Me.FilterCheck.UseVisualStyleBackColor = True
        '
        'optAD
        '
        Me.ReportsOption.AutoSize = True
        Me.ReportsOption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportsOption.Location = New System.Drawing.Point(222, 74)
        Me.ReportsOption.Name = "optAD"
        Me.ReportsOption.Size = New System.Drawing.Size(184, 18)
        Me.ReportsOption.TabIndex = 53
        Me.ReportsOption.Text = "Use &Active Directory Services"
        Me.ReportsOption.UseVisualStyleBackColor = True
        '
        'optNetBrowser
        '
        Me.EnterpriseOption.AutoSize = True
        Me.EnterpriseOption.Checked = True
        Me.EnterpriseOption.Location = New System.Drawing.Point(7, 74)
        Me.EnterpriseOption.Name = "optNetBrowser"
        Me.EnterpriseOption.Size = New System.Drawing.Size(194, 18)
        Me.EnterpriseOption.TabIndex = 52
        Me.EnterpriseOption.TabStop = True
        Me.EnterpriseOption.Text = "Use Computer &Browser Service"
        Me.EnterpriseOption.UseVisualStyleBackColor = True
        '
        'pnlScanProfiles
        '
        Me.EnterprisePanel.Controls.Add(Me.StatusLabel)
        Me.EnterprisePanel.Controls.Add(Me.ReportsGroup)
        Me.EnterprisePanel.Controls.Add(Me.ReportTree)
        Me.EnterprisePanel.Location = New System.Drawing.Point(3, 125)
        Me.EnterprisePanel.Name = "pnlScanProfiles"
        Me.EnterprisePanel.Size = New System.Drawing.Size(574, 300)
        Me.EnterprisePanel.TabIndex = 1
        '
        'lblScanProfiles
        '
        Me.StatusLabel.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(7, 5)
        Me.StatusLabel.Name = "lblScanProfiles"
        Me.StatusLabel.Size = New System.Drawing.Size(568, 66)
        Me.StatusLabel.TabIndex = 34
        Me.StatusLabel.Text = resources.GetString("lblScanProfiles.Text")
        '
        'GroupBox5
        '
        Me.ReportsGroup.Location = New System.Drawing.Point(3, 73)
        Me.ReportsGroup.Name = "GroupBox5"
        Me.ReportsGroup.Size = New System.Drawing.Size(577, 2)
        Me.ReportsGroup.TabIndex = 109
        Me.ReportsGroup.TabStop = False
        Me.ReportsGroup.Text = "GroupBox5"
        '
        'ImgChecklist
        '
        Me.IconList.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconList.Images.SetKeyName(0, "Refresh")
        '
        'frmCompareShares
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 455)
        Me.Controls.Add(Me.TreePanel)
        Me.Controls.Add(Me.EnterprisePanel)
        Me.Controls.Add(Me.ProfilePanel)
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
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompareShares"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Shares"
        Me.addstrip.ResumeLayout(False)
        Me.addstrip.PerformLayout()
        Me.ProfilePanel.ResumeLayout(False)
        Me.TreePanel.ResumeLayout(False)
        Me.TreePanel.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.EnterprisePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ScanToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ProfilePanel As System.Windows.Forms.Panel
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents ReportTree As System.Windows.Forms.TreeView
    Friend WithEvents TreePanel As System.Windows.Forms.Panel
    Friend WithEvents RefreshToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EnterpriseGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RecurseCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FilterCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReportsOption As System.Windows.Forms.RadioButton
    Friend WithEvents EnterpriseOption As System.Windows.Forms.RadioButton
    Friend WithEvents EnterprisePanel As System.Windows.Forms.Panel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IconList As System.Windows.Forms.ImageList
End Class
End Namespace
