Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureServers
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureServers))
        Me.PnlServerShares = New System.Windows.Forms.Panel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.LblSelectShares = New System.Windows.Forms.Label()
        Me.PnlCredentials = New System.Windows.Forms.Panel()
        Me.GrdServers = New System.Windows.Forms.DataGridView()
        Me.CboServerName = New System.Windows.Forms.ComboBox()
        Me.CmdAdd = New System.Windows.Forms.Button()
        Me.LblServerName = New System.Windows.Forms.Label()
        Me.CboUserName = New System.Windows.Forms.ComboBox()
        Me.ChkCurrentUser = New System.Windows.Forms.CheckBox()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.LblPassword = New System.Windows.Forms.Label()
        Me.LblUserName = New System.Windows.Forms.Label()
        Me.TreeShares = New System.Windows.Forms.TreeView()
        Me.BtnValidate = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.PnlSharesFromDomain = New System.Windows.Forms.Panel()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.CmdRefresh = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.LblDomain = New System.Windows.Forms.Label()
        Me.BtnAddDomains = New System.Windows.Forms.Button()
        Me.BtnAD = New System.Windows.Forms.Button()
        Me.BtnBrowse = New System.Windows.Forms.Button()
        Me.OptAD = New System.Windows.Forms.RadioButton()
        Me.OptNetBrowser = New System.Windows.Forms.RadioButton()
        Me.ChkADWorkstations = New System.Windows.Forms.CheckBox()
        Me.ChkADServers = New System.Windows.Forms.CheckBox()
        Me.ChkADDomainControllers = New System.Windows.Forms.CheckBox()
        Me.TvwShares = New System.Windows.Forms.TreeView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PnlScanProfiles = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.LblScanProfiles = New System.Windows.Forms.Label()
        Me.TvwScanProfiles = New System.Windows.Forms.TreeView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CmdScanProfiles = New System.Windows.Forms.Button()
        Me.CmdNetworkServer = New System.Windows.Forms.Button()
        Me.CmdManualServer = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LblTopDescription = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ImgChecklist = New System.Windows.Forms.ImageList(Me.components)
        Me.PnlServerShares.SuspendLayout()
        Me.PnlCredentials.SuspendLayout()
        CType(Me.GrdServers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlSharesFromDomain.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.PnlScanProfiles.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlServerShares
        '
        Me.PnlServerShares.Controls.Add(Me.GroupBox4)
        Me.PnlServerShares.Controls.Add(Me.LblSelectShares)
        Me.PnlServerShares.Controls.Add(Me.PnlCredentials)
        Me.PnlServerShares.Location = New System.Drawing.Point(3, 121)
        Me.PnlServerShares.Name = "PnlServerShares"
        Me.PnlServerShares.Size = New System.Drawing.Size(619, 326)
        Me.PnlServerShares.TabIndex = 103
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(0, 55)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(630, 2)
        Me.GroupBox4.TabIndex = 107
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "GroupBox4"
        '
        'lblSelectShares
        '
        Me.LblSelectShares.BackColor = System.Drawing.Color.Transparent
        Me.LblSelectShares.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelectShares.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblSelectShares.Location = New System.Drawing.Point(3, 6)
        Me.LblSelectShares.Name = "lblSelectShares"
        Me.LblSelectShares.Size = New System.Drawing.Size(614, 48)
        Me.LblSelectShares.TabIndex = 99
        Me.LblSelectShares.Text = resources.GetString("lblSelectShares.Text")
        '
        'pnlCredentials
        '
        Me.PnlCredentials.BackColor = System.Drawing.SystemColors.Control
        Me.PnlCredentials.Controls.Add(Me.GrdServers)
        Me.PnlCredentials.Controls.Add(Me.CboServerName)
        Me.PnlCredentials.Controls.Add(Me.CmdAdd)
        Me.PnlCredentials.Controls.Add(Me.LblServerName)
        Me.PnlCredentials.Controls.Add(Me.CboUserName)
        Me.PnlCredentials.Controls.Add(Me.ChkCurrentUser)
        Me.PnlCredentials.Controls.Add(Me.TxtPassword)
        Me.PnlCredentials.Controls.Add(Me.LblPassword)
        Me.PnlCredentials.Controls.Add(Me.LblUserName)
        Me.PnlCredentials.Controls.Add(Me.TreeShares)
        Me.PnlCredentials.Controls.Add(Me.BtnValidate)
        Me.PnlCredentials.Location = New System.Drawing.Point(1, 56)
        Me.PnlCredentials.Name = "pnlCredentials"
        Me.PnlCredentials.Size = New System.Drawing.Size(621, 267)
        Me.PnlCredentials.TabIndex = 95
        '
        'grdServers
        '
        Me.GrdServers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GrdServers.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.GrdServers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GrdServers.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.GrdServers.Location = New System.Drawing.Point(355, 6)
        Me.GrdServers.Name = "grdServers"
        Me.GrdServers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.GrdServers.Size = New System.Drawing.Size(261, 258)
        Me.GrdServers.TabIndex = 100
        '
        'cboServerName
        '
        Me.CboServerName.FormattingEnabled = True
        Me.CboServerName.Location = New System.Drawing.Point(97, 6)
        Me.CboServerName.Name = "cboServerName"
        Me.CboServerName.Size = New System.Drawing.Size(250, 22)
        Me.CboServerName.TabIndex = 99
        '
        'cmdAdd
        '
        Me.CmdAdd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CmdAdd.Location = New System.Drawing.Point(275, 140)
        Me.CmdAdd.Name = "cmdAdd"
        Me.CmdAdd.Size = New System.Drawing.Size(72, 25)
        Me.CmdAdd.TabIndex = 98
        Me.CmdAdd.Text = "&Add>>"
        Me.CmdAdd.UseVisualStyleBackColor = True
        '
        'lblServerName
        '
        Me.LblServerName.AutoSize = True
        Me.LblServerName.Location = New System.Drawing.Point(5, 12)
        Me.LblServerName.Name = "lblServerName"
        Me.LblServerName.Size = New System.Drawing.Size(81, 14)
        Me.LblServerName.TabIndex = 89
        Me.LblServerName.Text = "Server Name:"
        '
        'cboUserName
        '
        Me.CboUserName.FormattingEnabled = True
        Me.CboUserName.Location = New System.Drawing.Point(97, 71)
        Me.CboUserName.Name = "cboUserName"
        Me.CboUserName.Size = New System.Drawing.Size(250, 22)
        Me.CboUserName.TabIndex = 84
        '
        'chkCurrentUser
        '
        Me.ChkCurrentUser.AutoSize = True
        Me.ChkCurrentUser.Checked = True
        Me.ChkCurrentUser.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkCurrentUser.Location = New System.Drawing.Point(44, 42)
        Me.ChkCurrentUser.Name = "chkCurrentUser"
        Me.ChkCurrentUser.Size = New System.Drawing.Size(167, 18)
        Me.ChkCurrentUser.TabIndex = 87
        Me.ChkCurrentUser.Text = "L&og on using current user"
        Me.ChkCurrentUser.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(97, 107)
        Me.TxtPassword.Name = "txtPassword"
        Me.TxtPassword.Size = New System.Drawing.Size(250, 22)
        Me.TxtPassword.TabIndex = 86
        Me.TxtPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        Me.LblPassword.AutoSize = True
        Me.LblPassword.Location = New System.Drawing.Point(23, 107)
        Me.LblPassword.Name = "lblPassword"
        Me.LblPassword.Size = New System.Drawing.Size(62, 14)
        Me.LblPassword.TabIndex = 85
        Me.LblPassword.Text = "Password:"
        '
        'lblUserName
        '
        Me.LblUserName.AutoSize = True
        Me.LblUserName.Location = New System.Drawing.Point(16, 74)
        Me.LblUserName.Name = "lblUserName"
        Me.LblUserName.Size = New System.Drawing.Size(70, 14)
        Me.LblUserName.TabIndex = 83
        Me.LblUserName.Text = "User Name:"
        '
        'treeShares
        '
        Me.TreeShares.CheckBoxes = True
        Me.TreeShares.Location = New System.Drawing.Point(490, 160)
        Me.TreeShares.Name = "treeShares"
        Me.TreeShares.Size = New System.Drawing.Size(11, 18)
        Me.TreeShares.TabIndex = 77
        Me.TreeShares.Visible = False
        '
        'btnValidate
        '
        Me.BtnValidate.Location = New System.Drawing.Point(489, 111)
        Me.BtnValidate.Name = "btnValidate"
        Me.BtnValidate.Size = New System.Drawing.Size(12, 25)
        Me.BtnValidate.TabIndex = 73
        Me.BtnValidate.Text = "Validate Server"
        Me.BtnValidate.UseVisualStyleBackColor = True
        Me.BtnValidate.Visible = False
        '
        'btnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(436, 447)
        Me.BtnOK.Name = "btnOK"
        Me.BtnOK.Size = New System.Drawing.Size(87, 25)
        Me.BtnOK.TabIndex = 96
        Me.BtnOK.Text = "&OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(531, 447)
        Me.BtnCancel.Name = "btnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(87, 25)
        Me.BtnCancel.TabIndex = 97
        Me.BtnCancel.Text = "&Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'PnlSharesfromDomain
        '
        Me.PnlSharesFromDomain.Controls.Add(Me.tbrTools)
        Me.PnlSharesFromDomain.Controls.Add(Me.GroupBox6)
        Me.PnlSharesFromDomain.Controls.Add(Me.LblDomain)
        Me.PnlSharesFromDomain.Controls.Add(Me.BtnAddDomains)
        Me.PnlSharesFromDomain.Controls.Add(Me.BtnAD)
        Me.PnlSharesFromDomain.Controls.Add(Me.BtnBrowse)
        Me.PnlSharesFromDomain.Controls.Add(Me.OptAD)
        Me.PnlSharesFromDomain.Controls.Add(Me.OptNetBrowser)
        Me.PnlSharesFromDomain.Controls.Add(Me.ChkADWorkstations)
        Me.PnlSharesFromDomain.Controls.Add(Me.ChkADServers)
        Me.PnlSharesFromDomain.Controls.Add(Me.ChkADDomainControllers)
        Me.PnlSharesFromDomain.Controls.Add(Me.TvwShares)
        Me.PnlSharesFromDomain.Location = New System.Drawing.Point(3, 121)
        Me.PnlSharesFromDomain.Name = "PnlSharesfromDomain"
        Me.PnlSharesFromDomain.Size = New System.Drawing.Size(619, 326)
        Me.PnlSharesFromDomain.TabIndex = 104
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdRefresh})
        Me.tbrTools.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tbrTools.Location = New System.Drawing.Point(6, 103)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 168
        '
        'cmdRefresh
        '
        Me.CmdRefresh.ForeColor = System.Drawing.Color.OrangeRed
        Me.CmdRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CmdRefresh.Name = "cmdRefresh"
        Me.CmdRefresh.Size = New System.Drawing.Size(50, 19)
        Me.CmdRefresh.Tag = "Refresh"
        Me.CmdRefresh.Text = "&Refresh"
        '
        'GroupBox6
        '
        Me.GroupBox6.Location = New System.Drawing.Point(3, 57)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(630, 2)
        Me.GroupBox6.TabIndex = 107
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "GroupBox6"
        '
        'lblDomain
        '
        Me.LblDomain.BackColor = System.Drawing.Color.Transparent
        Me.LblDomain.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDomain.Location = New System.Drawing.Point(3, 6)
        Me.LblDomain.Name = "lblDomain"
        Me.LblDomain.Size = New System.Drawing.Size(613, 53)
        Me.LblDomain.TabIndex = 104
        Me.LblDomain.Text = "You may browse and enumerate Servers available in your network. You will need to " & _
            "select the appropriate enumeration method to list all available servers."
        '
        'btnAddDomains
        '
        Me.BtnAddDomains.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAddDomains.Location = New System.Drawing.Point(449, 62)
        Me.BtnAddDomains.Name = "btnAddDomains"
        Me.BtnAddDomains.Size = New System.Drawing.Size(86, 23)
        Me.BtnAddDomains.TabIndex = 38
        Me.BtnAddDomains.Text = "Add Do&mains"
        Me.BtnAddDomains.UseVisualStyleBackColor = True
        '
        'btnAD
        '
        Me.BtnAD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAD.ForeColor = System.Drawing.SystemColors.Control
        Me.BtnAD.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.BtnAD.Location = New System.Drawing.Point(419, 64)
        Me.BtnAD.Name = "btnAD"
        Me.BtnAD.Size = New System.Drawing.Size(19, 19)
        Me.BtnAD.TabIndex = 37
        Me.BtnAD.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.BtnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBrowse.ForeColor = System.Drawing.SystemColors.Control
        Me.BtnBrowse.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.BtnBrowse.Location = New System.Drawing.Point(209, 64)
        Me.BtnBrowse.Name = "btnBrowse"
        Me.BtnBrowse.Size = New System.Drawing.Size(19, 19)
        Me.BtnBrowse.TabIndex = 36
        Me.BtnBrowse.UseVisualStyleBackColor = True
        '
        'optAD
        '
        Me.OptAD.AutoSize = True
        Me.OptAD.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptAD.Location = New System.Drawing.Point(234, 64)
        Me.OptAD.Name = "optAD"
        Me.OptAD.Size = New System.Drawing.Size(184, 18)
        Me.OptAD.TabIndex = 35
        Me.OptAD.Text = "Use &Active Directory Services"
        Me.OptAD.UseVisualStyleBackColor = True
        '
        'optNetBrowser
        '
        Me.OptNetBrowser.AutoSize = True
        Me.OptNetBrowser.Checked = True
        Me.OptNetBrowser.Location = New System.Drawing.Point(10, 64)
        Me.OptNetBrowser.Name = "optNetBrowser"
        Me.OptNetBrowser.Size = New System.Drawing.Size(199, 18)
        Me.OptNetBrowser.TabIndex = 34
        Me.OptNetBrowser.TabStop = True
        Me.OptNetBrowser.Text = "Use Computer &Browser Services"
        Me.OptNetBrowser.UseVisualStyleBackColor = True
        '
        'chkADWorkstations
        '
        Me.ChkADWorkstations.AutoSize = True
        Me.ChkADWorkstations.Location = New System.Drawing.Point(438, 92)
        Me.ChkADWorkstations.Name = "chkADWorkstations"
        Me.ChkADWorkstations.Size = New System.Drawing.Size(97, 18)
        Me.ChkADWorkstations.TabIndex = 33
        Me.ChkADWorkstations.Text = "&Workstations"
        Me.ChkADWorkstations.UseVisualStyleBackColor = True
        '
        'chkADServers
        '
        Me.ChkADServers.AutoSize = True
        Me.ChkADServers.Checked = True
        Me.ChkADServers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkADServers.Location = New System.Drawing.Point(367, 92)
        Me.ChkADServers.Name = "chkADServers"
        Me.ChkADServers.Size = New System.Drawing.Size(66, 18)
        Me.ChkADServers.TabIndex = 32
        Me.ChkADServers.Text = "&Servers"
        Me.ChkADServers.UseVisualStyleBackColor = True
        '
        'chkADDomainControllers
        '
        Me.ChkADDomainControllers.AutoSize = True
        Me.ChkADDomainControllers.Location = New System.Drawing.Point(238, 92)
        Me.ChkADDomainControllers.Name = "chkADDomainControllers"
        Me.ChkADDomainControllers.Size = New System.Drawing.Size(127, 18)
        Me.ChkADDomainControllers.TabIndex = 31
        Me.ChkADDomainControllers.Text = "&Domain Controllers"
        Me.ChkADDomainControllers.UseVisualStyleBackColor = True
        '
        'tvwShares
        '
        Me.TvwShares.Location = New System.Drawing.Point(6, 127)
        Me.TvwShares.Name = "tvwShares"
        Me.TvwShares.Size = New System.Drawing.Size(610, 192)
        Me.TvwShares.TabIndex = 30
        '
        'PnlScanProfiles
        '
        Me.PnlScanProfiles.Controls.Add(Me.GroupBox5)
        Me.PnlScanProfiles.Controls.Add(Me.LblScanProfiles)
        Me.PnlScanProfiles.Controls.Add(Me.TvwScanProfiles)
        Me.PnlScanProfiles.Location = New System.Drawing.Point(3, 121)
        Me.PnlScanProfiles.Name = "PnlScanProfiles"
        Me.PnlScanProfiles.Size = New System.Drawing.Size(619, 320)
        Me.PnlScanProfiles.TabIndex = 112
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(0, 65)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(630, 2)
        Me.GroupBox5.TabIndex = 108
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "GroupBox5"
        '
        'lblScanProfiles
        '
        Me.LblScanProfiles.BackColor = System.Drawing.Color.Transparent
        Me.LblScanProfiles.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblScanProfiles.Location = New System.Drawing.Point(3, 6)
        Me.LblScanProfiles.Name = "lblScanProfiles"
        Me.LblScanProfiles.Size = New System.Drawing.Size(615, 61)
        Me.LblScanProfiles.TabIndex = 33
        Me.LblScanProfiles.Text = resources.GetString("lblScanProfiles.Text")
        '
        'tvwScanProfiles
        '
        Me.TvwScanProfiles.Location = New System.Drawing.Point(3, 73)
        Me.TvwScanProfiles.Name = "tvwScanProfiles"
        Me.TvwScanProfiles.Size = New System.Drawing.Size(613, 246)
        Me.TvwScanProfiles.TabIndex = 31
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Panel1.Controls.Add(Me.CmdScanProfiles)
        Me.Panel1.Controls.Add(Me.CmdNetworkServer)
        Me.Panel1.Controls.Add(Me.CmdManualServer)
        Me.Panel1.Location = New System.Drawing.Point(2, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(622, 56)
        Me.Panel1.TabIndex = 113
        '
        'cmdScanProfiles
        '
        Me.CmdScanProfiles.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.CmdScanProfiles.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.CmdScanProfiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdScanProfiles.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdScanProfiles.Location = New System.Drawing.Point(379, 3)
        Me.CmdScanProfiles.Name = "cmdScanProfiles"
        Me.CmdScanProfiles.Size = New System.Drawing.Size(138, 47)
        Me.CmdScanProfiles.TabIndex = 5
        Me.CmdScanProfiles.Text = "Scan &Profiles"
        Me.CmdScanProfiles.UseVisualStyleBackColor = False
        '
        'cmdNetworkServer
        '
        Me.CmdNetworkServer.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.CmdNetworkServer.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.CmdNetworkServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdNetworkServer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdNetworkServer.Location = New System.Drawing.Point(181, 3)
        Me.CmdNetworkServer.Name = "cmdNetworkServer"
        Me.CmdNetworkServer.Size = New System.Drawing.Size(185, 47)
        Me.CmdNetworkServer.TabIndex = 4
        Me.CmdNetworkServer.Text = "Brows&e Network domains to select Servers" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.CmdNetworkServer.UseVisualStyleBackColor = False
        '
        'cmdManualServer
        '
        Me.CmdManualServer.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.CmdManualServer.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.CmdManualServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdManualServer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdManualServer.Location = New System.Drawing.Point(6, 3)
        Me.CmdManualServer.Name = "cmdManualServer"
        Me.CmdManualServer.Size = New System.Drawing.Size(161, 47)
        Me.CmdManualServer.TabIndex = 3
        Me.CmdManualServer.Text = "&Manually enter servers"
        Me.CmdManualServer.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(2, 114)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(640, 2)
        Me.GroupBox2.TabIndex = 114
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        '
        'lblTopDescription
        '
        Me.LblTopDescription.BackColor = System.Drawing.Color.White
        Me.LblTopDescription.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTopDescription.Location = New System.Drawing.Point(0, 0)
        Me.LblTopDescription.Name = "lblTopDescription"
        Me.LblTopDescription.Size = New System.Drawing.Size(625, 50)
        Me.LblTopDescription.TabIndex = 117
        Me.LblTopDescription.Text = resources.GetString("lblTopDescription.Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(2, 45)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(625, 2)
        Me.GroupBox1.TabIndex = 118
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'ImgChecklist
        '
        Me.ImgChecklist.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgChecklist.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgChecklist.Images.SetKeyName(0, "Refresh")
        '
        'frmConfigureServers
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(624, 474)
        Me.Controls.Add(Me.PnlSharesFromDomain)
        Me.Controls.Add(Me.PnlServerShares)
        Me.Controls.Add(Me.PnlScanProfiles)
        Me.Controls.Add(Me.LblTopDescription)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigureServers"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Server(s)"
        Me.PnlServerShares.ResumeLayout(False)
        Me.PnlCredentials.ResumeLayout(False)
        Me.PnlCredentials.PerformLayout()
        CType(Me.GrdServers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlSharesFromDomain.ResumeLayout(False)
        Me.PnlSharesFromDomain.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.PnlScanProfiles.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PnlServerShares As System.Windows.Forms.Panel
    Friend WithEvents PnlCredentials As System.Windows.Forms.Panel
    Friend WithEvents LblServerName As System.Windows.Forms.Label
    Friend WithEvents CboUserName As System.Windows.Forms.ComboBox
    Friend WithEvents ChkCurrentUser As System.Windows.Forms.CheckBox
    Friend WithEvents TxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents LblPassword As System.Windows.Forms.Label
    Friend WithEvents LblUserName As System.Windows.Forms.Label
    Friend WithEvents TreeShares As System.Windows.Forms.TreeView
    Friend WithEvents BtnValidate As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents CmdAdd As System.Windows.Forms.Button
    Friend WithEvents PnlSharesFromDomain As System.Windows.Forms.Panel
    Friend WithEvents BtnAddDomains As System.Windows.Forms.Button
    Friend WithEvents OptAD As System.Windows.Forms.RadioButton
    Friend WithEvents OptNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents ChkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents ChkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents ChkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents TvwShares As System.Windows.Forms.TreeView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PnlScanProfiles As System.Windows.Forms.Panel
    Friend WithEvents TvwScanProfiles As System.Windows.Forms.TreeView
    Friend WithEvents GrdServers As System.Windows.Forms.DataGridView
    Friend WithEvents CboServerName As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CmdManualServer As System.Windows.Forms.Button
    Friend WithEvents CmdNetworkServer As System.Windows.Forms.Button
    Friend WithEvents CmdScanProfiles As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LblTopDescription As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LblScanProfiles As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents LblSelectShares As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents LblDomain As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnAD As System.Windows.Forms.Button
    Friend WithEvents BtnBrowse As System.Windows.Forms.Button
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Friend WithEvents CmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList
End Class
End Namespace
