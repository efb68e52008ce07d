Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccLoadDlg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccLoadDlg))
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SpacerLabel = New System.Windows.Forms.Label
        Me.tvwUserListServers = New System.Windows.Forms.TreeView
        Me.DescriptionPanel = New System.Windows.Forms.Panel
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.TopGroupBox = New System.Windows.Forms.GroupBox
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox
        Me.FindLabel = New System.Windows.Forms.Label
        Me.SearchTextBox = New System.Windows.Forms.TextBox
        Me.FindButton = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.AddDomainsToolbarButton = New System.Windows.Forms.Button
        Me.FileServerPanel = New System.Windows.Forms.Panel
        Me.FileServerTabs = New System.Windows.Forms.TabControl
        Me.ShareDomainTab = New System.Windows.Forms.TabPage
        Me.WorkstationsCheckBox = New System.Windows.Forms.CheckBox
        Me.ServersCheckBox = New System.Windows.Forms.CheckBox
        Me.DomainControllersCheckBox = New System.Windows.Forms.CheckBox
        Me.AddDomainsButton = New System.Windows.Forms.Button
        Me.AdButton = New System.Windows.Forms.Button
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ActiveDirectoryOption = New System.Windows.Forms.RadioButton
        Me.ComputerBrowserOption = New System.Windows.Forms.RadioButton
        Me.ScanProfilesTab = New System.Windows.Forms.TabPage
        Me.ScanProfilesTree = New System.Windows.Forms.TreeView
        Me.DescriptionPanel.SuspendLayout()
        Me.FileServerPanel.SuspendLayout()
        Me.FileServerTabs.SuspendLayout()
        Me.ShareDomainTab.SuspendLayout()
        Me.ScanProfilesTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(342, 345)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(64, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(412, 345)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "&Cancel"
        '
        'SpacerLabel
        '
        Me.SpacerLabel.AutoSize = True
        Me.SpacerLabel.Location = New System.Drawing.Point(12, 41)
        Me.SpacerLabel.Name = "Label5"
        Me.SpacerLabel.Size = New System.Drawing.Size(0, 13)
        Me.SpacerLabel.TabIndex = 110
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 20
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(4, 80)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(462, 184)
        Me.tvwUserListServers.TabIndex = 107
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.InfoLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(481, 38)
        Me.DescriptionPanel.TabIndex = 111
        '
        'InfoLabel
        '
        Me.InfoLabel.Location = New System.Drawing.Point(4, 5)
        Me.InfoLabel.Name = "Label2"
        Me.InfoLabel.Size = New System.Drawing.Size(461, 21)
        Me.InfoLabel.TabIndex = 1
        Me.InfoLabel.Text = "View and Select Accounts (Users/Groups) available from computers displayed below." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TopGroupBox
        '
        Me.TopGroupBox.Location = New System.Drawing.Point(0, 41)
        Me.TopGroupBox.Name = "GroupBox2"
        Me.TopGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.TopGroupBox.TabIndex = 113
        Me.TopGroupBox.TabStop = False
        Me.TopGroupBox.Text = "GroupBox2"
        '
        'BottomGroupBox
        '
        Me.BottomGroupBox.Location = New System.Drawing.Point(0, 308)
        Me.BottomGroupBox.Name = "GroupBox1"
        Me.BottomGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.BottomGroupBox.TabIndex = 114
        Me.BottomGroupBox.TabStop = False
        Me.BottomGroupBox.Text = "GroupBox1"
        '
        'FindLabel
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(9, 351)
        Me.FindLabel.Name = "Label1"
        Me.FindLabel.Size = New System.Drawing.Size(30, 13)
        Me.FindLabel.TabIndex = 115
        Me.FindLabel.Text = "Find:"
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(44, 348)
        Me.SearchTextBox.Name = "txtSearch"
        Me.SearchTextBox.Size = New System.Drawing.Size(154, 20)
        Me.SearchTextBox.TabIndex = 116
        '
        'FindButton
        '
        Me.FindButton.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.FindButton.Location = New System.Drawing.Point(204, 343)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(32, 29)
        Me.FindButton.TabIndex = 117
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(243, 345)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(44, 23)
        Me.ClearButton.TabIndex = 118
        Me.ClearButton.Text = "Cl&ear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'AddDomainsToolbarButton
        '
        Me.AddDomainsToolbarButton.Image = CType(resources.GetObject("tsAdd.Image"), System.Drawing.Image)
        Me.AddDomainsToolbarButton.Location = New System.Drawing.Point(377, 48)
        Me.AddDomainsToolbarButton.Name = "tsAdd"
        Me.AddDomainsToolbarButton.Size = New System.Drawing.Size(100, 23)
        Me.AddDomainsToolbarButton.TabIndex = 121
        Me.AddDomainsToolbarButton.Text = "Add &Domains"
        Me.AddDomainsToolbarButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainsToolbarButton.UseVisualStyleBackColor = True
        '
        'FileServerPanel
        '
        Me.FileServerPanel.Controls.Add(Me.FileServerTabs)
        Me.FileServerPanel.Location = New System.Drawing.Point(0, 44)
        Me.FileServerPanel.Name = "pnlFileServer"
        Me.FileServerPanel.Size = New System.Drawing.Size(477, 293)
        Me.FileServerPanel.TabIndex = 122
        '
        'FileServerTabs
        '
        Me.FileServerTabs.Controls.Add(Me.ShareDomainTab)
        Me.FileServerTabs.Controls.Add(Me.ScanProfilesTab)
        Me.FileServerTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileServerTabs.Location = New System.Drawing.Point(0, 0)
        Me.FileServerTabs.Name = "TabFileServer"
        Me.FileServerTabs.SelectedIndex = 0
        Me.FileServerTabs.Size = New System.Drawing.Size(477, 293)
        Me.FileServerTabs.TabIndex = 0
        '
        'ShareDomainTab
        '
        Me.ShareDomainTab.Controls.Add(Me.tvwUserListServers)
        Me.ShareDomainTab.Controls.Add(Me.WorkstationsCheckBox)
        Me.ShareDomainTab.Controls.Add(Me.ServersCheckBox)
        Me.ShareDomainTab.Controls.Add(Me.DomainControllersCheckBox)
        Me.ShareDomainTab.Controls.Add(Me.AddDomainsButton)
        Me.ShareDomainTab.Controls.Add(Me.AdButton)
        Me.ShareDomainTab.Controls.Add(Me.BrowseButton)
        Me.ShareDomainTab.Controls.Add(Me.ActiveDirectoryOption)
        Me.ShareDomainTab.Controls.Add(Me.ComputerBrowserOption)
        Me.ShareDomainTab.Location = New System.Drawing.Point(4, 22)
        Me.ShareDomainTab.Name = "tbShareDomain"
        Me.ShareDomainTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ShareDomainTab.Size = New System.Drawing.Size(469, 267)
        Me.ShareDomainTab.TabIndex = 0
        Me.ShareDomainTab.Text = "Add Shares From Domains"
        Me.ShareDomainTab.UseVisualStyleBackColor = True
        '
        'WorkstationsCheckBox
        '
        Me.WorkstationsCheckBox.AutoSize = True
        Me.WorkstationsCheckBox.Location = New System.Drawing.Point(198, 56)
        Me.WorkstationsCheckBox.Name = "chkADWorkstations"
        Me.WorkstationsCheckBox.Size = New System.Drawing.Size(88, 17)
        Me.WorkstationsCheckBox.TabIndex = 52
        Me.WorkstationsCheckBox.Text = "&Workstations"
        Me.WorkstationsCheckBox.UseVisualStyleBackColor = True
        '
        'ServersCheckBox
        '
        Me.ServersCheckBox.AutoSize = True
        Me.ServersCheckBox.Checked = True
        Me.ServersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ServersCheckBox.Location = New System.Drawing.Point(132, 56)
        Me.ServersCheckBox.Name = "chkADServers"
        Me.ServersCheckBox.Size = New System.Drawing.Size(62, 17)
        Me.ServersCheckBox.TabIndex = 51
        Me.ServersCheckBox.Text = "&Servers"
        Me.ServersCheckBox.UseVisualStyleBackColor = True
        '
        'DomainControllersCheckBox
        '
        Me.DomainControllersCheckBox.AutoSize = True
        Me.DomainControllersCheckBox.Location = New System.Drawing.Point(18, 56)
        Me.DomainControllersCheckBox.Name = "chkADDomainControllers"
        Me.DomainControllersCheckBox.Size = New System.Drawing.Size(114, 17)
        Me.DomainControllersCheckBox.TabIndex = 50
        Me.DomainControllersCheckBox.Text = "&Domain Controllers"
        Me.DomainControllersCheckBox.UseVisualStyleBackColor = True
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddDomainsButton.Location = New System.Drawing.Point(223, 26)
        Me.AddDomainsButton.Name = "btnAddDomains"
        Me.AddDomainsButton.Size = New System.Drawing.Size(81, 23)
        Me.AddDomainsButton.TabIndex = 49
        Me.AddDomainsButton.Text = "A&dd Domains"
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'AdButton
        '
        Me.AdButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AdButton.ForeColor = System.Drawing.SystemColors.Control
        Me.AdButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.AdButton.Location = New System.Drawing.Point(188, 23)
        Me.AdButton.Name = "btnAD"
        Me.AdButton.Size = New System.Drawing.Size(29, 29)
        Me.AdButton.TabIndex = 48
        Me.AdButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.ForeColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.BrowseButton.Location = New System.Drawing.Point(188, -4)
        Me.BrowseButton.Name = "btnBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(29, 29)
        Me.BrowseButton.TabIndex = 47
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ActiveDirectoryOption
        '
        Me.ActiveDirectoryOption.AutoSize = True
        Me.ActiveDirectoryOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActiveDirectoryOption.Location = New System.Drawing.Point(8, 30)
        Me.ActiveDirectoryOption.Name = "optAD"
        Me.ActiveDirectoryOption.Size = New System.Drawing.Size(166, 17)
        Me.ActiveDirectoryOption.TabIndex = 46
        Me.ActiveDirectoryOption.Text = "Use &Active Directory Services"
        Me.ActiveDirectoryOption.UseVisualStyleBackColor = True
        '
        'ComputerBrowserOption
        '
        Me.ComputerBrowserOption.AutoSize = True
        Me.ComputerBrowserOption.Checked = True
        Me.ComputerBrowserOption.Location = New System.Drawing.Point(8, 3)
        Me.ComputerBrowserOption.Name = "optNetBrowser"
        Me.ComputerBrowserOption.Size = New System.Drawing.Size(172, 17)
        Me.ComputerBrowserOption.TabIndex = 45
        Me.ComputerBrowserOption.TabStop = True
        Me.ComputerBrowserOption.Text = "Use Computer &Browser Service"
        Me.ComputerBrowserOption.UseVisualStyleBackColor = True
        '
        'ScanProfilesTab
        '
        Me.ScanProfilesTab.Controls.Add(Me.ScanProfilesTree)
        Me.ScanProfilesTab.Location = New System.Drawing.Point(4, 22)
        Me.ScanProfilesTab.Name = "tbScanprofile"
        Me.ScanProfilesTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ScanProfilesTab.Size = New System.Drawing.Size(469, 267)
        Me.ScanProfilesTab.TabIndex = 1
        Me.ScanProfilesTab.Text = "Scan Profiles"
        Me.ScanProfilesTab.UseVisualStyleBackColor = True
        '
        'ScanProfilesTree
        '
        Me.ScanProfilesTree.Location = New System.Drawing.Point(3, 3)
        Me.ScanProfilesTree.Name = "tvwScanProfiles"
        Me.ScanProfilesTree.Size = New System.Drawing.Size(462, 258)
        Me.ScanProfilesTree.TabIndex = 0
        '
        'frmAccLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 377)
        Me.Controls.Add(Me.FileServerPanel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AddDomainsToolbarButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.SearchTextBox)
        Me.Controls.Add(Me.FindLabel)
        Me.Controls.Add(Me.BottomGroupBox)
        Me.Controls.Add(Me.TopGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.SpacerLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccLoadDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Accounts"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.FileServerPanel.ResumeLayout(False)
        Me.FileServerTabs.ResumeLayout(False)
        Me.ShareDomainTab.ResumeLayout(False)
        Me.ShareDomainTab.PerformLayout()
        Me.ScanProfilesTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SpacerLabel As System.Windows.Forms.Label
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents TopGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddDomainsToolbarButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents FileServerPanel As System.Windows.Forms.Panel
    Friend WithEvents FileServerTabs As System.Windows.Forms.TabControl
    Friend WithEvents ShareDomainTab As System.Windows.Forms.TabPage
    Friend WithEvents WorkstationsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ServersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DomainControllersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddDomainsButton As System.Windows.Forms.Button
    Friend WithEvents AdButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ActiveDirectoryOption As System.Windows.Forms.RadioButton
    Friend WithEvents ComputerBrowserOption As System.Windows.Forms.RadioButton
    Friend WithEvents ScanProfilesTab As System.Windows.Forms.TabPage
    Friend WithEvents ScanProfilesTree As System.Windows.Forms.TreeView
End Class
End Namespace
