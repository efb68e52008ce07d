'''<summary>
'''This form is used for displaying about notice for the Application
'''such as application name, application version and license information.
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdLicenseAgreement = New System.Windows.Forms.Button
        Me.lblCopyRight = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblProductBanner = New System.Windows.Forms.Label
        Me.cmdRegister = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ActionPanel = New System.Windows.Forms.Panel
        Me.Sep2 = New System.Windows.Forms.GroupBox
        Me.cmdUpgrade = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ProgramFilesBox = New System.Windows.Forms.TextBox
        Me.ProgramDataTextBox = New System.Windows.Forms.TextBox
        Me.cmdChangeAppDataFolder = New System.Windows.Forms.Button
        Me.AppDataFolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.AppDataChangeFolderBaloonTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblModules = New System.Windows.Forms.Label
        Me.tabModules = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.pnlEvaluation = New System.Windows.Forms.Panel
        Me.txtEvalDescription = New System.Windows.Forms.TextBox
        Me.txtCurrentDay = New System.Windows.Forms.TextBox
        Me.lblCurrentDay = New System.Windows.Forms.Label
        Me.txtEvalDuration = New System.Windows.Forms.TextBox
        Me.lblEvalDuration = New System.Windows.Forms.Label
        Me.txtEvalRemainingDays = New System.Windows.Forms.TextBox
        Me.lblEvalRemainingDays = New System.Windows.Forms.Label
        Me.lblEvalDescription = New System.Windows.Forms.Label
        Me.txtEvalLicenseType = New System.Windows.Forms.TextBox
        Me.lblEvalLicenseType = New System.Windows.Forms.Label
        Me.PnlLicenseDetails = New System.Windows.Forms.Panel
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.txtExpiresOn = New System.Windows.Forms.TextBox
        Me.lblExpiresOn = New System.Windows.Forms.Label
        Me.txtRemainingDays = New System.Windows.Forms.TextBox
        Me.lblRemainingDays = New System.Windows.Forms.Label
        Me.txtValidTo = New System.Windows.Forms.TextBox
        Me.lblValidTo = New System.Windows.Forms.Label
        Me.txtValidFrom = New System.Windows.Forms.TextBox
        Me.lblValidFrom = New System.Windows.Forms.Label
        Me.rdoNo = New System.Windows.Forms.RadioButton
        Me.rdoYes = New System.Windows.Forms.RadioButton
        Me.lblSubscriptionOrMaintenance = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtLicenseType = New System.Windows.Forms.TextBox
        Me.lblLicenseType = New System.Windows.Forms.Label
        Me.txtLicensedto = New System.Windows.Forms.TextBox
        Me.lblLicensedto = New System.Windows.Forms.Label
        Me.pnlExpiration = New System.Windows.Forms.Panel
        Me.txtLicenseInfo = New System.Windows.Forms.RichTextBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ActionPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabModules.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlEvaluation.SuspendLayout()
        Me.PnlLicenseDetails.SuspendLayout()
        Me.pnlExpiration.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdLicenseAgreement
        '
        Me.cmdLicenseAgreement.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdLicenseAgreement.Location = New System.Drawing.Point(490, 364)
        Me.cmdLicenseAgreement.Name = "cmdLicenseAgreement"
        Me.cmdLicenseAgreement.Size = New System.Drawing.Size(140, 23)
        Me.cmdLicenseAgreement.TabIndex = 10
        Me.cmdLicenseAgreement.Text = "&License Agreement..."
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Location = New System.Drawing.Point(187, 107)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Size = New System.Drawing.Size(360, 32)
        Me.lblCopyRight.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(-3, 46)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(633, 3)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'lblProductBanner
        '
        Me.lblProductBanner.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductBanner.Location = New System.Drawing.Point(1, 2)
        Me.lblProductBanner.Name = "lblProductBanner"
        Me.lblProductBanner.Size = New System.Drawing.Size(447, 47)
        Me.lblProductBanner.TabIndex = 0
        '
        'cmdRegister
        '
        Me.cmdRegister.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdRegister.Location = New System.Drawing.Point(84, 8)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(75, 23)
        Me.cmdRegister.TabIndex = 2
        Me.cmdRegister.Tag = "http://www.vendor.example"
        Me.cmdRegister.Text = "&Activate..."
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdClose.Location = New System.Drawing.Point(554, 9)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "&Close"
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.cmdRegister)
        Me.ActionPanel.Controls.Add(Me.cmdClose)
        Me.ActionPanel.Controls.Add(Me.Sep2)
        Me.ActionPanel.Controls.Add(Me.cmdUpgrade)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ActionPanel.Location = New System.Drawing.Point(0, 393)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(635, 54)
        Me.ActionPanel.TabIndex = 0
        '
        'Sep2
        '
        Me.Sep2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Sep2.Location = New System.Drawing.Point(0, 0)
        Me.Sep2.Name = "Sep2"
        Me.Sep2.Size = New System.Drawing.Size(634, 3)
        Me.Sep2.TabIndex = 0
        Me.Sep2.TabStop = False
        Me.Sep2.Text = "GroupBox1"
        '
        'cmdUpgrade
        '
        Me.cmdUpgrade.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdUpgrade.Location = New System.Drawing.Point(5, 8)
        Me.cmdUpgrade.Name = "cmdUpgrade"
        Me.cmdUpgrade.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpgrade.TabIndex = 1
        Me.cmdUpgrade.Tag = "http://www.vendor.example"
        Me.cmdUpgrade.Text = "&Upgrade..."
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Location = New System.Drawing.Point(4, 55)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(62, 61)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 17
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(81, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Program Folder:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(81, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Application Data:"
        '
        'ProgramFilesBox
        '
        Me.ProgramFilesBox.BackColor = System.Drawing.SystemColors.Control
        Me.ProgramFilesBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProgramFilesBox.Location = New System.Drawing.Point(190, 54)
        Me.ProgramFilesBox.Name = "ProgramFilesBox"
        Me.ProgramFilesBox.ReadOnly = True
        Me.ProgramFilesBox.Size = New System.Drawing.Size(357, 14)
        Me.ProgramFilesBox.TabIndex = 4
        '
        'ProgramDataTextBox
        '
        Me.ProgramDataTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ProgramDataTextBox.Location = New System.Drawing.Point(190, 74)
        Me.ProgramDataTextBox.Name = "ProgramDataTextBox"
        Me.ProgramDataTextBox.ReadOnly = True
        Me.ProgramDataTextBox.Size = New System.Drawing.Size(357, 21)
        Me.ProgramDataTextBox.TabIndex = 6
        '
        'cmdChangeAppDataFolder
        '
        Me.cmdChangeAppDataFolder.Location = New System.Drawing.Point(556, 72)
        Me.cmdChangeAppDataFolder.Name = "cmdChangeAppDataFolder"
        Me.cmdChangeAppDataFolder.Size = New System.Drawing.Size(73, 23)
        Me.cmdChangeAppDataFolder.TabIndex = 7
        Me.cmdChangeAppDataFolder.Text = "C&hange..."
        Me.cmdChangeAppDataFolder.UseVisualStyleBackColor = True
        '
        'AppDataChangeFolderBaloonTip
        '
        Me.AppDataChangeFolderBaloonTip.IsBalloon = True
        '
        'lblModules
        '
        Me.lblModules.AutoSize = True
        Me.lblModules.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModules.Location = New System.Drawing.Point(6, 133)
        Me.lblModules.Name = "lblModules"
        Me.lblModules.Size = New System.Drawing.Size(60, 13)
        Me.lblModules.TabIndex = 18
        Me.lblModules.Text = "Modules :"
        '
        'tabModules
        '
        Me.tabModules.Controls.Add(Me.TabPage1)
        Me.tabModules.Controls.Add(Me.TabPage2)
        Me.tabModules.Location = New System.Drawing.Point(3, 3)
        Me.tabModules.Name = "tabModules"
        Me.tabModules.SelectedIndex = 0
        Me.tabModules.Size = New System.Drawing.Size(619, 204)
        Me.tabModules.TabIndex = 20
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.PnlLicenseDetails)
        Me.TabPage1.Controls.Add(Me.pnlEvaluation)
        Me.TabPage1.Controls.Add(Me.pnlExpiration)
        Me.TabPage1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(611, 178)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        '
        'pnlEvaluation
        '
        Me.pnlEvaluation.AutoScroll = True
        Me.pnlEvaluation.Controls.Add(Me.txtEvalDescription)
        Me.pnlEvaluation.Controls.Add(Me.txtCurrentDay)
        Me.pnlEvaluation.Controls.Add(Me.lblCurrentDay)
        Me.pnlEvaluation.Controls.Add(Me.txtEvalDuration)
        Me.pnlEvaluation.Controls.Add(Me.lblEvalDuration)
        Me.pnlEvaluation.Controls.Add(Me.txtEvalRemainingDays)
        Me.pnlEvaluation.Controls.Add(Me.lblEvalRemainingDays)
        Me.pnlEvaluation.Controls.Add(Me.lblEvalDescription)
        Me.pnlEvaluation.Controls.Add(Me.txtEvalLicenseType)
        Me.pnlEvaluation.Controls.Add(Me.lblEvalLicenseType)
        Me.pnlEvaluation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEvaluation.Location = New System.Drawing.Point(3, 3)
        Me.pnlEvaluation.Name = "pnlEvaluation"
        Me.pnlEvaluation.Size = New System.Drawing.Size(605, 172)
        Me.pnlEvaluation.TabIndex = 22
        '
        'txtEvalDescription
        '
        Me.txtEvalDescription.AcceptsReturn = True
        Me.txtEvalDescription.AcceptsTab = True
        Me.txtEvalDescription.BackColor = System.Drawing.SystemColors.Control
        Me.txtEvalDescription.Location = New System.Drawing.Point(107, 34)
        Me.txtEvalDescription.Multiline = True
        Me.txtEvalDescription.Name = "txtEvalDescription"
        Me.txtEvalDescription.ReadOnly = True
        Me.txtEvalDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtEvalDescription.Size = New System.Drawing.Size(478, 38)
        Me.txtEvalDescription.TabIndex = 19
        '
        'txtCurrentDay
        '
        Me.txtCurrentDay.Location = New System.Drawing.Point(107, 110)
        Me.txtCurrentDay.Name = "txtCurrentDay"
        Me.txtCurrentDay.ReadOnly = True
        Me.txtCurrentDay.Size = New System.Drawing.Size(478, 21)
        Me.txtCurrentDay.TabIndex = 18
        '
        'lblCurrentDay
        '
        Me.lblCurrentDay.AutoSize = True
        Me.lblCurrentDay.Location = New System.Drawing.Point(8, 110)
        Me.lblCurrentDay.Name = "lblCurrentDay"
        Me.lblCurrentDay.Size = New System.Drawing.Size(84, 13)
        Me.lblCurrentDay.TabIndex = 17
        Me.lblCurrentDay.Text = "You are on day:"
        '
        'txtEvalDuration
        '
        Me.txtEvalDuration.Location = New System.Drawing.Point(107, 81)
        Me.txtEvalDuration.Name = "txtEvalDuration"
        Me.txtEvalDuration.ReadOnly = True
        Me.txtEvalDuration.Size = New System.Drawing.Size(478, 21)
        Me.txtEvalDuration.TabIndex = 16
        '
        'lblEvalDuration
        '
        Me.lblEvalDuration.AutoSize = True
        Me.lblEvalDuration.Location = New System.Drawing.Point(8, 79)
        Me.lblEvalDuration.Name = "lblEvalDuration"
        Me.lblEvalDuration.Size = New System.Drawing.Size(52, 13)
        Me.lblEvalDuration.TabIndex = 15
        Me.lblEvalDuration.Text = "Duration:"
        '
        'txtEvalRemainingDays
        '
        Me.txtEvalRemainingDays.Location = New System.Drawing.Point(107, 140)
        Me.txtEvalRemainingDays.Name = "txtEvalRemainingDays"
        Me.txtEvalRemainingDays.ReadOnly = True
        Me.txtEvalRemainingDays.Size = New System.Drawing.Size(478, 21)
        Me.txtEvalRemainingDays.TabIndex = 14
        '
        'lblEvalRemainingDays
        '
        Me.lblEvalRemainingDays.AutoSize = True
        Me.lblEvalRemainingDays.Location = New System.Drawing.Point(8, 140)
        Me.lblEvalRemainingDays.Name = "lblEvalRemainingDays"
        Me.lblEvalRemainingDays.Size = New System.Drawing.Size(87, 13)
        Me.lblEvalRemainingDays.TabIndex = 13
        Me.lblEvalRemainingDays.Text = "Remaining Days:"
        '
        'lblEvalDescription
        '
        Me.lblEvalDescription.AutoSize = True
        Me.lblEvalDescription.Location = New System.Drawing.Point(8, 37)
        Me.lblEvalDescription.Name = "lblEvalDescription"
        Me.lblEvalDescription.Size = New System.Drawing.Size(102, 13)
        Me.lblEvalDescription.TabIndex = 4
        Me.lblEvalDescription.Text = "License Description:"
        '
        'txtEvalLicenseType
        '
        Me.txtEvalLicenseType.Location = New System.Drawing.Point(106, 8)
        Me.txtEvalLicenseType.Name = "txtEvalLicenseType"
        Me.txtEvalLicenseType.ReadOnly = True
        Me.txtEvalLicenseType.Size = New System.Drawing.Size(479, 21)
        Me.txtEvalLicenseType.TabIndex = 3
        '
        'lblEvalLicenseType
        '
        Me.lblEvalLicenseType.AutoSize = True
        Me.lblEvalLicenseType.Location = New System.Drawing.Point(8, 8)
        Me.lblEvalLicenseType.Name = "lblEvalLicenseType"
        Me.lblEvalLicenseType.Size = New System.Drawing.Size(73, 13)
        Me.lblEvalLicenseType.TabIndex = 2
        Me.lblEvalLicenseType.Text = "License Type:"
        '
        'PnlLicenseDetails
        '
        Me.PnlLicenseDetails.AutoScroll = True
        Me.PnlLicenseDetails.Controls.Add(Me.txtDescription)
        Me.PnlLicenseDetails.Controls.Add(Me.txtExpiresOn)
        Me.PnlLicenseDetails.Controls.Add(Me.lblExpiresOn)
        Me.PnlLicenseDetails.Controls.Add(Me.txtRemainingDays)
        Me.PnlLicenseDetails.Controls.Add(Me.lblRemainingDays)
        Me.PnlLicenseDetails.Controls.Add(Me.txtValidTo)
        Me.PnlLicenseDetails.Controls.Add(Me.lblValidTo)
        Me.PnlLicenseDetails.Controls.Add(Me.txtValidFrom)
        Me.PnlLicenseDetails.Controls.Add(Me.lblValidFrom)
        Me.PnlLicenseDetails.Controls.Add(Me.rdoNo)
        Me.PnlLicenseDetails.Controls.Add(Me.rdoYes)
        Me.PnlLicenseDetails.Controls.Add(Me.lblSubscriptionOrMaintenance)
        Me.PnlLicenseDetails.Controls.Add(Me.lblDescription)
        Me.PnlLicenseDetails.Controls.Add(Me.txtLicenseType)
        Me.PnlLicenseDetails.Controls.Add(Me.lblLicenseType)
        Me.PnlLicenseDetails.Controls.Add(Me.txtLicensedto)
        Me.PnlLicenseDetails.Controls.Add(Me.lblLicensedto)
        Me.PnlLicenseDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlLicenseDetails.Location = New System.Drawing.Point(3, 3)
        Me.PnlLicenseDetails.Name = "PnlLicenseDetails"
        Me.PnlLicenseDetails.Size = New System.Drawing.Size(605, 172)
        Me.PnlLicenseDetails.TabIndex = 2
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.AcceptsTab = True
        Me.txtDescription.BackColor = System.Drawing.SystemColors.Control
        Me.txtDescription.Location = New System.Drawing.Point(112, 60)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(469, 32)
        Me.txtDescription.TabIndex = 17
        '
        'txtExpiresOn
        '
        Me.txtExpiresOn.Location = New System.Drawing.Point(112, 98)
        Me.txtExpiresOn.Name = "txtExpiresOn"
        Me.txtExpiresOn.ReadOnly = True
        Me.txtExpiresOn.Size = New System.Drawing.Size(469, 21)
        Me.txtExpiresOn.TabIndex = 16
        '
        'lblExpiresOn
        '
        Me.lblExpiresOn.AutoSize = True
        Me.lblExpiresOn.Location = New System.Drawing.Point(7, 101)
        Me.lblExpiresOn.Name = "lblExpiresOn"
        Me.lblExpiresOn.Size = New System.Drawing.Size(63, 13)
        Me.lblExpiresOn.TabIndex = 15
        Me.lblExpiresOn.Text = "Expires On:"
        '
        'txtRemainingDays
        '
        Me.txtRemainingDays.Location = New System.Drawing.Point(112, 210)
        Me.txtRemainingDays.Name = "txtRemainingDays"
        Me.txtRemainingDays.ReadOnly = True
        Me.txtRemainingDays.Size = New System.Drawing.Size(469, 21)
        Me.txtRemainingDays.TabIndex = 14
        '
        'lblRemainingDays
        '
        Me.lblRemainingDays.AutoSize = True
        Me.lblRemainingDays.Location = New System.Drawing.Point(7, 213)
        Me.lblRemainingDays.Name = "lblRemainingDays"
        Me.lblRemainingDays.Size = New System.Drawing.Size(87, 13)
        Me.lblRemainingDays.TabIndex = 13
        Me.lblRemainingDays.Text = "Remaining Days:"
        '
        'txtValidTo
        '
        Me.txtValidTo.Location = New System.Drawing.Point(112, 182)
        Me.txtValidTo.Name = "txtValidTo"
        Me.txtValidTo.ReadOnly = True
        Me.txtValidTo.Size = New System.Drawing.Size(469, 21)
        Me.txtValidTo.TabIndex = 12
        '
        'lblValidTo
        '
        Me.lblValidTo.AutoSize = True
        Me.lblValidTo.Location = New System.Drawing.Point(7, 182)
        Me.lblValidTo.Name = "lblValidTo"
        Me.lblValidTo.Size = New System.Drawing.Size(48, 13)
        Me.lblValidTo.TabIndex = 11
        Me.lblValidTo.Text = "Valid To:"
        '
        'txtValidFrom
        '
        Me.txtValidFrom.Location = New System.Drawing.Point(112, 155)
        Me.txtValidFrom.Name = "txtValidFrom"
        Me.txtValidFrom.ReadOnly = True
        Me.txtValidFrom.Size = New System.Drawing.Size(469, 21)
        Me.txtValidFrom.TabIndex = 10
        '
        'lblValidFrom
        '
        Me.lblValidFrom.AutoSize = True
        Me.lblValidFrom.Location = New System.Drawing.Point(7, 155)
        Me.lblValidFrom.Name = "lblValidFrom"
        Me.lblValidFrom.Size = New System.Drawing.Size(60, 13)
        Me.lblValidFrom.TabIndex = 9
        Me.lblValidFrom.Text = "Valid From:"
        '
        'rdoNo
        '
        Me.rdoNo.AutoSize = True
        Me.rdoNo.Enabled = False
        Me.rdoNo.Location = New System.Drawing.Point(162, 126)
        Me.rdoNo.Name = "rdoNo"
        Me.rdoNo.Size = New System.Drawing.Size(38, 17)
        Me.rdoNo.TabIndex = 8
        Me.rdoNo.TabStop = True
        Me.rdoNo.Text = "No"
        Me.rdoNo.UseVisualStyleBackColor = True
        '
        'rdoYes
        '
        Me.rdoYes.AutoSize = True
        Me.rdoYes.Enabled = False
        Me.rdoYes.Location = New System.Drawing.Point(112, 126)
        Me.rdoYes.Name = "rdoYes"
        Me.rdoYes.Size = New System.Drawing.Size(42, 17)
        Me.rdoYes.TabIndex = 7
        Me.rdoYes.TabStop = True
        Me.rdoYes.Text = "Yes"
        Me.rdoYes.UseVisualStyleBackColor = True
        '
        'lblSubscriptionOrMaintenance
        '
        Me.lblSubscriptionOrMaintenance.AutoSize = True
        Me.lblSubscriptionOrMaintenance.Location = New System.Drawing.Point(7, 127)
        Me.lblSubscriptionOrMaintenance.Name = "lblSubscriptionOrMaintenance"
        Me.lblSubscriptionOrMaintenance.Size = New System.Drawing.Size(105, 13)
        Me.lblSubscriptionOrMaintenance.TabIndex = 6
        Me.lblSubscriptionOrMaintenance.Text = "Maintenance Active:"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(7, 64)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(102, 13)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "License Description:"
        '
        'txtLicenseType
        '
        Me.txtLicenseType.Location = New System.Drawing.Point(112, 30)
        Me.txtLicenseType.Name = "txtLicenseType"
        Me.txtLicenseType.ReadOnly = True
        Me.txtLicenseType.Size = New System.Drawing.Size(469, 21)
        Me.txtLicenseType.TabIndex = 3
        '
        'lblLicenseType
        '
        Me.lblLicenseType.AutoSize = True
        Me.lblLicenseType.Location = New System.Drawing.Point(7, 38)
        Me.lblLicenseType.Name = "lblLicenseType"
        Me.lblLicenseType.Size = New System.Drawing.Size(73, 13)
        Me.lblLicenseType.TabIndex = 2
        Me.lblLicenseType.Text = "License Type:"
        '
        'txtLicensedto
        '
        Me.txtLicensedto.Location = New System.Drawing.Point(112, 3)
        Me.txtLicensedto.Name = "txtLicensedto"
        Me.txtLicensedto.ReadOnly = True
        Me.txtLicensedto.Size = New System.Drawing.Size(469, 21)
        Me.txtLicensedto.TabIndex = 1
        '
        'lblLicensedto
        '
        Me.lblLicensedto.AutoSize = True
        Me.lblLicensedto.Location = New System.Drawing.Point(7, 7)
        Me.lblLicensedto.Name = "lblLicensedto"
        Me.lblLicensedto.Size = New System.Drawing.Size(67, 13)
        Me.lblLicensedto.TabIndex = 0
        Me.lblLicensedto.Text = "Licensed To:"
        '
        'pnlExpiration
        '
        Me.pnlExpiration.AutoScroll = True
        Me.pnlExpiration.Controls.Add(Me.txtLicenseInfo)
        Me.pnlExpiration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlExpiration.Location = New System.Drawing.Point(3, 3)
        Me.pnlExpiration.Name = "pnlExpiration"
        Me.pnlExpiration.Size = New System.Drawing.Size(605, 172)
        Me.pnlExpiration.TabIndex = 22
        '
        'txtLicenseInfo
        '
        Me.txtLicenseInfo.BackColor = System.Drawing.SystemColors.Control
        Me.txtLicenseInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicenseInfo.Location = New System.Drawing.Point(3, 4)
        Me.txtLicenseInfo.Name = "txtLicenseInfo"
        Me.txtLicenseInfo.ReadOnly = True
        Me.txtLicenseInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtLicenseInfo.Size = New System.Drawing.Size(582, 154)
        Me.txtLicenseInfo.TabIndex = 24
        Me.txtLicenseInfo.Text = ""
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(611, 178)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tabModules)
        Me.Panel1.Location = New System.Drawing.Point(7, 152)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(622, 207)
        Me.Panel1.TabIndex = 21
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(635, 447)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdChangeAppDataFolder)
        Me.Controls.Add(Me.ProgramDataTextBox)
        Me.Controls.Add(Me.ProgramFilesBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblModules)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdLicenseAgreement)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblProductBanner)
        Me.Controls.Add(Me.ActionPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AboutDialog"
        Me.ActionPanel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabModules.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.pnlEvaluation.ResumeLayout(False)
        Me.pnlEvaluation.PerformLayout()
        Me.PnlLicenseDetails.ResumeLayout(False)
        Me.PnlLicenseDetails.PerformLayout()
        Me.pnlExpiration.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Friend WithEvents cmdLicenseAgreement As System.Windows.Forms.Button

    Friend WithEvents lblCopyRight As System.Windows.Forms.Label

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    Friend WithEvents lblProductBanner As System.Windows.Forms.Label
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents Sep2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdUpgrade As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ProgramFilesBox As System.Windows.Forms.TextBox
    Friend WithEvents ProgramDataTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cmdChangeAppDataFolder As System.Windows.Forms.Button
    Friend WithEvents AppDataFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents AppDataChangeFolderBaloonTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblModules As System.Windows.Forms.Label
    Friend WithEvents tabModules As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents PnlLicenseDetails As System.Windows.Forms.Panel
    Friend WithEvents txtExpiresOn As System.Windows.Forms.TextBox
    Friend WithEvents lblExpiresOn As System.Windows.Forms.Label
    Friend WithEvents txtRemainingDays As System.Windows.Forms.TextBox
    Friend WithEvents lblRemainingDays As System.Windows.Forms.Label
    Friend WithEvents txtValidTo As System.Windows.Forms.TextBox
    Friend WithEvents lblValidTo As System.Windows.Forms.Label
    Friend WithEvents txtValidFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblValidFrom As System.Windows.Forms.Label
    Friend WithEvents rdoNo As System.Windows.Forms.RadioButton
    Friend WithEvents rdoYes As System.Windows.Forms.RadioButton
    Friend WithEvents lblSubscriptionOrMaintenance As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtLicenseType As System.Windows.Forms.TextBox
    Friend WithEvents lblLicenseType As System.Windows.Forms.Label
    Friend WithEvents txtLicensedto As System.Windows.Forms.TextBox
    Friend WithEvents lblLicensedto As System.Windows.Forms.Label
    Public WithEvents pnlEvaluation As System.Windows.Forms.Panel
    Friend WithEvents txtEvalDuration As System.Windows.Forms.TextBox
    Friend WithEvents lblEvalDuration As System.Windows.Forms.Label
    Friend WithEvents txtEvalRemainingDays As System.Windows.Forms.TextBox
    Friend WithEvents lblEvalRemainingDays As System.Windows.Forms.Label
    Friend WithEvents lblEvalDescription As System.Windows.Forms.Label
    Friend WithEvents txtEvalLicenseType As System.Windows.Forms.TextBox
    Friend WithEvents lblEvalLicenseType As System.Windows.Forms.Label
    Friend WithEvents pnlExpiration As System.Windows.Forms.Panel
    Friend WithEvents txtLicenseInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents txtCurrentDay As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrentDay As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtEvalDescription As System.Windows.Forms.TextBox
End Class
