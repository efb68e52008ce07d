Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserSelection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserSelection))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TopSeparator = New System.Windows.Forms.GroupBox()
        Me.MiddleSeparator = New System.Windows.Forms.GroupBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ScanProfilesPanel = New System.Windows.Forms.Panel()
        Me.ScanProfilesSeparator = New System.Windows.Forms.GroupBox()
        Me.ScanProfilesLabel = New System.Windows.Forms.Label()
        Me.ScanProfilesTree = New System.Windows.Forms.TreeView()
        Me.DomainUsersPanel = New System.Windows.Forms.Panel()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.RefreshToolButton = New System.Windows.Forms.ToolStripButton()
        Me.DomainSeparator = New System.Windows.Forms.GroupBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.HiddenRefreshButton = New System.Windows.Forms.Button()
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.ActiveDirectoryButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ActiveDirectoryOption = New System.Windows.Forms.RadioButton()
        Me.ComputerBrowserOption = New System.Windows.Forms.RadioButton()
        Me.WorkstationsCheckBox = New System.Windows.Forms.CheckBox()
        Me.ServersCheckBox = New System.Windows.Forms.CheckBox()
        Me.DomainControllersCheckBox = New System.Windows.Forms.CheckBox()
        Me.UserDomainTree = New System.Windows.Forms.TreeView()
        Me.UserAccountsPanel = New System.Windows.Forms.Panel()
        Me.ManualSeparator = New System.Windows.Forms.GroupBox()
        Me.ManualUserLabel = New System.Windows.Forms.Label()
        Me.SelectedAccountsGrid = New System.Windows.Forms.DataGridView()
        Me.ExampleLabel = New System.Windows.Forms.Label()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.ManualPanel = New System.Windows.Forms.Panel()
        Me.ManualUsersButton = New System.Windows.Forms.Button()
        Me.NetworkUsersButton = New System.Windows.Forms.Button()
        Me.ScanProfilesButton = New System.Windows.Forms.Button()
        Me.TopDescriptionLabel = New System.Windows.Forms.Label()
        Me.HelpTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChecklistImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ScanProfilesPanel.SuspendLayout()
        Me.DomainUsersPanel.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.UserAccountsPanel.SuspendLayout()
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManualPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopSeparator
        '
        Me.TopSeparator.Location = New System.Drawing.Point(2, 55)
        Me.TopSeparator.Name = "GroupBox1"
        Me.TopSeparator.Size = New System.Drawing.Size(619, 2)
        Me.TopSeparator.TabIndex = 102
        Me.TopSeparator.TabStop = False
        Me.TopSeparator.Text = "GroupBox1"
        '
        'MiddleSeparator
        '
        Me.MiddleSeparator.Location = New System.Drawing.Point(2, 115)
        Me.MiddleSeparator.Name = "GroupBox2"
        Me.MiddleSeparator.Size = New System.Drawing.Size(619, 2)
        Me.MiddleSeparator.TabIndex = 105
        Me.MiddleSeparator.TabStop = False
        Me.MiddleSeparator.Text = "GroupBox2"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(462, 456)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 106
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(543, 456)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 107
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ScanProfilesPanel
        '
        Me.ScanProfilesPanel.Controls.Add(Me.ScanProfilesSeparator)
        Me.ScanProfilesPanel.Controls.Add(Me.ScanProfilesLabel)
        Me.ScanProfilesPanel.Controls.Add(Me.ScanProfilesTree)
        Me.ScanProfilesPanel.Location = New System.Drawing.Point(3, 125)
        Me.ScanProfilesPanel.Name = "PnlScanProfiles"
        Me.ScanProfilesPanel.Size = New System.Drawing.Size(622, 330)
        Me.ScanProfilesPanel.TabIndex = 111
        '
        'ScanProfilesSeparator
        '
        Me.ScanProfilesSeparator.Location = New System.Drawing.Point(2, 68)
        Me.ScanProfilesSeparator.Name = "GroupBox4"
        Me.ScanProfilesSeparator.Size = New System.Drawing.Size(613, 2)
        Me.ScanProfilesSeparator.TabIndex = 107
        Me.ScanProfilesSeparator.TabStop = False
        Me.ScanProfilesSeparator.Text = "GroupBox4"
        '
        'ScanProfilesLabel
        '
        Me.ScanProfilesLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScanProfilesLabel.Location = New System.Drawing.Point(3, 4)
        Me.ScanProfilesLabel.Name = "lblScanProfiles"
        Me.ScanProfilesLabel.Size = New System.Drawing.Size(619, 64)
        Me.ScanProfilesLabel.TabIndex = 32
        Me.ScanProfilesLabel.Text = resources.GetString("lblScanProfiles.Text")
        '
        'ScanProfilesTree
        '
        Me.ScanProfilesTree.Location = New System.Drawing.Point(4, 74)
        Me.ScanProfilesTree.Name = "tvwScanProfiles"
        Me.ScanProfilesTree.Size = New System.Drawing.Size(614, 251)
        Me.ScanProfilesTree.TabIndex = 31
        '
        'DomainUsersPanel
        '
        Me.DomainUsersPanel.Controls.Add(Me.tbrTools)
        Me.DomainUsersPanel.Controls.Add(Me.DomainSeparator)
        Me.DomainUsersPanel.Controls.Add(Me.DomainLabel)
        Me.DomainUsersPanel.Controls.Add(Me.RefreshButton)
        Me.DomainUsersPanel.Controls.Add(Me.HiddenRefreshButton)
        Me.DomainUsersPanel.Controls.Add(Me.AddDomainsButton)
        Me.DomainUsersPanel.Controls.Add(Me.ActiveDirectoryButton)
        Me.DomainUsersPanel.Controls.Add(Me.BrowseButton)
        Me.DomainUsersPanel.Controls.Add(Me.ActiveDirectoryOption)
        Me.DomainUsersPanel.Controls.Add(Me.ComputerBrowserOption)
        Me.DomainUsersPanel.Controls.Add(Me.WorkstationsCheckBox)
        Me.DomainUsersPanel.Controls.Add(Me.ServersCheckBox)
        Me.DomainUsersPanel.Controls.Add(Me.DomainControllersCheckBox)
        Me.DomainUsersPanel.Controls.Add(Me.UserDomainTree)
        Me.DomainUsersPanel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainUsersPanel.Location = New System.Drawing.Point(3, 125)
        Me.DomainUsersPanel.Name = "PnlUsersfromDomain"
        Me.DomainUsersPanel.Size = New System.Drawing.Size(622, 330)
        Me.DomainUsersPanel.TabIndex = 112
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
        Me.tbrTools.Location = New System.Drawing.Point(4, 105)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 168
        '
        'RefreshToolButton
        '
        Me.RefreshToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.RefreshToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshToolButton.Name = "cmdRefresh"
        Me.RefreshToolButton.Size = New System.Drawing.Size(50, 19)
        Me.RefreshToolButton.Tag = "Refresh"
        Me.RefreshToolButton.Text = "&Refresh"
        '
        'DomainSeparator
        '
        Me.DomainSeparator.Location = New System.Drawing.Point(0, 58)
        Me.DomainSeparator.Name = "GroupBox5"
        Me.DomainSeparator.Size = New System.Drawing.Size(619, 2)
        Me.DomainSeparator.TabIndex = 108
        Me.DomainSeparator.TabStop = False
        Me.DomainSeparator.Text = "GroupBox5"
        '
        'DomainLabel
        '
        Me.DomainLabel.BackColor = System.Drawing.Color.Transparent
        Me.DomainLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainLabel.Location = New System.Drawing.Point(3, 4)
        Me.DomainLabel.Name = "lblDomain"
        Me.DomainLabel.Size = New System.Drawing.Size(619, 48)
        Me.DomainLabel.TabIndex = 103
        Me.DomainLabel.Text = resources.GetString("lblDomain.Text")
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(553, 64)
        Me.RefreshButton.Name = "btnRefresh"
        Me.RefreshButton.Size = New System.Drawing.Size(25, 25)
        Me.RefreshButton.TabIndex = 102
        Me.RefreshButton.UseVisualStyleBackColor = True
        Me.RefreshButton.Visible = False
        '
        'HiddenRefreshButton
        '
        Me.HiddenRefreshButton.Location = New System.Drawing.Point(584, 66)
        Me.HiddenRefreshButton.Name = "btnRefresh1"
        Me.HiddenRefreshButton.Size = New System.Drawing.Size(24, 23)
        Me.HiddenRefreshButton.TabIndex = 39
        Me.HiddenRefreshButton.UseVisualStyleBackColor = True
        Me.HiddenRefreshButton.Visible = False
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddDomainsButton.Location = New System.Drawing.Point(437, 65)
        Me.AddDomainsButton.Name = "btnAddDomains"
        Me.AddDomainsButton.Size = New System.Drawing.Size(101, 23)
        Me.AddDomainsButton.TabIndex = 38
        Me.AddDomainsButton.Text = "Add Do&mains"
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'ActiveDirectoryButton
        '
        Me.ActiveDirectoryButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ActiveDirectoryButton.ForeColor = System.Drawing.SystemColors.Control
        Me.ActiveDirectoryButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.ActiveDirectoryButton.Location = New System.Drawing.Point(412, 67)
        Me.ActiveDirectoryButton.Name = "btnAD"
        Me.ActiveDirectoryButton.Size = New System.Drawing.Size(19, 19)
        Me.ActiveDirectoryButton.TabIndex = 37
        Me.ActiveDirectoryButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.ForeColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.BrowseButton.Location = New System.Drawing.Point(204, 67)
        Me.BrowseButton.Name = "btnBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(19, 19)
        Me.BrowseButton.TabIndex = 36
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ActiveDirectoryOption
        '
        Me.ActiveDirectoryOption.AutoSize = True
        Me.ActiveDirectoryOption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActiveDirectoryOption.Location = New System.Drawing.Point(227, 68)
        Me.ActiveDirectoryOption.Name = "optAD"
        Me.ActiveDirectoryOption.Size = New System.Drawing.Size(184, 18)
        Me.ActiveDirectoryOption.TabIndex = 35
        Me.ActiveDirectoryOption.Text = "Use &Active Directory Services"
        Me.ActiveDirectoryOption.UseVisualStyleBackColor = True
        '
        'ComputerBrowserOption
        '
        Me.ComputerBrowserOption.AutoSize = True
        Me.ComputerBrowserOption.Checked = True
        Me.ComputerBrowserOption.Location = New System.Drawing.Point(9, 68)
        Me.ComputerBrowserOption.Name = "optNetBrowser"
        Me.ComputerBrowserOption.Size = New System.Drawing.Size(199, 18)
        Me.ComputerBrowserOption.TabIndex = 34
        Me.ComputerBrowserOption.TabStop = True
        Me.ComputerBrowserOption.Text = "Use Computer &Browser Services"
        Me.ComputerBrowserOption.UseVisualStyleBackColor = True
        '
        'WorkstationsCheckBox
        '
        Me.WorkstationsCheckBox.AutoSize = True
        Me.WorkstationsCheckBox.Location = New System.Drawing.Point(437, 94)
        Me.WorkstationsCheckBox.Name = "chkADWorkstations"
        Me.WorkstationsCheckBox.Size = New System.Drawing.Size(97, 18)
        Me.WorkstationsCheckBox.TabIndex = 33
        Me.WorkstationsCheckBox.Text = "&Workstations"
        Me.WorkstationsCheckBox.UseVisualStyleBackColor = True
        '
        'ServersCheckBox
        '
        Me.ServersCheckBox.AutoSize = True
        Me.ServersCheckBox.Checked = True
        Me.ServersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ServersCheckBox.Location = New System.Drawing.Point(362, 94)
        Me.ServersCheckBox.Name = "chkADServers"
        Me.ServersCheckBox.Size = New System.Drawing.Size(66, 18)
        Me.ServersCheckBox.TabIndex = 32
        Me.ServersCheckBox.Text = "&Servers"
        Me.ServersCheckBox.UseVisualStyleBackColor = True
        '
        'DomainControllersCheckBox
        '
        Me.DomainControllersCheckBox.AutoSize = True
        Me.DomainControllersCheckBox.Location = New System.Drawing.Point(227, 94)
        Me.DomainControllersCheckBox.Name = "chkADDomainControllers"
        Me.DomainControllersCheckBox.Size = New System.Drawing.Size(127, 18)
        Me.DomainControllersCheckBox.TabIndex = 31
        Me.DomainControllersCheckBox.Text = "&Domain Controllers"
        Me.DomainControllersCheckBox.UseVisualStyleBackColor = True
        '
        'UserDomainTree
        '
        Me.UserDomainTree.Location = New System.Drawing.Point(7, 129)
        Me.UserDomainTree.Name = "tvwusrdomain"
        Me.UserDomainTree.Size = New System.Drawing.Size(608, 193)
        Me.UserDomainTree.TabIndex = 30
        '
        'UserAccountsPanel
        '
        Me.UserAccountsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.UserAccountsPanel.Controls.Add(Me.ManualSeparator)
        Me.UserAccountsPanel.Controls.Add(Me.ManualUserLabel)
        Me.UserAccountsPanel.Controls.Add(Me.SelectedAccountsGrid)
        Me.UserAccountsPanel.Controls.Add(Me.ExampleLabel)
        Me.UserAccountsPanel.Controls.Add(Me.AddAccountButton)
        Me.UserAccountsPanel.Controls.Add(Me.AccountNameLabel)
        Me.UserAccountsPanel.Controls.Add(Me.AccountNameTextBox)
        Me.UserAccountsPanel.Location = New System.Drawing.Point(3, 120)
        Me.UserAccountsPanel.Name = "pnlUserAccounts"
        Me.UserAccountsPanel.Size = New System.Drawing.Size(622, 329)
        Me.UserAccountsPanel.TabIndex = 113
        '
        'ManualSeparator
        '
        Me.ManualSeparator.Location = New System.Drawing.Point(1, 44)
        Me.ManualSeparator.Name = "GroupBox3"
        Me.ManualSeparator.Size = New System.Drawing.Size(613, 2)
        Me.ManualSeparator.TabIndex = 106
        Me.ManualSeparator.TabStop = False
        Me.ManualSeparator.Text = "GroupBox3"
        '
        'ManualUserLabel
        '
        Me.ManualUserLabel.BackColor = System.Drawing.Color.Transparent
        Me.ManualUserLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ManualUserLabel.Location = New System.Drawing.Point(3, 4)
        Me.ManualUserLabel.Name = "lblManualUser"
        Me.ManualUserLabel.Size = New System.Drawing.Size(619, 33)
        Me.ManualUserLabel.TabIndex = 100
        Me.ManualUserLabel.Text = "Enter the names of users and/or groups in the format given below and press the En" & _
            "ter Key or click ‘Add’ to add user or group accounts to the list." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'SelectedAccountsGrid
        '
        Me.SelectedAccountsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SelectedAccountsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SelectedAccountsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.SelectedAccountsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectedAccountsGrid.DefaultCellStyle = DataGridViewCellStyle6
        Me.SelectedAccountsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.Location = New System.Drawing.Point(8, 134)
        Me.SelectedAccountsGrid.Name = "grdSelectedAccounts"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SelectedAccountsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.SelectedAccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SelectedAccountsGrid.Size = New System.Drawing.Size(610, 192)
        Me.SelectedAccountsGrid.TabIndex = 99
        '
        'ExampleLabel
        '
        Me.ExampleLabel.AutoSize = True
        Me.ExampleLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExampleLabel.Location = New System.Drawing.Point(136, 75)
        Me.ExampleLabel.Name = "lblExample"
        Me.ExampleLabel.Size = New System.Drawing.Size(436, 56)
        Me.ExampleLabel.TabIndex = 95
        Me.ExampleLabel.Text = resources.GetString("lblExample.Text")
        '
        'AddAccountButton
        '
        Me.AddAccountButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddAccountButton.Location = New System.Drawing.Point(519, 50)
        Me.AddAccountButton.Name = "cmdAdd"
        Me.AddAccountButton.Size = New System.Drawing.Size(59, 23)
        Me.AddAccountButton.TabIndex = 97
        Me.AddAccountButton.Text = "&Add"
        Me.AddAccountButton.UseVisualStyleBackColor = True
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountNameLabel.Location = New System.Drawing.Point(6, 54)
        Me.AccountNameLabel.Name = "lblAccountName"
        Me.AccountNameLabel.Size = New System.Drawing.Size(130, 14)
        Me.AccountNameLabel.TabIndex = 96
        Me.AccountNameLabel.Text = "Enter Account Name: "
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.AccountNameTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.None
        Me.AccountNameTextBox.Location = New System.Drawing.Point(139, 52)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(374, 20)
        Me.AccountNameTextBox.TabIndex = 94
        '
        'ManualPanel
        '
        Me.ManualPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ManualPanel.Controls.Add(Me.ManualUsersButton)
        Me.ManualPanel.Controls.Add(Me.NetworkUsersButton)
        Me.ManualPanel.Controls.Add(Me.ScanProfilesButton)
        Me.ManualPanel.Location = New System.Drawing.Point(2, 60)
        Me.ManualPanel.Name = "Panel1"
        Me.ManualPanel.Size = New System.Drawing.Size(623, 51)
        Me.ManualPanel.TabIndex = 114
        '
        'ManualUsersButton
        '
        Me.ManualUsersButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ManualUsersButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.ManualUsersButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ManualUsersButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ManualUsersButton.Location = New System.Drawing.Point(5, 3)
        Me.ManualUsersButton.Name = "cmdManualUsers"
        Me.ManualUsersButton.Size = New System.Drawing.Size(154, 44)
        Me.ManualUsersButton.TabIndex = 116
        Me.ManualUsersButton.Text = "&Manually enter User/Group Accounts"
        Me.ManualUsersButton.UseVisualStyleBackColor = False
        '
        'NetworkUsersButton
        '
        Me.NetworkUsersButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.NetworkUsersButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.NetworkUsersButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.NetworkUsersButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NetworkUsersButton.Location = New System.Drawing.Point(169, 4)
        Me.NetworkUsersButton.Name = "cmdNetworkUsers"
        Me.NetworkUsersButton.Size = New System.Drawing.Size(187, 44)
        Me.NetworkUsersButton.TabIndex = 115
        Me.NetworkUsersButton.Text = "Brows&e Network domains to select Users and Groups"
        Me.NetworkUsersButton.UseVisualStyleBackColor = False
        '
        'ScanProfilesButton
        '
        Me.ScanProfilesButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ScanProfilesButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.ScanProfilesButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ScanProfilesButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScanProfilesButton.Location = New System.Drawing.Point(367, 4)
        Me.ScanProfilesButton.Name = "cmdScanProfiles"
        Me.ScanProfilesButton.Size = New System.Drawing.Size(124, 44)
        Me.ScanProfilesButton.TabIndex = 5
        Me.ScanProfilesButton.Text = "Scan &Profiles"
        Me.ScanProfilesButton.UseVisualStyleBackColor = False
        '
        'TopDescriptionLabel
        '
        Me.TopDescriptionLabel.BackColor = System.Drawing.Color.White
        Me.TopDescriptionLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TopDescriptionLabel.Location = New System.Drawing.Point(2, 0)
        Me.TopDescriptionLabel.Name = "lblTopDescription"
        Me.TopDescriptionLabel.Size = New System.Drawing.Size(623, 52)
        Me.TopDescriptionLabel.TabIndex = 117
        Me.TopDescriptionLabel.Text = resources.GetString("lblTopDescription.Text")
        '
        'HelpTips
        '
        '
        'ChecklistImages
        '
        Me.ChecklistImages.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ChecklistImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ChecklistImages.Images.SetKeyName(0, "Refresh")
        '
        'frmUserSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 484)
        Me.Controls.Add(Me.DomainUsersPanel)
        Me.Controls.Add(Me.UserAccountsPanel)
        Me.Controls.Add(Me.ScanProfilesPanel)
        Me.Controls.Add(Me.TopDescriptionLabel)
        Me.Controls.Add(Me.ManualPanel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.MiddleSeparator)
        Me.Controls.Add(Me.TopSeparator)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select User & Group Accounts"
        Me.ScanProfilesPanel.ResumeLayout(False)
        Me.DomainUsersPanel.ResumeLayout(False)
        Me.DomainUsersPanel.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.UserAccountsPanel.ResumeLayout(False)
        Me.UserAccountsPanel.PerformLayout()
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManualPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents MiddleSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ScanProfilesPanel As System.Windows.Forms.Panel
    Friend WithEvents ScanProfilesTree As System.Windows.Forms.TreeView
    Friend WithEvents DomainUsersPanel As System.Windows.Forms.Panel
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents HiddenRefreshButton As System.Windows.Forms.Button
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
    Friend WithEvents ActiveDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ActiveDirectoryOption As System.Windows.Forms.RadioButton
    Friend WithEvents ComputerBrowserOption As System.Windows.Forms.RadioButton
    Friend WithEvents WorkstationsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ServersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DomainControllersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents UserDomainTree As System.Windows.Forms.TreeView
    Friend WithEvents UserAccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents SelectedAccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ManualPanel As System.Windows.Forms.Panel
    Friend WithEvents ScanProfilesButton As System.Windows.Forms.Button
    Friend WithEvents NetworkUsersButton As System.Windows.Forms.Button
    Friend WithEvents ManualUsersButton As System.Windows.Forms.Button
    Friend WithEvents TopDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ManualUserLabel As System.Windows.Forms.Label
    Friend WithEvents ManualSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents ScanProfilesLabel As System.Windows.Forms.Label
    Friend WithEvents ScanProfilesSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents DomainSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents HelpTips As System.Windows.Forms.ToolTip
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Friend WithEvents RefreshToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChecklistImages As System.Windows.Forms.ImageList
End Class
End Namespace
