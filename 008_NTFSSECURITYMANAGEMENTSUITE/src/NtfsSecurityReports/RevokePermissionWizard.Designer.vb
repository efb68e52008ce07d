Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RevokePermissionWizard))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33, TreeNode34, TreeNode35, TreeNode36, TreeNode37})
        Dim TreeNode39 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode40 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode41 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode42 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode43 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode44 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode45 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode46 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode47 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode48 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode49 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode50 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode51 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode52 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode53 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode54 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode55 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode56 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode57 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode44, TreeNode45, TreeNode46, TreeNode47, TreeNode48, TreeNode49, TreeNode50, TreeNode51, TreeNode52, TreeNode53, TreeNode54, TreeNode55, TreeNode56})
        Dim TreeNode58 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode59 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode60 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim TreeNode61 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode62 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode63 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim TreeNode64 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim TreeNode65 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode66 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode67 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim TreeNode68 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim TreeNode69 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode70 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode71 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode72 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode73 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode74 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode75 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode76 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {TreeNode63, TreeNode64, TreeNode65, TreeNode66, TreeNode67, TreeNode68, TreeNode69, TreeNode70, TreeNode71, TreeNode72, TreeNode73, TreeNode74, TreeNode75})
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.SourceGrid = New System.Windows.Forms.DataGridView()
        Me.cmdEditFolderLevels = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.AuditCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReadOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.DeleteScheduleButton = New System.Windows.Forms.Button()
        Me.SaveScheduleButton = New System.Windows.Forms.Button()
        Me.SelectFolderButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ScheduleComboBox = New System.Windows.Forms.ComboBox()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PathToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.ScheduleToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSelectAccount = New System.Windows.Forms.Panel()
        Me.ScheduleGroupBox = New System.Windows.Forms.GroupBox()
        Me.TargetGrid = New System.Windows.Forms.DataGridView()
        Me.LblFolderPath = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.AccountInputTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseFolderButton = New System.Windows.Forms.Button()
        Me.ClearAccountsButton = New System.Windows.Forms.Button()
        Me.ShowPermissionsButton = New System.Windows.Forms.Button()
        Me.FolderLevelComboBox = New System.Windows.Forms.ComboBox()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ScheduleTimeLabel = New System.Windows.Forms.Label()
        Me.ScheduleLabel = New System.Windows.Forms.Label()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.ChooseFolderButton = New System.Windows.Forms.Button()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.LblPermissionHint = New System.Windows.Forms.Label()
        Me.LblOwner = New System.Windows.Forms.Label()
        Me.LblInherit = New System.Windows.Forms.Label()
        Me.OptInherit = New System.Windows.Forms.RadioButton()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.ClearSelectionButton = New System.Windows.Forms.Button()
        Me.FolderModeRadioButton = New System.Windows.Forms.RadioButton()
        Me.AccountModeRadioButton = New System.Windows.Forms.RadioButton()
        Me.FolderDetailsPanel = New System.Windows.Forms.Panel()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.NotesRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.TestButton = New System.Windows.Forms.Button()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.SchedulePeriodGroupBox = New System.Windows.Forms.GroupBox()
        Me.IncludeSubfoldersCheckBox = New System.Windows.Forms.CheckBox()
        Me.AllowInheritCheckBox = New System.Windows.Forms.CheckBox()
        Me.AccountListPanel = New System.Windows.Forms.Panel()
        Me.MonthlyRadioButton = New System.Windows.Forms.RadioButton()
        Me.WeeklyRadioButton = New System.Windows.Forms.RadioButton()
        Me.DailyOptionsPanel = New System.Windows.Forms.Panel()
        Me.CheckableFolderTree = New NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox(Me._components)
        Me.InheritPermissionsCheckBox = New System.Windows.Forms.CheckBox()
        Me.WeeklyOptionsPanel = New System.Windows.Forms.Panel()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.ScheduleRadioButton = New System.Windows.Forms.RadioButton()
        Me.DailyRadioButton = New System.Windows.Forms.RadioButton()
        Me.OnceRadioButton = New System.Windows.Forms.RadioButton()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.CmdRun = New System.Windows.Forms.Button()
        Me.RunNowButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.ReportGroupBox = New System.Windows.Forms.GroupBox()
        Me.FrmScheduleInfo3 = New System.Windows.Forms.GroupBox()
        Me.DtpOnce = New System.Windows.Forms.DateTimePicker()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.FrmScheduleInfo0 = New System.Windows.Forms.GroupBox()
        Me.UDDay = New System.Windows.Forms.NumericUpDown()
        Me.lblEvery = New System.Windows.Forms.Label()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.FrmScheduleInfo1 = New System.Windows.Forms.GroupBox()
        Me.UDWeek = New System.Windows.Forms.NumericUpDown()
        Me.chkday1 = New System.Windows.Forms.CheckBox()
        Me.chkday2 = New System.Windows.Forms.CheckBox()
        Me.chkday3 = New System.Windows.Forms.CheckBox()
        Me.chkday4 = New System.Windows.Forms.CheckBox()
        Me.chkday5 = New System.Windows.Forms.CheckBox()
        Me.chkday6 = New System.Windows.Forms.CheckBox()
        Me.chkday0 = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.FrmScheduleInfo4 = New System.Windows.Forms.GroupBox()
        Me.UDMin = New System.Windows.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.FrmScheduleInfo2 = New System.Windows.Forms.GroupBox()
        Me.UDMonthDay = New System.Windows.Forms.NumericUpDown()
        Me.cmdMonths = New System.Windows.Forms.Button()
        Me.OptDay = New System.Windows.Forms.RadioButton()
        Me.OptThe = New System.Windows.Forms.RadioButton()
        Me.cboWeek = New System.Windows.Forms.ComboBox()
        Me.cboday = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Frame10 = New System.Windows.Forms.GroupBox()
        Me.TxtTaskName = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker()
        Me.cmdAdvanced = New System.Windows.Forms.Button()
        Me.cmdSetpassword = New System.Windows.Forms.Button()
        Me.txtRunas = New System.Windows.Forms.TextBox()
        Me.cboScheduleTask = New System.Windows.Forms.ComboBox()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblScheduledTask = New System.Windows.Forms.Label()
        Me.OptPrimary = New System.Windows.Forms.RadioButton()
        Me.OptSecondary = New System.Windows.Forms.RadioButton()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.fraSummary = New System.Windows.Forms.Panel()
        Me.RtbNotes = New System.Windows.Forms.RichTextBox()
        Me.txtSchedule = New System.Windows.Forms.TextBox()
        Me.lblcaption = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lblReportType = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.lblTaskName = New System.Windows.Forms.Label()
        Me.lblRunAs = New System.Windows.Forms.Label()
        Me.PnlOptions = New System.Windows.Forms.Panel()
        Me.ChkInheritance = New System.Windows.Forms.CheckBox()
        Me.LblDescription = New System.Windows.Forms.Label()
        Me.CboScope = New System.Windows.Forms.ComboBox()
        Me.GrpAdvanced = New System.Windows.Forms.GroupBox()
        Me.OptAllowAccess = New System.Windows.Forms.RadioButton()
        Me.OptDenyAccess = New System.Windows.Forms.RadioButton()
        Me.GrpPermissions = New System.Windows.Forms.GroupBox()
        Me.FolderTree = New NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox(Me._components)
        Me.TreeFolderView = New System.Windows.Forms.TreeView()
        Me.PnlTree = New System.Windows.Forms.Panel()
        Me.ViewGroups = New NTFSSECURITYMANAGEMENTSUITE.GroupView()
        Me.GridMembers = New System.Windows.Forms.DataGridView()
        Me.pnlFolders.SuspendLayout()
        CType(Me.SourceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSelectAccount.SuspendLayout()
        Me.ScheduleGroupBox.SuspendLayout()
        CType(Me.TargetGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsPanel.SuspendLayout()
        Me.FolderDetailsPanel.SuspendLayout()
        Me.SchedulePeriodGroupBox.SuspendLayout()
        Me.AccountListPanel.SuspendLayout()
        Me.DailyOptionsPanel.SuspendLayout()
        Me.WeeklyOptionsPanel.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.ReportGroupBox.SuspendLayout()
        Me.FrmScheduleInfo3.SuspendLayout()
        Me.FrmScheduleInfo0.SuspendLayout()
        CType(Me.UDDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo1.SuspendLayout()
        CType(Me.UDWeek, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo4.SuspendLayout()
        CType(Me.UDMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo2.SuspendLayout()
        CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSummary.SuspendLayout()
        Me.PnlOptions.SuspendLayout()
        Me.GrpAdvanced.SuspendLayout()
        Me.GrpPermissions.SuspendLayout()
        Me.PnlTree.SuspendLayout()
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.White
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(20, 18)
        Me.TitleLabel.Name = "lblDescription"
        Me.TitleLabel.Size = New System.Drawing.Size(612, 57)
        Me.TitleLabel.TabIndex = 15
        Me.TitleLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 0)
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
        Me.cmdClose.Location = New System.Drawing.Point(595, 425)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(437, 425)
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
        Me.cmdCancel.Location = New System.Drawing.Point(516, 425)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "&Next"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 419)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(697, 3)
        Me.ButtonLayoutPanel.TabIndex = 17
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me.LblStatus)
        Me.pnlFolders.Controls.Add(Me.SourceGrid)
        Me.pnlFolders.Controls.Add(Me.cmdEditFolderLevels)
        Me.pnlFolders.Controls.Add(Me.ExportButton)
        Me.pnlFolders.Controls.Add(Me.AuditCheckBox)
        Me.pnlFolders.Controls.Add(Me.ReadOnlyCheckBox)
        Me.pnlFolders.Controls.Add(Me.DeleteScheduleButton)
        Me.pnlFolders.Controls.Add(Me.SaveScheduleButton)
        Me.pnlFolders.Controls.Add(Me.SelectFolderButton)
        Me.pnlFolders.Controls.Add(Me.Label2)
        Me.pnlFolders.Controls.Add(Me.ScheduleComboBox)
        Me.pnlFolders.Controls.Add(Me.HelpButton)
        Me.pnlFolders.Controls.Add(Me.AddServer)
        Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.pnlFolders.Controls.Add(Me.txtFolderPath)
        Me.pnlFolders.Controls.Add(Me.cmdAddFolder)
        Me.pnlFolders.Controls.Add(Me.lvwFolders)
        Me.pnlFolders.Controls.Add(Me.Label1)
        Me.pnlFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFolders.Location = New System.Drawing.Point(0, 86)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlFolders.Size = New System.Drawing.Size(674, 331)
        Me.pnlFolders.TabIndex = 87
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(11, 44)
        Me.LblStatus.Name = "lblExample"
        Me.LblStatus.Size = New System.Drawing.Size(117, 14)
        Me.LblStatus.TabIndex = 186
        Me.LblStatus.Text = "e.g., \\RD40\Test folder"
        Me.LblStatus.Visible = False
        '
        'SourceGrid
        '
        Me.SourceGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SourceGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.SourceGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SourceGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SourceGrid.Location = New System.Drawing.Point(11, 5)
        Me.SourceGrid.Name = "grdFolders"
        Me.SourceGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SourceGrid.Size = New System.Drawing.Size(655, 264)
        Me.SourceGrid.TabIndex = 185
        '
        'cmdEditFolderLevels
        '
        Me.cmdEditFolderLevels.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderLevels.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderLevels.Enabled = False
        Me.cmdEditFolderLevels.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderLevels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderLevels.Location = New System.Drawing.Point(550, 274)
        Me.cmdEditFolderLevels.Name = "cmdEditFolderLevels"
        Me.cmdEditFolderLevels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderLevels.Size = New System.Drawing.Size(115, 26)
        Me.cmdEditFolderLevels.TabIndex = 184
        Me.cmdEditFolderLevels.Text = "Set Folder &Levels"
        Me.cmdEditFolderLevels.UseVisualStyleBackColor = True
        '
        'ExportButton
        '
        Me.ExportButton.Enabled = False
        Me.ExportButton.Location = New System.Drawing.Point(421, 274)
        Me.ExportButton.Name = "btnSearchPattern"
        Me.ExportButton.Size = New System.Drawing.Size(123, 26)
        Me.ExportButton.TabIndex = 183
        Me.ExportButton.Text = "Set Search &Pattern"
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'AuditCheckBox
        '
        Me.AuditCheckBox.AutoSize = True
        Me.AuditCheckBox.Location = New System.Drawing.Point(14, 298)
        Me.AuditCheckBox.Name = "chkFiles"
        Me.AuditCheckBox.Size = New System.Drawing.Size(191, 18)
        Me.AuditCheckBox.TabIndex = 178
        Me.AuditCheckBox.Text = "Include &files present inside folders"
        Me.AuditCheckBox.UseVisualStyleBackColor = True
        '
        'ReadOnlyCheckBox
        '
        Me.ReadOnlyCheckBox.AutoSize = True
        Me.ReadOnlyCheckBox.Location = New System.Drawing.Point(14, 274)
        Me.ReadOnlyCheckBox.Name = "chkApplysubdirs"
        Me.ReadOnlyCheckBox.Size = New System.Drawing.Size(125, 18)
        Me.ReadOnlyCheckBox.TabIndex = 177
        Me.ReadOnlyCheckBox.Text = "Apply to &sub-folders"
        Me.ReadOnlyCheckBox.UseVisualStyleBackColor = True
        '
        'DeleteScheduleButton
        '
        Me.DeleteScheduleButton.AutoSize = True
        Me.DeleteScheduleButton.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteScheduleButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DeleteScheduleButton.FlatAppearance.BorderSize = 0
        Me.DeleteScheduleButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.DeleteScheduleButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeleteScheduleButton.Image = CType(resources.GetObject("btnAddfolderinfo.Image"), System.Drawing.Image)
        Me.DeleteScheduleButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DeleteScheduleButton.Location = New System.Drawing.Point(465, 40)
        Me.DeleteScheduleButton.Name = "btnAddfolderinfo"
        Me.DeleteScheduleButton.Size = New System.Drawing.Size(22, 22)
        Me.DeleteScheduleButton.TabIndex = 176
        Me.DeleteScheduleButton.UseVisualStyleBackColor = False
        Me.DeleteScheduleButton.Visible = False
        '
        'SaveScheduleButton
        '
        Me.SaveScheduleButton.AutoSize = True
        Me.SaveScheduleButton.BackColor = System.Drawing.SystemColors.Control
        Me.SaveScheduleButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveScheduleButton.FlatAppearance.BorderSize = 0
        Me.SaveScheduleButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SaveScheduleButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveScheduleButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.SaveScheduleButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SaveScheduleButton.Location = New System.Drawing.Point(646, 110)
        Me.SaveScheduleButton.Name = "btnimportinfo"
        Me.SaveScheduleButton.Size = New System.Drawing.Size(22, 22)
        Me.SaveScheduleButton.TabIndex = 175
        Me.SaveScheduleButton.UseVisualStyleBackColor = False
        Me.SaveScheduleButton.Visible = False
        '
        'SelectFolderButton
        '
        Me.SelectFolderButton.AutoSize = True
        Me.SelectFolderButton.BackColor = System.Drawing.SystemColors.Control
        Me.SelectFolderButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectFolderButton.FlatAppearance.BorderSize = 0
        Me.SelectFolderButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SelectFolderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SelectFolderButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.SelectFolderButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SelectFolderButton.Location = New System.Drawing.Point(437, 40)
        Me.SelectFolderButton.Name = "cmdShareProfileInfo"
        Me.SelectFolderButton.Size = New System.Drawing.Size(22, 22)
        Me.SelectFolderButton.TabIndex = 174
        Me.SelectFolderButton.UseVisualStyleBackColor = False
        Me.SelectFolderButton.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(34, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(114, 13)
        Me.Label2.TabIndex = 173
        Me.Label2.Text = "Scan Profile (Shares) :"
        Me.Label2.Visible = False
        '
        'ScheduleComboBox
        '
        Me.ScheduleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScheduleComboBox.FormattingEnabled = True
        Me.ScheduleComboBox.Location = New System.Drawing.Point(150, 41)
        Me.ScheduleComboBox.Name = "cboSavedShareProfiles"
        Me.ScheduleComboBox.Size = New System.Drawing.Size(281, 22)
        Me.ScheduleComboBox.TabIndex = 2
        Me.ScheduleComboBox.Visible = False
        '
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(577, 154)
        Me.HelpButton.Name = "cmdRemove"
        Me.HelpButton.Size = New System.Drawing.Size(64, 23)
        Me.HelpButton.TabIndex = 6
        Me.HelpButton.Text = "Re&move"
        Me.HelpButton.UseVisualStyleBackColor = True
        Me.HelpButton.Visible = False
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(532, 20)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(133, 23)
        Me.AddServer.TabIndex = 3
        Me.AddServer.Text = "Browse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(577, 110)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 4
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        Me.cmdImportFolderUNCPathFromFile.Visible = False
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
        Me.txtFolderPath.Location = New System.Drawing.Point(14, 20)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(446, 21)
        Me.txtFolderPath.TabIndex = 0
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(466, 20)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 1
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        '
        'lvwFolders
        '
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.HideSelection = False
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(14, 67)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(551, 199)
        Me.lvwFolders.TabIndex = 5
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
        Me.Label1.Location = New System.Drawing.Point(11, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(146, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Shared folder/file UNC Path :"
        '
        'MainLayoutPanel
        '
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 1
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 78)
        Me.MainLayoutPanel.Name = "TableLayoutPanel1"
        Me.MainLayoutPanel.RowCount = 1
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.MainLayoutPanel.TabIndex = 164
        '
        'pnlSelectAccount
        '
        Me.pnlSelectAccount.BackColor = System.Drawing.SystemColors.Control
        Me.pnlSelectAccount.Controls.Add(Me.ScheduleGroupBox)
        Me.pnlSelectAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlSelectAccount.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSelectAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlSelectAccount.Location = New System.Drawing.Point(32, 60)
        Me.pnlSelectAccount.Name = "pnlSelectAccount"
        Me.pnlSelectAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlSelectAccount.Size = New System.Drawing.Size(636, 265)
        Me.pnlSelectAccount.TabIndex = 165
        Me.pnlSelectAccount.Tag = "usersel"
        '
        'ScheduleGroupBox
        '
        Me.ScheduleGroupBox.Controls.Add(Me.TargetGrid)
        Me.ScheduleGroupBox.Controls.Add(Me.LblFolderPath)
        Me.ScheduleGroupBox.Controls.Add(Me.Label4)
        Me.ScheduleGroupBox.Controls.Add(Me.lvwSelectedAccounts)
        Me.ScheduleGroupBox.Controls.Add(Me.AccountInputTextBox)
        Me.ScheduleGroupBox.Controls.Add(Me.BrowseFolderButton)
        Me.ScheduleGroupBox.Controls.Add(Me.ClearAccountsButton)
        Me.ScheduleGroupBox.Controls.Add(Me.ShowPermissionsButton)
        Me.ScheduleGroupBox.Controls.Add(Me.FolderLevelComboBox)
        Me.ScheduleGroupBox.Controls.Add(Me.RefreshButton)
        Me.ScheduleGroupBox.Controls.Add(Me.PreviewButton)
        Me.ScheduleGroupBox.Controls.Add(Me.StatusLabel)
        Me.ScheduleGroupBox.Controls.Add(Me.ScheduleTimeLabel)
        Me.ScheduleGroupBox.Controls.Add(Me.ScheduleLabel)
        Me.ScheduleGroupBox.Controls.Add(Me.ValidateButton)
        Me.ScheduleGroupBox.Location = New System.Drawing.Point(3, -6)
        Me.ScheduleGroupBox.Name = "grpBoxAccountSelection"
        Me.ScheduleGroupBox.Size = New System.Drawing.Size(630, 271)
        Me.ScheduleGroupBox.TabIndex = 0
        Me.ScheduleGroupBox.TabStop = False
        '
        'TargetGrid
        '
        Me.TargetGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TargetGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TargetGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TargetGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.TargetGrid.Location = New System.Drawing.Point(6, 15)
        Me.TargetGrid.Name = "grdSelectedAccounts"
        Me.TargetGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TargetGrid.Size = New System.Drawing.Size(618, 250)
        Me.TargetGrid.TabIndex = 173
        '
        'LblFolderPath
        '
        Me.LblFolderPath.AutoSize = True
        Me.LblFolderPath.Location = New System.Drawing.Point(77, 45)
        Me.LblFolderPath.Name = "lblExampleAccounts"
        Me.LblFolderPath.Size = New System.Drawing.Size(298, 56)
        Me.LblFolderPath.TabIndex = 172
        Me.LblFolderPath.Text = resources.GetString("lblExampleAccounts.Text")
        Me.LblFolderPath.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(3, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        Me.Label4.Visible = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 124)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(524, 143)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwSelectedAccounts.Visible = False
        '
        'AccountInputTextBox
        '
        Me.AccountInputTextBox.Location = New System.Drawing.Point(80, 17)
        Me.AccountInputTextBox.Name = "txtSpecifyAccountName"
        Me.AccountInputTextBox.Size = New System.Drawing.Size(348, 20)
        Me.AccountInputTextBox.TabIndex = 0
        Me.AccountInputTextBox.Visible = False
        '
        'BrowseFolderButton
        '
        Me.BrowseFolderButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.BrowseFolderButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BrowseFolderButton.Location = New System.Drawing.Point(434, 14)
        Me.BrowseFolderButton.Name = "cmdAdUserAccounts"
        Me.BrowseFolderButton.Size = New System.Drawing.Size(55, 23)
        Me.BrowseFolderButton.TabIndex = 1
        Me.BrowseFolderButton.Text = "A&dd"
        Me.BrowseFolderButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BrowseFolderButton.UseVisualStyleBackColor = True
        Me.BrowseFolderButton.Visible = False
        '
        'ClearAccountsButton
        '
        Me.ClearAccountsButton.AutoSize = True
        Me.ClearAccountsButton.BackColor = System.Drawing.SystemColors.Control
        Me.ClearAccountsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearAccountsButton.FlatAppearance.BorderSize = 0
        Me.ClearAccountsButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearAccountsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearAccountsButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.ClearAccountsButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearAccountsButton.Location = New System.Drawing.Point(487, 77)
        Me.ClearAccountsButton.Name = "cmdUserAcctInfo"
        Me.ClearAccountsButton.Size = New System.Drawing.Size(22, 22)
        Me.ClearAccountsButton.TabIndex = 152
        Me.ClearAccountsButton.UseVisualStyleBackColor = False
        Me.ClearAccountsButton.Visible = False
        '
        'ShowPermissionsButton
        '
        Me.ShowPermissionsButton.Location = New System.Drawing.Point(535, 124)
        Me.ShowPermissionsButton.Name = "cmdRemoveAccounts"
        Me.ShowPermissionsButton.Size = New System.Drawing.Size(92, 23)
        Me.ShowPermissionsButton.TabIndex = 4
        Me.ShowPermissionsButton.Text = " Re&move"
        Me.ShowPermissionsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ShowPermissionsButton.UseVisualStyleBackColor = True
        Me.ShowPermissionsButton.Visible = False
        '
        'FolderLevelComboBox
        '
        Me.FolderLevelComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FolderLevelComboBox.FormattingEnabled = True
        Me.FolderLevelComboBox.Location = New System.Drawing.Point(236, 79)
        Me.FolderLevelComboBox.Name = "cboSavedUserProfiiles"
        Me.FolderLevelComboBox.Size = New System.Drawing.Size(214, 22)
        Me.FolderLevelComboBox.TabIndex = 3
        Me.FolderLevelComboBox.Visible = False
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(495, 14)
        Me.RefreshButton.Name = "cmdBrowse"
        Me.RefreshButton.Size = New System.Drawing.Size(129, 22)
        Me.RefreshButton.TabIndex = 2
        Me.RefreshButton.Text = "Browse and Select..."
        Me.RefreshButton.UseVisualStyleBackColor = True
        Me.RefreshButton.Visible = False
        '
        'PreviewButton
        '
        Me.PreviewButton.Location = New System.Drawing.Point(537, 169)
        Me.PreviewButton.Name = "cmdReset"
        Me.PreviewButton.Size = New System.Drawing.Size(92, 23)
        Me.PreviewButton.TabIndex = 5
        Me.PreviewButton.Text = "Re&set"
        Me.PreviewButton.UseVisualStyleBackColor = True
        Me.PreviewButton.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(4, 83)
        Me.StatusLabel.Name = "lblSpecifyAccountName"
        Me.StatusLabel.Size = New System.Drawing.Size(228, 14)
        Me.StatusLabel.TabIndex = 168
        Me.StatusLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.StatusLabel.Visible = False
        '
        'ScheduleTimeLabel
        '
        Me.ScheduleTimeLabel.AutoSize = True
        Me.ScheduleTimeLabel.Location = New System.Drawing.Point(3, 19)
        Me.ScheduleTimeLabel.Name = "Label7"
        Me.ScheduleTimeLabel.Size = New System.Drawing.Size(80, 14)
        Me.ScheduleTimeLabel.TabIndex = 169
        Me.ScheduleTimeLabel.Text = "Account name:"
        Me.ScheduleTimeLabel.Visible = False
        '
        'ScheduleLabel
        '
        Me.ScheduleLabel.AutoSize = True
        Me.ScheduleLabel.Location = New System.Drawing.Point(4, 69)
        Me.ScheduleLabel.Name = "Label5"
        Me.ScheduleLabel.Size = New System.Drawing.Size(154, 14)
        Me.ScheduleLabel.TabIndex = 170
        Me.ScheduleLabel.Text = "Accounts from domain/server:"
        Me.ScheduleLabel.Visible = False
        '
        'ValidateButton
        '
        Me.ValidateButton.AutoSize = True
        Me.ValidateButton.BackColor = System.Drawing.SystemColors.Control
        Me.ValidateButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ValidateButton.FlatAppearance.BorderSize = 0
        Me.ValidateButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ValidateButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ValidateButton.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ValidateButton.Location = New System.Drawing.Point(463, 79)
        Me.ValidateButton.Name = "btnHelp"
        Me.ValidateButton.Size = New System.Drawing.Size(22, 22)
        Me.ValidateButton.TabIndex = 171
        Me.ValidateButton.UseVisualStyleBackColor = False
        Me.ValidateButton.Visible = False
        '
        'ChooseFolderButton
        '
        Me.ChooseFolderButton.Location = New System.Drawing.Point(27, 425)
        Me.ChooseFolderButton.Name = "cmdLoadLocalAccounts"
        Me.ChooseFolderButton.Size = New System.Drawing.Size(10, 10)
        Me.ChooseFolderButton.TabIndex = 163
        Me.ChooseFolderButton.Text = " &Local Accounts..."
        Me.ChooseFolderButton.UseVisualStyleBackColor = True
        Me.ChooseFolderButton.Visible = False
        '
        'ListView3
        '
        Me.ListView3.BackColor = System.Drawing.SystemColors.Window
        Me.ListView3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListView3.LabelEdit = True
        Me.ListView3.Location = New System.Drawing.Point(8, 422)
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(10, 10)
        Me.ListView3.TabIndex = 58
        Me.ListView3.UseCompatibleStateImageBehavior = False
        Me.ListView3.Visible = False
        '
        'RemoveAccountButton
        '
        Me.RemoveAccountButton.Location = New System.Drawing.Point(282, 433)
        Me.RemoveAccountButton.Name = "cmdLoadDomainAccounts"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(10, 10)
        Me.RemoveAccountButton.TabIndex = 153
        Me.RemoveAccountButton.Text = "&Domain Accounts..."
        Me.RemoveAccountButton.UseVisualStyleBackColor = True
        Me.RemoveAccountButton.Visible = False
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.White
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(677, 76)
        Me.LogoPictureBox.TabIndex = 12
        Me.LogoPictureBox.TabStop = False
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.LblPermissionHint)
        Me.OptionsPanel.Controls.Add(Me.LblOwner)
        Me.OptionsPanel.Controls.Add(Me.LblInherit)
        Me.OptionsPanel.Controls.Add(Me.OptInherit)
        Me.OptionsPanel.Controls.Add(Me.SelectAllButton)
        Me.OptionsPanel.Controls.Add(Me.ClearSelectionButton)
        Me.OptionsPanel.Controls.Add(Me.FolderModeRadioButton)
        Me.OptionsPanel.Controls.Add(Me.AccountModeRadioButton)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 85)
        Me.OptionsPanel.Name = "pnlRevokeAccountRules"
        Me.OptionsPanel.Size = New System.Drawing.Size(674, 331)
        Me.OptionsPanel.TabIndex = 83
        '
        'LblPermissionHint
        '
        Me.LblPermissionHint.AutoSize = True
        Me.LblPermissionHint.Location = New System.Drawing.Point(57, 155)
        Me.LblPermissionHint.Name = "lblDescSelectedAccounts"
        Me.LblPermissionHint.Size = New System.Drawing.Size(559, 26)
        Me.LblPermissionHint.TabIndex = 163
        Me.LblPermissionHint.Text = "Note: This option will remove the selected accounts and their permissions.In this option, you can selectively revoke a " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "set of permissions granted to accounts."
        '
        'LblOwner
        '
        Me.LblOwner.AutoSize = True
        Me.LblOwner.Location = New System.Drawing.Point(57, 83)
        Me.LblOwner.Name = "lblDescAllAccounts"
        Me.LblOwner.Size = New System.Drawing.Size(583, 26)
        Me.LblOwner.TabIndex = 162
        Me.LblOwner.Text = resources.GetString("lblDescAllAccounts.Text")
        '
        'LblInherit
        '
        Me.LblInherit.AutoSize = True
        Me.LblInherit.Location = New System.Drawing.Point(58, 224)
        Me.LblInherit.Name = "lblDescReplacePermissions"
        Me.LblInherit.Size = New System.Drawing.Size(576, 26)
        Me.LblInherit.TabIndex = 161
        Me.LblInherit.Text = resources.GetString("lblDescReplacePermissions.Text")
        '
        'OptInherit
        '
        Me.OptInherit.AutoSize = True
        Me.OptInherit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptInherit.Location = New System.Drawing.Point(37, 203)
        Me.OptInherit.Name = "rdobtnResetPermissions"
        Me.OptInherit.Size = New System.Drawing.Size(489, 19)
        Me.OptInherit.TabIndex = 160
        Me.OptInherit.TabStop = True
        Me.OptInherit.Text = "Revoke all existing permissions for accounts and &replace them with new permissio" & _ 
    "ns."
        Me.OptInherit.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.AutoSize = True
        Me.SelectAllButton.BackColor = System.Drawing.SystemColors.Control
        Me.SelectAllButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectAllButton.FlatAppearance.BorderSize = 0
        Me.SelectAllButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SelectAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SelectAllButton.Image = CType(resources.GetObject("cmdRevokeselected.Image"), System.Drawing.Image)
        Me.SelectAllButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SelectAllButton.Location = New System.Drawing.Point(595, 132)
        Me.SelectAllButton.Name = "cmdRevokeselected"
        Me.SelectAllButton.Size = New System.Drawing.Size(22, 22)
        Me.SelectAllButton.TabIndex = 155
        Me.SelectAllButton.UseVisualStyleBackColor = False
        Me.SelectAllButton.Visible = False
        '
        'ClearSelectionButton
        '
        Me.ClearSelectionButton.AutoSize = True
        Me.ClearSelectionButton.BackColor = System.Drawing.SystemColors.Control
        Me.ClearSelectionButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearSelectionButton.FlatAppearance.BorderSize = 0
        Me.ClearSelectionButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearSelectionButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearSelectionButton.Image = CType(resources.GetObject("cmdRevokeall.Image"), System.Drawing.Image)
        Me.ClearSelectionButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearSelectionButton.Location = New System.Drawing.Point(565, 63)
        Me.ClearSelectionButton.Name = "cmdRevokeall"
        Me.ClearSelectionButton.Size = New System.Drawing.Size(22, 22)
        Me.ClearSelectionButton.TabIndex = 154
        Me.ClearSelectionButton.UseVisualStyleBackColor = False
        Me.ClearSelectionButton.Visible = False
        '
        'FolderModeRadioButton
        '
        Me.FolderModeRadioButton.AutoSize = True
        Me.FolderModeRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FolderModeRadioButton.Location = New System.Drawing.Point(37, 63)
        Me.FolderModeRadioButton.Name = "rdobtnResetFolder"
        Me.FolderModeRadioButton.Size = New System.Drawing.Size(522, 19)
        Me.FolderModeRadioButton.TabIndex = 83
        Me.FolderModeRadioButton.TabStop = True
        Me.FolderModeRadioButton.Text = "Revoke all &existing accounts and their permissions from the selected shared fold" & _ 
    "er(s)/file(s)."
        Me.FolderModeRadioButton.UseVisualStyleBackColor = True
        '
        'AccountModeRadioButton
        '
        Me.AccountModeRadioButton.AutoSize = True
        Me.AccountModeRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountModeRadioButton.Location = New System.Drawing.Point(37, 135)
        Me.AccountModeRadioButton.Name = "rdobtnResetaccount"
        Me.AccountModeRadioButton.Size = New System.Drawing.Size(552, 19)
        Me.AccountModeRadioButton.TabIndex = 82
        Me.AccountModeRadioButton.TabStop = True
        Me.AccountModeRadioButton.Text = "Revoke a &selected set of accounts and their permissions from the selected shared" & _ 
    " folder(s)/file(s)."
        Me.AccountModeRadioButton.UseVisualStyleBackColor = True
        '
        'FolderDetailsPanel
        '
        Me.FolderDetailsPanel.Controls.Add(Me.NoteLabel)
        Me.FolderDetailsPanel.Controls.Add(Me.NotesRichTextBox)
        Me.FolderDetailsPanel.Location = New System.Drawing.Point(0, 86)
        Me.FolderDetailsPanel.Name = "PnlshowReport"
        Me.FolderDetailsPanel.Size = New System.Drawing.Size(674, 331)
        Me.FolderDetailsPanel.TabIndex = 166
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoteLabel.Location = New System.Drawing.Point(6, 11)
        Me.NoteLabel.Name = "Label3"
        Me.NoteLabel.Size = New System.Drawing.Size(118, 13)
        Me.NoteLabel.TabIndex = 165
        Me.NoteLabel.Text = "Selection Summary:"
        '
        'NotesRichTextBox
        '
        Me.NotesRichTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.NotesRichTextBox.Location = New System.Drawing.Point(9, 28)
        Me.NotesRichTextBox.Name = "SummaryRichTextBox"
        Me.NotesRichTextBox.ReadOnly = True
        Me.NotesRichTextBox.Size = New System.Drawing.Size(660, 293)
        Me.NotesRichTextBox.TabIndex = 164
        Me.NotesRichTextBox.Text = ""
        '
        'AddAccountButton
        '
        Me.AddAccountButton.AutoSize = True
        Me.AddAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddAccountButton.FlatAppearance.BorderSize = 0
        Me.AddAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdviewselectedpermissions.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddAccountButton.Location = New System.Drawing.Point(395, 427)
        Me.AddAccountButton.Name = "cmdviewselectedpermissions"
        Me.AddAccountButton.Size = New System.Drawing.Size(22, 23)
        Me.AddAccountButton.TabIndex = 170
        Me.AddAccountButton.UseVisualStyleBackColor = False
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(250, 427)
        Me.TestButton.Name = "btnviewpermission"
        Me.TestButton.Size = New System.Drawing.Size(140, 23)
        Me.TestButton.TabIndex = 163
        Me.TestButton.Text = "&Export Current Permissions"
        Me.TestButton.UseVisualStyleBackColor = True
        '
        'FolderTreeView
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(291, 80)
        Me.FolderTreeView.Name = "trvPermissions"
        TreeNode1.Name = "Node0"
        TreeNode1.Tag = "F1"
        TreeNode1.Text = "Full Control"
        TreeNode2.Name = "Node2"
        TreeNode2.Tag = "b2"
        TreeNode2.Text = "Modify"
        TreeNode3.Name = "Node3"
        TreeNode3.Tag = "b3"
        TreeNode3.Text = "Read and Execute (List folder contents)"
        TreeNode4.Name = "Node7"
        TreeNode4.Tag = "b6"
        TreeNode4.Text = "Read"
        TreeNode5.Name = "Node8"
        TreeNode5.Tag = "b7"
        TreeNode5.Text = "Write"
        TreeNode6.Name = "Node11"
        TreeNode6.Tag = "a2"
        TreeNode6.Text = "Traverse Folder/Execute File"
        TreeNode7.Name = "Node12"
        TreeNode7.Tag = "a3"
        TreeNode7.Text = "List Folder/Read Data"
        TreeNode8.Name = "Node13"
        TreeNode8.Tag = "a4"
        TreeNode8.Text = "Read Attributes"
        TreeNode9.Name = "Node14"
        TreeNode9.Tag = "a5"
        TreeNode9.Text = "Read Extended Attributes"
        TreeNode10.Name = "Node15"
        TreeNode10.Tag = "a6"
        TreeNode10.Text = "Create Files/Write Data"
        TreeNode11.Name = "Node16"
        TreeNode11.Tag = "a7"
        TreeNode11.Text = "Create Folders/Append Data"
        TreeNode12.Name = "Node17"
        TreeNode12.Tag = "a8"
        TreeNode12.Text = "Write Attributes"
        TreeNode13.Name = "Node18"
        TreeNode13.Tag = "a9"
        TreeNode13.Text = "Write Extended Attributes"
        TreeNode14.Name = "Node19"
        TreeNode14.Tag = "a10"
        TreeNode14.Text = "Delete Subfolders and Files"
        TreeNode15.Name = "Node20"
        TreeNode15.Tag = "a11"
        TreeNode15.Text = "Delete"
        TreeNode16.Name = "Node21"
        TreeNode16.Tag = "a12"
        TreeNode16.Text = "Read Permissions"
        TreeNode17.Name = "Node22"
        TreeNode17.Tag = "a13"
        TreeNode17.Text = "Change Permissions"
        TreeNode18.Name = "Node23"
        TreeNode18.Tag = "a14"
        TreeNode18.Text = "Take Ownership"
        TreeNode19.Name = "AdvPermNode"
        TreeNode19.Tag = "RootNode2"
        TreeNode19.Text = "Advanced Permissions"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode19})
        Me.FolderTreeView.Size = New System.Drawing.Size(10, 10)
        Me.FolderTreeView.TabIndex = 15
        '
        'SchedulePeriodGroupBox
        '
        Me.SchedulePeriodGroupBox.Controls.Add(Me.IncludeSubfoldersCheckBox)
        Me.SchedulePeriodGroupBox.Controls.Add(Me.AllowInheritCheckBox)
        Me.SchedulePeriodGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SchedulePeriodGroupBox.Location = New System.Drawing.Point(3, 201)
        Me.SchedulePeriodGroupBox.Name = "grpACEtype"
        Me.SchedulePeriodGroupBox.Size = New System.Drawing.Size(625, 44)
        Me.SchedulePeriodGroupBox.TabIndex = 14
        Me.SchedulePeriodGroupBox.TabStop = False
        Me.SchedulePeriodGroupBox.Text = "Access Control Type:"
        '
        'IncludeSubfoldersCheckBox
        '
        Me.IncludeSubfoldersCheckBox.AutoSize = True
        Me.IncludeSubfoldersCheckBox.Location = New System.Drawing.Point(17, 21)
        Me.IncludeSubfoldersCheckBox.Name = "chkAllow"
        Me.IncludeSubfoldersCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.IncludeSubfoldersCheckBox.TabIndex = 4
        Me.IncludeSubfoldersCheckBox.Text = "&Allow"
        Me.IncludeSubfoldersCheckBox.UseVisualStyleBackColor = True
        '
        'AllowInheritCheckBox
        '
        Me.AllowInheritCheckBox.AutoSize = True
        Me.AllowInheritCheckBox.Location = New System.Drawing.Point(101, 21)
        Me.AllowInheritCheckBox.Name = "chkDeny"
        Me.AllowInheritCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.AllowInheritCheckBox.TabIndex = 5
        Me.AllowInheritCheckBox.Text = "&Deny"
        Me.AllowInheritCheckBox.UseVisualStyleBackColor = True
        '
        'AccountListPanel
        '
        Me.AccountListPanel.Controls.Add(Me.MonthlyRadioButton)
        Me.AccountListPanel.Controls.Add(Me.WeeklyRadioButton)
        Me.AccountListPanel.Controls.Add(Me.DailyOptionsPanel)
        Me.AccountListPanel.Location = New System.Drawing.Point(0, 86)
        Me.AccountListPanel.Name = "pnlPermissions"
        Me.AccountListPanel.Size = New System.Drawing.Size(674, 331)
        Me.AccountListPanel.TabIndex = 164
        Me.AccountListPanel.Tag = "permissions"
        '
        'MonthlyRadioButton
        '
        Me.MonthlyRadioButton.AutoSize = True
        Me.MonthlyRadioButton.Location = New System.Drawing.Point(8, 27)
        Me.MonthlyRadioButton.Name = "rdobtnSelectedPermission"
        Me.MonthlyRadioButton.Size = New System.Drawing.Size(124, 17)
        Me.MonthlyRadioButton.TabIndex = 138
        Me.MonthlyRadioButton.TabStop = True
        Me.MonthlyRadioButton.Text = "&Selected permissions"
        Me.MonthlyRadioButton.UseVisualStyleBackColor = True
        '
        'WeeklyRadioButton
        '
        Me.WeeklyRadioButton.AutoSize = True
        Me.WeeklyRadioButton.Location = New System.Drawing.Point(8, 5)
        Me.WeeklyRadioButton.Name = "rdobtnAllpermission"
        Me.WeeklyRadioButton.Size = New System.Drawing.Size(131, 17)
        Me.WeeklyRadioButton.TabIndex = 137
        Me.WeeklyRadioButton.TabStop = True
        Me.WeeklyRadioButton.Text = "&All existing permissions"
        Me.WeeklyRadioButton.UseVisualStyleBackColor = True
        '
        'DailyOptionsPanel
        '
        Me.DailyOptionsPanel.Controls.Add(Me.CheckableFolderTree)
        Me.DailyOptionsPanel.Controls.Add(Me.InheritPermissionsCheckBox)
        Me.DailyOptionsPanel.Controls.Add(Me.FolderTreeView)
        Me.DailyOptionsPanel.Controls.Add(Me.SchedulePeriodGroupBox)
        Me.DailyOptionsPanel.Location = New System.Drawing.Point(31, 50)
        Me.DailyOptionsPanel.Name = "pnlpermissionselection"
        Me.DailyOptionsPanel.Size = New System.Drawing.Size(637, 277)
        Me.DailyOptionsPanel.TabIndex = 138
        '
        'CheckableFolderTree
        '
        Me.CheckableFolderTree.CheckBoxes = True
        Me.CheckableFolderTree.Dock = System.Windows.Forms.DockStyle.Top
        Me.CheckableFolderTree.Location = New System.Drawing.Point(0, 0)
        Me.CheckableFolderTree.Name = "trvchkPermissions"
        TreeNode20.Name = "Node0"
        TreeNode20.Text = "Full Control"
        TreeNode21.Name = "Node1"
        TreeNode21.Text = "Modify"
        TreeNode22.Name = "Node2"
        TreeNode22.Text = "Read and Execute (List folder contents)"
        TreeNode23.Name = "Node3"
        TreeNode23.Text = "Read"
        TreeNode24.Name = "Node4"
        TreeNode24.Text = "Write"
        TreeNode25.Name = "Node6"
        TreeNode25.Text = "Traverse Folder/Execute File"
        TreeNode26.Name = "Node9"
        TreeNode26.Text = "List Folder/Read Data"
        TreeNode27.Name = "Node10"
        TreeNode27.Text = "Read Attributes"
        TreeNode28.Name = "Node11"
        TreeNode28.Text = "Read Extended Attributes"
        TreeNode29.Name = "Node12"
        TreeNode29.Text = "Create Files/Write Data"
        TreeNode30.Name = "Node13"
        TreeNode30.Text = "Create Folders/Append Data"
        TreeNode31.Name = "Node14"
        TreeNode31.Text = "Write Attributes"
        TreeNode32.Name = "Node15"
        TreeNode32.Text = "Write Extended Attributes"
        TreeNode33.Name = "Node16"
        TreeNode33.Text = "Delete Subfolders and Files"
        TreeNode34.Name = "Node17"
        TreeNode34.Text = "Delete"
        TreeNode35.Name = "Node18"
        TreeNode35.Text = "Read Permissions"
        TreeNode36.Name = "Node19"
        TreeNode36.Text = "Change Permissions"
        TreeNode37.Name = "Node20"
        TreeNode37.Text = "Take Ownership"
        TreeNode38.Name = "Node5"
        TreeNode38.Text = "Advanced Permissions"
        Me.CheckableFolderTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode38})
        Me.CheckableFolderTree.Size = New System.Drawing.Size(637, 192)
        Me.CheckableFolderTree.TabIndex = 136
        '
        'InheritPermissionsCheckBox
        '
        Me.InheritPermissionsCheckBox.AutoSize = True
        Me.InheritPermissionsCheckBox.Location = New System.Drawing.Point(6, 254)
        Me.InheritPermissionsCheckBox.Name = "chkExactPerms"
        Me.InheritPermissionsCheckBox.Size = New System.Drawing.Size(423, 17)
        Me.InheritPermissionsCheckBox.TabIndex = 135
        Me.InheritPermissionsCheckBox.Text = "&Revoke only if there is an exact match (objects that have exactly these permissi" & _ 
    "ons)."
        Me.InheritPermissionsCheckBox.UseVisualStyleBackColor = True
        '
        'WeeklyOptionsPanel
        '
        Me.WeeklyOptionsPanel.Controls.Add(Me.ImportButton)
        Me.WeeklyOptionsPanel.Controls.Add(Me.ScheduleRadioButton)
        Me.WeeklyOptionsPanel.Controls.Add(Me.DailyRadioButton)
        Me.WeeklyOptionsPanel.Controls.Add(Me.OnceRadioButton)
        Me.WeeklyOptionsPanel.Controls.Add(Me.pnlSelectAccount)
        Me.WeeklyOptionsPanel.Location = New System.Drawing.Point(0, 85)
        Me.WeeklyOptionsPanel.Name = "pnlAccountsSelection"
        Me.WeeklyOptionsPanel.Size = New System.Drawing.Size(674, 331)
        Me.WeeklyOptionsPanel.TabIndex = 84
        '
        'ImportButton
        '
        Me.ImportButton.Enabled = False
        Me.ImportButton.Location = New System.Drawing.Point(236, 30)
        Me.ImportButton.Name = "btnSelect"
        Me.ImportButton.Size = New System.Drawing.Size(75, 23)
        Me.ImportButton.TabIndex = 171
        Me.ImportButton.Text = "S&elect..."
        Me.ImportButton.UseVisualStyleBackColor = True
        '
        'ScheduleRadioButton
        '
        Me.ScheduleRadioButton.AutoSize = True
        Me.ScheduleRadioButton.Location = New System.Drawing.Point(132, 34)
        Me.ScheduleRadioButton.Name = "rdoOrphanedSIDs"
        Me.ScheduleRadioButton.Size = New System.Drawing.Size(98, 17)
        Me.ScheduleRadioButton.TabIndex = 170
        Me.ScheduleRadioButton.TabStop = True
        Me.ScheduleRadioButton.Text = "&Orphaned SIDs"
        Me.ScheduleRadioButton.UseVisualStyleBackColor = True
        '
        'DailyRadioButton
        '
        Me.DailyRadioButton.AutoSize = True
        Me.DailyRadioButton.Location = New System.Drawing.Point(12, 34)
        Me.DailyRadioButton.Name = "rdobtnRemoveselectedAccounts"
        Me.DailyRadioButton.Size = New System.Drawing.Size(114, 17)
        Me.DailyRadioButton.TabIndex = 167
        Me.DailyRadioButton.TabStop = True
        Me.DailyRadioButton.Text = "&Selected accounts"
        Me.DailyRadioButton.UseVisualStyleBackColor = True
        '
        'OnceRadioButton
        '
        Me.OnceRadioButton.AutoSize = True
        Me.OnceRadioButton.Location = New System.Drawing.Point(12, 9)
        Me.OnceRadioButton.Name = "rdobtnRemoveallAccounts"
        Me.OnceRadioButton.Size = New System.Drawing.Size(333, 17)
        Me.OnceRadioButton.TabIndex = 166
        Me.OnceRadioButton.TabStop = True
        Me.OnceRadioButton.Text = "&All existing accounts that have been assigned explicit permissions"
        Me.OnceRadioButton.UseVisualStyleBackColor = True
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Controls.Add(Me.CmdRun)
        Me.SummaryPanel.Controls.Add(Me.RunNowButton)
        Me.SummaryPanel.Controls.Add(Me.ResetButton)
        Me.SummaryPanel.Controls.Add(Me.ReportGroupBox)
        Me.SummaryPanel.Controls.Add(Me.OptPrimary)
        Me.SummaryPanel.Controls.Add(Me.OptSecondary)
        Me.SummaryPanel.Location = New System.Drawing.Point(0, 86)
        Me.SummaryPanel.Name = "pnlReportName"
        Me.SummaryPanel.Size = New System.Drawing.Size(674, 331)
        Me.SummaryPanel.TabIndex = 171
        '
        'CmdRun
        '
        Me.CmdRun.Location = New System.Drawing.Point(126, 18)
        Me.CmdRun.Name = "btnSavetemplate"
        Me.CmdRun.Size = New System.Drawing.Size(116, 23)
        Me.CmdRun.TabIndex = 179
        Me.CmdRun.Text = "&Save As Template..."
        Me.CmdRun.UseVisualStyleBackColor = True
        '
        'RunNowButton
        '
        Me.RunNowButton.AutoSize = True
        Me.RunNowButton.BackColor = System.Drawing.SystemColors.Control
        Me.RunNowButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RunNowButton.FlatAppearance.BorderSize = 0
        Me.RunNowButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RunNowButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RunNowButton.Image = CType(resources.GetObject("btnScheduleInfo.Image"), System.Drawing.Image)
        Me.RunNowButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RunNowButton.Location = New System.Drawing.Point(88, 47)
        Me.RunNowButton.Name = "btnScheduleInfo"
        Me.RunNowButton.Size = New System.Drawing.Size(22, 22)
        Me.RunNowButton.TabIndex = 175
        Me.RunNowButton.UseVisualStyleBackColor = False
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.FlatAppearance.BorderSize = 0
        Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Image = CType(resources.GetObject("btnRunnowInfo.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton.Location = New System.Drawing.Point(88, 18)
        Me.ResetButton.Name = "btnRunnowInfo"
        Me.ResetButton.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton.TabIndex = 174
        Me.ResetButton.UseVisualStyleBackColor = False
        '
        'ReportGroupBox
        '
        Me.ReportGroupBox.Controls.Add(Me.FrmScheduleInfo3)
        Me.ReportGroupBox.Controls.Add(Me.FrmScheduleInfo0)
        Me.ReportGroupBox.Controls.Add(Me.FrmScheduleInfo1)
        Me.ReportGroupBox.Controls.Add(Me.FrmScheduleInfo4)
        Me.ReportGroupBox.Controls.Add(Me.FrmScheduleInfo2)
        Me.ReportGroupBox.Controls.Add(Me.Frame10)
        Me.ReportGroupBox.Controls.Add(Me.TxtTaskName)
        Me.ReportGroupBox.Controls.Add(Me.Label14)
        Me.ReportGroupBox.Controls.Add(Me.dtpStartTime)
        Me.ReportGroupBox.Controls.Add(Me.cmdAdvanced)
        Me.ReportGroupBox.Controls.Add(Me.cmdSetpassword)
        Me.ReportGroupBox.Controls.Add(Me.txtRunas)
        Me.ReportGroupBox.Controls.Add(Me.cboScheduleTask)
        Me.ReportGroupBox.Controls.Add(Me.lblStartTime)
        Me.ReportGroupBox.Controls.Add(Me.Label12)
        Me.ReportGroupBox.Controls.Add(Me.lblScheduledTask)
        Me.ReportGroupBox.Location = New System.Drawing.Point(35, 79)
        Me.ReportGroupBox.Name = "grpSchedulelater"
        Me.ReportGroupBox.Size = New System.Drawing.Size(637, 216)
        Me.ReportGroupBox.TabIndex = 10
        Me.ReportGroupBox.TabStop = False
        '
        'FrmScheduleInfo3
        '
        Me.FrmScheduleInfo3.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo3.Controls.Add(Me.DtpOnce)
        Me.FrmScheduleInfo3.Controls.Add(Me.Label15)
        Me.FrmScheduleInfo3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo3.Location = New System.Drawing.Point(30, 112)
        Me.FrmScheduleInfo3.Name = "FrmScheduleInfo3"
        Me.FrmScheduleInfo3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo3.Size = New System.Drawing.Size(389, 97)
        Me.FrmScheduleInfo3.TabIndex = 120
        Me.FrmScheduleInfo3.TabStop = False
        Me.FrmScheduleInfo3.Visible = False
        '
        'DtpOnce
        '
        Me.DtpOnce.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpOnce.Location = New System.Drawing.Point(78, 23)
        Me.DtpOnce.Name = "DtpOnce"
        Me.DtpOnce.Size = New System.Drawing.Size(198, 21)
        Me.DtpOnce.TabIndex = 108
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(18, 26)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(45, 13)
        Me.Label15.TabIndex = 107
        Me.Label15.Text = "&Run on:"
        '
        'FrmScheduleInfo0
        '
        Me.FrmScheduleInfo0.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo0.Controls.Add(Me.UDDay)
        Me.FrmScheduleInfo0.Controls.Add(Me.lblEvery)
        Me.FrmScheduleInfo0.Controls.Add(Me.lblDays)
        Me.FrmScheduleInfo0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo0.Location = New System.Drawing.Point(30, 112)
        Me.FrmScheduleInfo0.Name = "FrmScheduleInfo0"
        Me.FrmScheduleInfo0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo0.Size = New System.Drawing.Size(389, 97)
        Me.FrmScheduleInfo0.TabIndex = 131
        Me.FrmScheduleInfo0.TabStop = False
        Me.FrmScheduleInfo0.Text = "Schedule Task Daily"
        '
        'UDDay
        '
        Me.UDDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDDay.Location = New System.Drawing.Point(50, 28)
        Me.UDDay.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.UDDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDDay.Name = "UDDay"
        Me.UDDay.Size = New System.Drawing.Size(64, 21)
        Me.UDDay.TabIndex = 107
        Me.UDDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblEvery
        '
        Me.lblEvery.AutoSize = True
        Me.lblEvery.BackColor = System.Drawing.Color.Transparent
        Me.lblEvery.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEvery.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvery.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEvery.Location = New System.Drawing.Point(16, 30)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEvery.Size = New System.Drawing.Size(35, 13)
        Me.lblEvery.TabIndex = 106
        Me.lblEvery.Text = "&Every"
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.BackColor = System.Drawing.Color.Transparent
        Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDays.Location = New System.Drawing.Point(120, 30)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDays.Size = New System.Drawing.Size(38, 13)
        Me.lblDays.TabIndex = 105
        Me.lblDays.Text = "day(s)"
        '
        'FrmScheduleInfo1
        '
        Me.FrmScheduleInfo1.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo1.Controls.Add(Me.UDWeek)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday1)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday2)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday3)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday4)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday5)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday6)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday0)
        Me.FrmScheduleInfo1.Controls.Add(Me.Label20)
        Me.FrmScheduleInfo1.Controls.Add(Me.Label21)
        Me.FrmScheduleInfo1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo1.Location = New System.Drawing.Point(30, 112)
        Me.FrmScheduleInfo1.Name = "FrmScheduleInfo1"
        Me.FrmScheduleInfo1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo1.Size = New System.Drawing.Size(389, 97)
        Me.FrmScheduleInfo1.TabIndex = 130
        Me.FrmScheduleInfo1.TabStop = False
        Me.FrmScheduleInfo1.Text = "Schedule Task Weekly"
        Me.FrmScheduleInfo1.Visible = False
        '
        'UDWeek
        '
        Me.UDWeek.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDWeek.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDWeek.Location = New System.Drawing.Point(50, 16)
        Me.UDWeek.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.UDWeek.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDWeek.Name = "UDWeek"
        Me.UDWeek.Size = New System.Drawing.Size(64, 21)
        Me.UDWeek.TabIndex = 103
        Me.UDWeek.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkday1
        '
        Me.chkday1.BackColor = System.Drawing.SystemColors.Control
        Me.chkday1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday1.Location = New System.Drawing.Point(200, 27)
        Me.chkday1.Name = "chkday1"
        Me.chkday1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday1.Size = New System.Drawing.Size(51, 17)
        Me.chkday1.TabIndex = 39
        Me.chkday1.Text = "Tue"
        Me.chkday1.UseVisualStyleBackColor = False
        '
        'chkday2
        '
        Me.chkday2.BackColor = System.Drawing.SystemColors.Control
        Me.chkday2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday2.Location = New System.Drawing.Point(200, 44)
        Me.chkday2.Name = "chkday2"
        Me.chkday2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday2.Size = New System.Drawing.Size(51, 17)
        Me.chkday2.TabIndex = 40
        Me.chkday2.Text = "Wed"
        Me.chkday2.UseVisualStyleBackColor = False
        '
        'chkday3
        '
        Me.chkday3.BackColor = System.Drawing.SystemColors.Control
        Me.chkday3.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday3.Location = New System.Drawing.Point(200, 61)
        Me.chkday3.Name = "chkday3"
        Me.chkday3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday3.Size = New System.Drawing.Size(51, 17)
        Me.chkday3.TabIndex = 41
        Me.chkday3.Text = "Thu"
        Me.chkday3.UseVisualStyleBackColor = False
        '
        'chkday4
        '
        Me.chkday4.BackColor = System.Drawing.SystemColors.Control
        Me.chkday4.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday4.Location = New System.Drawing.Point(200, 78)
        Me.chkday4.Name = "chkday4"
        Me.chkday4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday4.Size = New System.Drawing.Size(51, 17)
        Me.chkday4.TabIndex = 42
        Me.chkday4.Text = "Fri"
        Me.chkday4.UseVisualStyleBackColor = False
        '
        'chkday5
        '
        Me.chkday5.BackColor = System.Drawing.SystemColors.Control
        Me.chkday5.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday5.Location = New System.Drawing.Point(258, 10)
        Me.chkday5.Name = "chkday5"
        Me.chkday5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday5.Size = New System.Drawing.Size(49, 17)
        Me.chkday5.TabIndex = 43
        Me.chkday5.Text = "Sat"
        Me.chkday5.UseVisualStyleBackColor = False
        '
        'chkday6
        '
        Me.chkday6.BackColor = System.Drawing.SystemColors.Control
        Me.chkday6.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday6.Location = New System.Drawing.Point(258, 27)
        Me.chkday6.Name = "chkday6"
        Me.chkday6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday6.Size = New System.Drawing.Size(49, 17)
        Me.chkday6.TabIndex = 44
        Me.chkday6.Text = "Sun"
        Me.chkday6.UseVisualStyleBackColor = False
        '
        'chkday0
        '
        Me.chkday0.BackColor = System.Drawing.SystemColors.Control
        Me.chkday0.Checked = True
        Me.chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkday0.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday0.Location = New System.Drawing.Point(200, 10)
        Me.chkday0.Name = "chkday0"
        Me.chkday0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday0.Size = New System.Drawing.Size(51, 17)
        Me.chkday0.TabIndex = 38
        Me.chkday0.Text = "Mon"
        Me.chkday0.UseVisualStyleBackColor = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(118, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(67, 13)
        Me.Label20.TabIndex = 104
        Me.Label20.Text = "week(s) on: "
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(14, 18)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(35, 13)
        Me.Label21.TabIndex = 102
        Me.Label21.Text = "&Every"
        '
        'FrmScheduleInfo4
        '
        Me.FrmScheduleInfo4.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo4.Controls.Add(Me.UDMin)
        Me.FrmScheduleInfo4.Controls.Add(Me.Label16)
        Me.FrmScheduleInfo4.Controls.Add(Me.Label19)
        Me.FrmScheduleInfo4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo4.Location = New System.Drawing.Point(30, 112)
        Me.FrmScheduleInfo4.Name = "FrmScheduleInfo4"
        Me.FrmScheduleInfo4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo4.Size = New System.Drawing.Size(389, 97)
        Me.FrmScheduleInfo4.TabIndex = 129
        Me.FrmScheduleInfo4.TabStop = False
        Me.FrmScheduleInfo4.Text = "Schedule Task When Idle"
        Me.FrmScheduleInfo4.Visible = False
        '
        'UDMin
        '
        Me.UDMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDMin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDMin.Location = New System.Drawing.Point(206, 25)
        Me.UDMin.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.UDMin.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UDMin.Name = "UDMin"
        Me.UDMin.Size = New System.Drawing.Size(45, 21)
        Me.UDMin.TabIndex = 101
        Me.UDMin.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(16, 26)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(189, 13)
        Me.Label16.TabIndex = 100
        Me.Label16.Text = "&When the computer has been idle for:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(255, 28)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(52, 13)
        Me.Label19.TabIndex = 99
        Me.Label19.Text = "minute(s)"
        '
        'FrmScheduleInfo2
        '
        Me.FrmScheduleInfo2.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo2.Controls.Add(Me.UDMonthDay)
        Me.FrmScheduleInfo2.Controls.Add(Me.cmdMonths)
        Me.FrmScheduleInfo2.Controls.Add(Me.OptDay)
        Me.FrmScheduleInfo2.Controls.Add(Me.OptThe)
        Me.FrmScheduleInfo2.Controls.Add(Me.cboWeek)
        Me.FrmScheduleInfo2.Controls.Add(Me.cboday)
        Me.FrmScheduleInfo2.Controls.Add(Me.Label17)
        Me.FrmScheduleInfo2.Controls.Add(Me.Label18)
        Me.FrmScheduleInfo2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo2.Location = New System.Drawing.Point(30, 112)
        Me.FrmScheduleInfo2.Name = "FrmScheduleInfo2"
        Me.FrmScheduleInfo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo2.Size = New System.Drawing.Size(389, 97)
        Me.FrmScheduleInfo2.TabIndex = 128
        Me.FrmScheduleInfo2.TabStop = False
        Me.FrmScheduleInfo2.Text = "Schedule Task Monthly"
        Me.FrmScheduleInfo2.Visible = False
        '
        'UDMonthDay
        '
        Me.UDMonthDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDMonthDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDMonthDay.Location = New System.Drawing.Point(61, 20)
        Me.UDMonthDay.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.UDMonthDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDMonthDay.Name = "UDMonthDay"
        Me.UDMonthDay.Size = New System.Drawing.Size(43, 21)
        Me.UDMonthDay.TabIndex = 96
        Me.UDMonthDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cmdMonths
        '
        Me.cmdMonths.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMonths.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMonths.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMonths.Location = New System.Drawing.Point(10, 68)
        Me.cmdMonths.Name = "cmdMonths"
        Me.cmdMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMonths.Size = New System.Drawing.Size(89, 23)
        Me.cmdMonths.TabIndex = 51
        Me.cmdMonths.Text = "Select &Months"
        Me.cmdMonths.UseVisualStyleBackColor = False
        '
        'OptDay
        '
        Me.OptDay.BackColor = System.Drawing.SystemColors.Control
        Me.OptDay.Checked = True
        Me.OptDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptDay.Location = New System.Drawing.Point(12, 18)
        Me.OptDay.Name = "OptDay"
        Me.OptDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptDay.Size = New System.Drawing.Size(45, 19)
        Me.OptDay.TabIndex = 95
        Me.OptDay.TabStop = True
        Me.OptDay.Text = "Da&y"
        Me.OptDay.UseVisualStyleBackColor = False
        '
        'OptThe
        '
        Me.OptThe.BackColor = System.Drawing.SystemColors.Control
        Me.OptThe.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptThe.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptThe.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptThe.Location = New System.Drawing.Point(12, 44)
        Me.OptThe.Name = "OptThe"
        Me.OptThe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptThe.Size = New System.Drawing.Size(45, 19)
        Me.OptThe.TabIndex = 92
        Me.OptThe.TabStop = True
        Me.OptThe.Text = "Th&e"
        Me.OptThe.UseVisualStyleBackColor = False
        '
        'cboWeek
        '
        Me.cboWeek.BackColor = System.Drawing.SystemColors.Window
        Me.cboWeek.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboWeek.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeek.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboWeek.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboWeek.Items.AddRange(New Object() {"First", "Second", "Third", "Fourth", "last"})
        Me.cboWeek.Location = New System.Drawing.Point(62, 44)
        Me.cboWeek.Name = "cboWeek"
        Me.cboWeek.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboWeek.Size = New System.Drawing.Size(77, 21)
        Me.cboWeek.TabIndex = 93
        '
        'cboday
        '
        Me.cboday.BackColor = System.Drawing.SystemColors.Window
        Me.cboday.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboday.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboday.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboday.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboday.Items.AddRange(New Object() {"Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"})
        Me.cboday.Location = New System.Drawing.Point(146, 44)
        Me.cboday.Name = "cboday"
        Me.cboday.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboday.Size = New System.Drawing.Size(105, 21)
        Me.cboday.TabIndex = 50
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(254, 46)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(82, 13)
        Me.Label17.TabIndex = 97
        Me.Label17.Text = "of the month(s)"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(110, 22)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(82, 13)
        Me.Label18.TabIndex = 96
        Me.Label18.Text = "of the month(s)"
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(3, 38)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(640, 2)
        Me.Frame10.TabIndex = 127
        Me.Frame10.TabStop = False
        '
        'TxtTaskName
        '
        Me.TxtTaskName.AcceptsReturn = True
        Me.TxtTaskName.BackColor = System.Drawing.SystemColors.Window
        Me.TxtTaskName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtTaskName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTaskName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtTaskName.Location = New System.Drawing.Point(112, 13)
        Me.TxtTaskName.MaxLength = 30
        Me.TxtTaskName.Name = "TxtTaskName"
        Me.TxtTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtTaskName.Size = New System.Drawing.Size(307, 21)
        Me.TxtTaskName.TabIndex = 25
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(29, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(63, 13)
        Me.Label14.TabIndex = 126
        Me.Label14.Text = "Task Name:"
        '
        'dtpStartTime
        '
        Me.dtpStartTime.CustomFormat = "hh:mm tt"
        Me.dtpStartTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartTime.Location = New System.Drawing.Point(318, 83)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(101, 21)
        Me.dtpStartTime.TabIndex = 125
        '
        'cmdAdvanced
        '
        Me.cmdAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdvanced.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdvanced.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdvanced.Location = New System.Drawing.Point(432, 83)
        Me.cmdAdvanced.Name = "cmdAdvanced"
        Me.cmdAdvanced.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdvanced.Size = New System.Drawing.Size(85, 23)
        Me.cmdAdvanced.TabIndex = 119
        Me.cmdAdvanced.Text = "Ad&vanced"
        Me.cmdAdvanced.UseVisualStyleBackColor = True
        '
        'cmdSetpassword
        '
        Me.cmdSetpassword.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetpassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetpassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetpassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetpassword.Location = New System.Drawing.Point(432, 49)
        Me.cmdSetpassword.Name = "cmdSetpassword"
        Me.cmdSetpassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetpassword.Size = New System.Drawing.Size(85, 23)
        Me.cmdSetpassword.TabIndex = 116
        Me.cmdSetpassword.Text = "Set &Password"
        Me.cmdSetpassword.UseVisualStyleBackColor = True
        '
        'txtRunas
        '
        Me.txtRunas.AcceptsReturn = True
        Me.txtRunas.BackColor = System.Drawing.SystemColors.Window
        Me.txtRunas.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRunas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRunas.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRunas.Location = New System.Drawing.Point(112, 50)
        Me.txtRunas.MaxLength = 0
        Me.txtRunas.Name = "txtRunas"
        Me.txtRunas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRunas.Size = New System.Drawing.Size(307, 21)
        Me.txtRunas.TabIndex = 115
        '
        'cboScheduleTask
        '
        Me.cboScheduleTask.BackColor = System.Drawing.SystemColors.Window
        Me.cboScheduleTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScheduleTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScheduleTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScheduleTask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScheduleTask.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Once", "At System startup", "At Logon", "When idle"})
        Me.cboScheduleTask.Location = New System.Drawing.Point(117, 83)
        Me.cboScheduleTask.Name = "cboScheduleTask"
        Me.cboScheduleTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScheduleTask.Size = New System.Drawing.Size(137, 21)
        Me.cboScheduleTask.TabIndex = 122
        '
        'lblStartTime
        '
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.BackColor = System.Drawing.Color.Transparent
        Me.lblStartTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStartTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStartTime.Location = New System.Drawing.Point(259, 85)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStartTime.Size = New System.Drawing.Size(58, 13)
        Me.lblStartTime.TabIndex = 124
        Me.lblStartTime.Text = "S&tart time:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(31, 55)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(45, 13)
        Me.Label12.TabIndex = 123
        Me.Label12.Text = "Run As:"
        '
        'lblScheduledTask
        '
        Me.lblScheduledTask.AutoSize = True
        Me.lblScheduledTask.BackColor = System.Drawing.Color.Transparent
        Me.lblScheduledTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScheduledTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScheduledTask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScheduledTask.Location = New System.Drawing.Point(32, 87)
        Me.lblScheduledTask.Name = "lblScheduledTask"
        Me.lblScheduledTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScheduledTask.Size = New System.Drawing.Size(79, 13)
        Me.lblScheduledTask.TabIndex = 121
        Me.lblScheduledTask.Text = "&Schedule Task:"
        '
        'OptPrimary
        '
        Me.OptPrimary.AutoSize = True
        Me.OptPrimary.Location = New System.Drawing.Point(16, 49)
        Me.OptPrimary.Name = "rdobtnSchedulelater"
        Me.OptPrimary.Size = New System.Drawing.Size(68, 17)
        Me.OptPrimary.TabIndex = 9
        Me.OptPrimary.Text = "Run later"
        Me.OptPrimary.UseVisualStyleBackColor = True
        '
        'OptSecondary
        '
        Me.OptSecondary.AutoSize = True
        Me.OptSecondary.Location = New System.Drawing.Point(17, 19)
        Me.OptSecondary.Name = "rdobtnRevokenow"
        Me.OptSecondary.Size = New System.Drawing.Size(71, 17)
        Me.OptSecondary.TabIndex = 7
        Me.OptSecondary.Text = "Run now "
        Me.OptSecondary.UseVisualStyleBackColor = True
        '
        'lblSelected
        '
        Me.lblSelected.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelected.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelected.Location = New System.Drawing.Point(143, 363)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelected.Size = New System.Drawing.Size(259, 23)
        Me.lblSelected.TabIndex = 178
        Me.lblSelected.Visible = False
        '
        'fraSummary
        '
        Me.fraSummary.BackColor = System.Drawing.SystemColors.Control
        Me.fraSummary.Controls.Add(Me.RtbNotes)
        Me.fraSummary.Controls.Add(Me.txtSchedule)
        Me.fraSummary.Controls.Add(Me.lblcaption)
        Me.fraSummary.Controls.Add(Me.Label22)
        Me.fraSummary.Controls.Add(Me.Label23)
        Me.fraSummary.Controls.Add(Me.lblReportType)
        Me.fraSummary.Controls.Add(Me.Label24)
        Me.fraSummary.Controls.Add(Me.Label25)
        Me.fraSummary.Controls.Add(Me.lblTaskName)
        Me.fraSummary.Controls.Add(Me.lblRunAs)
        Me.fraSummary.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraSummary.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSummary.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSummary.Location = New System.Drawing.Point(0, 86)
        Me.fraSummary.Name = "fraSummary"
        Me.fraSummary.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSummary.Size = New System.Drawing.Size(674, 333)
        Me.fraSummary.TabIndex = 179
        '
        'RtbNotes
        '
        Me.RtbNotes.BackColor = System.Drawing.SystemColors.Window
        Me.RtbNotes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RtbNotes.Location = New System.Drawing.Point(11, 83)
        Me.RtbNotes.Name = "SummaryRichTxtBox"
        Me.RtbNotes.ReadOnly = True
        Me.RtbNotes.Size = New System.Drawing.Size(654, 248)
        Me.RtbNotes.TabIndex = 128
        Me.RtbNotes.Text = ""
        '
        'txtSchedule
        '
        Me.txtSchedule.AcceptsReturn = True
        Me.txtSchedule.BackColor = System.Drawing.SystemColors.Control
        Me.txtSchedule.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSchedule.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSchedule.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSchedule.Location = New System.Drawing.Point(95, 50)
        Me.txtSchedule.MaxLength = 0
        Me.txtSchedule.Multiline = True
        Me.txtSchedule.Name = "txtSchedule"
        Me.txtSchedule.ReadOnly = True
        Me.txtSchedule.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSchedule.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSchedule.Size = New System.Drawing.Size(570, 27)
        Me.txtSchedule.TabIndex = 71
        '
        'lblcaption
        '
        Me.lblcaption.AutoSize = True
        Me.lblcaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblcaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblcaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblcaption.Location = New System.Drawing.Point(8, 116)
        Me.lblcaption.Name = "lblcaption"
        Me.lblcaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblcaption.Size = New System.Drawing.Size(44, 13)
        Me.lblcaption.TabIndex = 127
        Me.lblcaption.Text = "Label19"
        Me.lblcaption.Visible = False
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.SystemColors.Control
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(11, 54)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(77, 17)
        Me.Label22.TabIndex = 126
        Me.Label22.Text = "Schedule:"
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.SystemColors.Control
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(425, 6)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(77, 15)
        Me.Label23.TabIndex = 125
        Me.Label23.Text = "Task Type:"
        '
        'lblReportType
        '
        Me.lblReportType.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportType.Location = New System.Drawing.Point(509, 6)
        Me.lblReportType.Name = "lblReportType"
        Me.lblReportType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportType.Size = New System.Drawing.Size(125, 15)
        Me.lblReportType.TabIndex = 124
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.SystemColors.Control
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label24.Location = New System.Drawing.Point(11, 6)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(77, 17)
        Me.Label24.TabIndex = 123
        Me.Label24.Text = "Task Name:"
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.SystemColors.Control
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label25.Location = New System.Drawing.Point(11, 28)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(77, 15)
        Me.Label25.TabIndex = 122
        Me.Label25.Text = "Run As:"
        '
        'lblTaskName
        '
        Me.lblTaskName.BackColor = System.Drawing.SystemColors.Control
        Me.lblTaskName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTaskName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaskName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTaskName.Location = New System.Drawing.Point(95, 6)
        Me.lblTaskName.Name = "lblTaskName"
        Me.lblTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTaskName.Size = New System.Drawing.Size(209, 15)
        Me.lblTaskName.TabIndex = 121
        '
        'lblRunAs
        '
        Me.lblRunAs.BackColor = System.Drawing.SystemColors.Control
        Me.lblRunAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRunAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRunAs.Location = New System.Drawing.Point(95, 28)
        Me.lblRunAs.Name = "lblRunAs"
        Me.lblRunAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRunAs.Size = New System.Drawing.Size(199, 15)
        Me.lblRunAs.TabIndex = 120
        '
        'PnlOptions
        '
        Me.PnlOptions.Controls.Add(Me.ChkInheritance)
        Me.PnlOptions.Controls.Add(Me.LblDescription)
        Me.PnlOptions.Controls.Add(Me.CboScope)
        Me.PnlOptions.Controls.Add(Me.GrpAdvanced)
        Me.PnlOptions.Controls.Add(Me.GrpPermissions)
        Me.PnlOptions.Location = New System.Drawing.Point(1, 84)
        Me.PnlOptions.Name = "pnlEntryPermissions"
        Me.PnlOptions.Size = New System.Drawing.Size(674, 331)
        Me.PnlOptions.TabIndex = 182
        Me.PnlOptions.Tag = "permissions"
        '
        'ChkInheritance
        '
        Me.ChkInheritance.AutoSize = True
        Me.ChkInheritance.Location = New System.Drawing.Point(17, 306)
        Me.ChkInheritance.Name = "chkImmediateDir"
        Me.ChkInheritance.Size = New System.Drawing.Size(395, 17)
        Me.ChkInheritance.TabIndex = 129
        Me.ChkInheritance.Text = "A&pply these permissions to objects and/or containers within this container only" & _ 
    "."
        Me.ChkInheritance.UseVisualStyleBackColor = True
        Me.ChkInheritance.Visible = False
        '
        'LblDescription
        '
        Me.LblDescription.AutoSize = True
        Me.LblDescription.Location = New System.Drawing.Point(14, 281)
        Me.LblDescription.Name = "Label6"
        Me.LblDescription.Size = New System.Drawing.Size(60, 13)
        Me.LblDescription.TabIndex = 121
        Me.LblDescription.Text = "Apply onto:"
        '
        'CboScope
        '
        Me.CboScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboScope.FormattingEnabled = True
        Me.CboScope.Items.AddRange(New Object() {"This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.CboScope.Location = New System.Drawing.Point(75, 279)
        Me.CboScope.Name = "cmboxRightsOption"
        Me.CboScope.Size = New System.Drawing.Size(219, 21)
        Me.CboScope.TabIndex = 120
        '
        'GrpAdvanced
        '
        Me.GrpAdvanced.Controls.Add(Me.OptAllowAccess)
        Me.GrpAdvanced.Controls.Add(Me.OptDenyAccess)
        Me.GrpAdvanced.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrpAdvanced.Location = New System.Drawing.Point(11, 223)
        Me.GrpAdvanced.Name = "GroupBox3"
        Me.GrpAdvanced.Size = New System.Drawing.Size(651, 42)
        Me.GrpAdvanced.TabIndex = 14
        Me.GrpAdvanced.TabStop = False
        Me.GrpAdvanced.Text = "Access Control Type:"
        '
        'OptAllowAccess
        '
        Me.OptAllowAccess.AutoSize = True
        Me.OptAllowAccess.Location = New System.Drawing.Point(116, 17)
        Me.OptAllowAccess.Name = "rdobtnDeny"
        Me.OptAllowAccess.Size = New System.Drawing.Size(50, 17)
        Me.OptAllowAccess.TabIndex = 7
        Me.OptAllowAccess.TabStop = True
        Me.OptAllowAccess.Text = "&Deny"
        Me.OptAllowAccess.UseVisualStyleBackColor = True
        '
        'OptDenyAccess
        '
        Me.OptDenyAccess.AutoSize = True
        Me.OptDenyAccess.Location = New System.Drawing.Point(38, 17)
        Me.OptDenyAccess.Name = "rdobtnAllow"
        Me.OptDenyAccess.Size = New System.Drawing.Size(50, 17)
        Me.OptDenyAccess.TabIndex = 6
        Me.OptDenyAccess.TabStop = True
        Me.OptDenyAccess.Text = "&Allow"
        Me.OptDenyAccess.UseVisualStyleBackColor = True
        '
        'GrpPermissions
        '
        Me.GrpPermissions.Controls.Add(Me.FolderTree)
        Me.GrpPermissions.Controls.Add(Me.TreeFolderView)
        Me.GrpPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrpPermissions.Location = New System.Drawing.Point(8, 6)
        Me.GrpPermissions.Name = "GroupBox4"
        Me.GrpPermissions.Size = New System.Drawing.Size(657, 211)
        Me.GrpPermissions.TabIndex = 16
        Me.GrpPermissions.TabStop = False
        Me.GrpPermissions.Text = "Permissions"
        '
        'FolderTree
        '
        Me.FolderTree.CheckBoxes = True
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.Location = New System.Drawing.Point(3, 16)
        Me.FolderTree.Name = "trvReplacePermissions"
        TreeNode39.Name = "Node0"
        TreeNode39.Text = "Full Control"
        TreeNode40.Name = "Node1"
        TreeNode40.Text = "Modify"
        TreeNode41.Name = "Node2"
        TreeNode41.Text = "Read and Execute (List folder contents)"
        TreeNode42.Name = "Node3"
        TreeNode42.Text = "Read"
        TreeNode43.Name = "Node4"
        TreeNode43.Text = "Write"
        TreeNode44.Name = "Node6"
        TreeNode44.Text = "Traverse Folder/Execute File"
        TreeNode45.Name = "Node9"
        TreeNode45.Text = "List Folder/Read Data"
        TreeNode46.Name = "Node10"
        TreeNode46.Text = "Read Attributes"
        TreeNode47.Name = "Node11"
        TreeNode47.Text = "Read Extended Attributes"
        TreeNode48.Name = "Node12"
        TreeNode48.Text = "Create Files/Write Data"
        TreeNode49.Name = "Node13"
        TreeNode49.Text = "Create Folders/Append Data"
        TreeNode50.Name = "Node14"
        TreeNode50.Text = "Write Attributes"
        TreeNode51.Name = "Node15"
        TreeNode51.Text = "Write Extended Attributes"
        TreeNode52.Name = "Node16"
        TreeNode52.Text = "Delete Subfolders and Files"
        TreeNode53.Name = "Node17"
        TreeNode53.Text = "Delete"
        TreeNode54.Name = "Node18"
        TreeNode54.Text = "Read Permissions"
        TreeNode55.Name = "Node19"
        TreeNode55.Text = "Change Permissions"
        TreeNode56.Name = "Node20"
        TreeNode56.Text = "Take Ownership"
        TreeNode57.Name = "Node5"
        TreeNode57.Text = "Advanced Permissions"
        Me.FolderTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode39, TreeNode40, TreeNode41, TreeNode42, TreeNode43, TreeNode57})
        Me.FolderTree.Size = New System.Drawing.Size(651, 192)
        Me.FolderTree.TabIndex = 16
        '
        'TreeFolderView
        '
        Me.TreeFolderView.CheckBoxes = True
        Me.TreeFolderView.Location = New System.Drawing.Point(0, 201)
        Me.TreeFolderView.Name = "TreeView1"
        TreeNode58.Name = "Node0"
        TreeNode58.Tag = "F1"
        TreeNode58.Text = "Full Control"
        TreeNode59.Name = "Node2"
        TreeNode59.Tag = "b2"
        TreeNode59.Text = "Modify"
        TreeNode60.Name = "Node3"
        TreeNode60.Tag = "b3"
        TreeNode60.Text = "Read and Execute (List folder contents)"
        TreeNode61.Name = "Node7"
        TreeNode61.Tag = "b6"
        TreeNode61.Text = "Read"
        TreeNode62.Name = "Node8"
        TreeNode62.Tag = "b7"
        TreeNode62.Text = "Write"
        TreeNode63.Name = "Node11"
        TreeNode63.Tag = "a2"
        TreeNode63.Text = "Traverse Folder/Execute File"
        TreeNode64.Name = "Node12"
        TreeNode64.Tag = "a3"
        TreeNode64.Text = "List Folder/Read Data"
        TreeNode65.Name = "Node13"
        TreeNode65.Tag = "a4"
        TreeNode65.Text = "Read Attributes"
        TreeNode66.Name = "Node14"
        TreeNode66.Tag = "a5"
        TreeNode66.Text = "Read Extended Attributes"
        TreeNode67.Name = "Node15"
        TreeNode67.Tag = "a6"
        TreeNode67.Text = "Create Files/Write Data"
        TreeNode68.Name = "Node16"
        TreeNode68.Tag = "a7"
        TreeNode68.Text = "Create Folders/Append Data"
        TreeNode69.Name = "Node17"
        TreeNode69.Tag = "a8"
        TreeNode69.Text = "Write Attributes"
        TreeNode70.Name = "Node18"
        TreeNode70.Tag = "a9"
        TreeNode70.Text = "Write Extended Attributes"
        TreeNode71.Name = "Node19"
        TreeNode71.Tag = "a10"
        TreeNode71.Text = "Delete Subfolders and Files"
        TreeNode72.Name = "Node20"
        TreeNode72.Tag = "a11"
        TreeNode72.Text = "Delete"
        TreeNode73.Name = "Node21"
        TreeNode73.Tag = "a12"
        TreeNode73.Text = "Read Permissions"
        TreeNode74.Name = "Node22"
        TreeNode74.Tag = "a13"
        TreeNode74.Text = "Change Permissions"
        TreeNode75.Name = "Node23"
        TreeNode75.Tag = "a14"
        TreeNode75.Text = "Take Ownership"
        TreeNode76.Name = "AdvPermNode"
        TreeNode76.Tag = "RootNode2"
        TreeNode76.Text = "Advanced Permissions"
        Me.TreeFolderView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode58, TreeNode59, TreeNode60, TreeNode61, TreeNode62, TreeNode76})
        Me.TreeFolderView.Size = New System.Drawing.Size(28, 10)
        Me.TreeFolderView.TabIndex = 15
        Me.TreeFolderView.Visible = False
        '
        'PnlTree
        '
        Me.PnlTree.Controls.Add(Me.ViewGroups)
        Me.PnlTree.Controls.Add(Me.GridMembers)
        Me.PnlTree.Location = New System.Drawing.Point(1, 86)
        Me.PnlTree.Name = "pnlSelectPermissions"
        Me.PnlTree.Size = New System.Drawing.Size(674, 331)
        Me.PnlTree.TabIndex = 183
        '
        'ViewGroups
        '
        Me.ViewGroups.CollapseIcon = CType(resources.GetObject("gridGroupforEntries.CollapseIcon"), System.Drawing.Image)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ViewGroups.DefaultCellStyle = DataGridViewCellStyle1
        Me.ViewGroups.ExpandIcon = CType(resources.GetObject("gridGroupforEntries.ExpandIcon"), System.Drawing.Image)
        Me.ViewGroups.Location = New System.Drawing.Point(7, 10)
        Me.ViewGroups.Name = "gridGroupforEntries"
        Me.ViewGroups.RowHeadersVisible = False
        Me.ViewGroups.Size = New System.Drawing.Size(658, 310)
        Me.ViewGroups.TabIndex = 1
        '
        'GridMembers
        '
        Me.GridMembers.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridMembers.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.GridMembers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridMembers.DefaultCellStyle = DataGridViewCellStyle3
        Me.GridMembers.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridMembers.Location = New System.Drawing.Point(531, 12)
        Me.GridMembers.Name = "grdSelectedPermissions"
        Me.GridMembers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridMembers.Size = New System.Drawing.Size(133, 75)
        Me.GridMembers.TabIndex = 0
        '
        'RevokePermissionWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.PnlOptions)
        Me.Controls.Add(Me.PnlTree)
        Me.Controls.Add(Me.WeeklyOptionsPanel)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Controls.Add(Me.fraSummary)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.AccountListPanel)
        Me.Controls.Add(Me.FolderDetailsPanel)
        Me.Controls.Add(Me.AddAccountButton)
        Me.Controls.Add(Me.TestButton)
        Me.Controls.Add(Me.ListView3)
        Me.Controls.Add(Me.ChooseFolderButton)
        Me.Controls.Add(Me.MainLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.RemoveAccountButton)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRevokePermissionWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Revoke Permissions Wizard"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        CType(Me.SourceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSelectAccount.ResumeLayout(False)
        Me.ScheduleGroupBox.ResumeLayout(False)
        Me.ScheduleGroupBox.PerformLayout()
        CType(Me.TargetGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.FolderDetailsPanel.ResumeLayout(False)
        Me.FolderDetailsPanel.PerformLayout()
        Me.SchedulePeriodGroupBox.ResumeLayout(False)
        Me.SchedulePeriodGroupBox.PerformLayout()
        Me.AccountListPanel.ResumeLayout(False)
        Me.AccountListPanel.PerformLayout()
        Me.DailyOptionsPanel.ResumeLayout(False)
        Me.DailyOptionsPanel.PerformLayout()
        Me.WeeklyOptionsPanel.ResumeLayout(False)
        Me.WeeklyOptionsPanel.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.SummaryPanel.PerformLayout()
        Me.ReportGroupBox.ResumeLayout(False)
        Me.ReportGroupBox.PerformLayout()
        Me.FrmScheduleInfo3.ResumeLayout(False)
        Me.FrmScheduleInfo3.PerformLayout()
        Me.FrmScheduleInfo0.ResumeLayout(False)
        Me.FrmScheduleInfo0.PerformLayout()
        CType(Me.UDDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo1.ResumeLayout(False)
        Me.FrmScheduleInfo1.PerformLayout()
        CType(Me.UDWeek, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo4.ResumeLayout(False)
        Me.FrmScheduleInfo4.PerformLayout()
        CType(Me.UDMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo2.ResumeLayout(False)
        Me.FrmScheduleInfo2.PerformLayout()
        CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSummary.ResumeLayout(False)
        Me.fraSummary.PerformLayout()
        Me.PnlOptions.ResumeLayout(False)
        Me.PnlOptions.PerformLayout()
        Me.GrpAdvanced.ResumeLayout(False)
        Me.GrpAdvanced.PerformLayout()
        Me.GrpPermissions.ResumeLayout(False)
        Me.PnlTree.ResumeLayout(False)
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents AddServer As System.Windows.Forms.Button
End Class
End Namespace
