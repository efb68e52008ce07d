Namespace NtfsSecurityReports
Partial Friend Class GrantPermissionWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GrantPermissionWizard))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim Node0 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim Node2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim Node3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim Node4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim Node5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim Node6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim Node7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim Node8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim Node9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim Node10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim Node11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim Node12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim Node13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim Node14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim Node15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim Node16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim Node17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim Node18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim Node1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {Node6, Node7, Node8, Node9, Node10, Node11, Node12, Node13, Node14, Node15, Node16, Node17, Node18})
        Dim Node19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim Node20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim Node21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List folder contents)")
        Dim Node22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim Node23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim Node24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder/Execute File")
        Dim Node25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder/Read Data")
        Dim Node26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim Node27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim Node28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files/Write Data")
        Dim Node29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders/Append Data")
        Dim Node30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim Node31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim Node32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim Node33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim Node34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim Node35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim Node36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim Node37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Advanced Permissions", New System.Windows.Forms.TreeNode() {Node24, Node25, Node26, Node27, Node28, Node29, Node30, Node31, Node32, Node33, Node34, Node35, Node36})
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.lblExample = New System.Windows.Forms.Label()
        Me.grdFolders = New System.Windows.Forms.DataGridView()
        Me.ShowLogButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SortComboBox = New System.Windows.Forms.ComboBox()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.AccountToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.AccountLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel()
        Me.lblExampleAccounts = New System.Windows.Forms.Label()
        Me.grdSelectedAccounts = New System.Windows.Forms.DataGridView()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.AccountComboBox = New System.Windows.Forms.ComboBox()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AccountFilterTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.BrowseFolderButton = New System.Windows.Forms.Button()
        Me.ShowHiddenCheckBox = New System.Windows.Forms.CheckBox()
        Me.FilterPanel = New System.Windows.Forms.Panel()
        Me.ScanButton = New System.Windows.Forms.Button()
        Me.ConfirmButton = New System.Windows.Forms.Button()
        Me.OwnerRadioButton = New System.Windows.Forms.RadioButton()
        Me.GroupRadioButton = New System.Windows.Forms.RadioButton()
        Me.RecursiveCheckBox = New System.Windows.Forms.CheckBox()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.StatusMessageLabel = New System.Windows.Forms.Label()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.WriteRadioButton = New System.Windows.Forms.RadioButton()
        Me.TreePanel = New System.Windows.Forms.Panel()
        Me.ReadRadioButton = New System.Windows.Forms.RadioButton()
        Me.DenyRadioButton = New System.Windows.Forms.RadioButton()
        Me.AccountsPanel = New System.Windows.Forms.Panel()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.EveryoneRadioButton = New System.Windows.Forms.RadioButton()
        Me.CustomRadioButton = New System.Windows.Forms.RadioButton()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.TestButton = New System.Windows.Forms.Button()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.AllowRadioButton = New System.Windows.Forms.RadioButton()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.DetailsPanel = New System.Windows.Forms.Panel()
        Me.ApplyToSubfoldersCheckBox = New System.Windows.Forms.CheckBox()
        Me.DetailsLabel = New System.Windows.Forms.Label()
        Me.ScopeComboBox = New System.Windows.Forms.ComboBox()
        Me.InheritanceGroupBox = New System.Windows.Forms.GroupBox()
        Me.InheritRadioButton = New System.Windows.Forms.RadioButton()
        Me.NoInheritRadioButton = New System.Windows.Forms.RadioButton()
        Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.FolderTree = New NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox(Me._components)
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.IconPicture = New System.Windows.Forms.PictureBox()
        Me.ValidationToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.LogTextBox = New System.Windows.Forms.RichTextBox()
        Me.fraSummary = New System.Windows.Forms.Panel()
        Me.OptionsTextBox = New System.Windows.Forms.RichTextBox()
        Me.txtSchedule = New System.Windows.Forms.TextBox()
        Me.lblcaption = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lblReportType = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.lblTaskName = New System.Windows.Forms.Label()
        Me.lblRunAs = New System.Windows.Forms.Label()
        Me.pnlReportName = New System.Windows.Forms.Panel()
        Me.btnSavetemplate = New System.Windows.Forms.Button()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.btnScheduleInfo = New System.Windows.Forms.Button()
        Me.btnRunnowInfo = New System.Windows.Forms.Button()
        Me.rdobtnGrantnow = New System.Windows.Forms.RadioButton()
        Me.rdobtnSchedulelater = New System.Windows.Forms.RadioButton()
        Me.grpSchedulelater = New System.Windows.Forms.GroupBox()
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
        Me.Label26 = New System.Windows.Forms.Label()
        Me.lblScheduledTask = New System.Windows.Forms.Label()
        Me.pnlFolders.SuspendLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAccountsSelection.SuspendLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsPanel.SuspendLayout()
        Me.FilterPanel.SuspendLayout()
        Me.TreePanel.SuspendLayout()
        Me.AccountsPanel.SuspendLayout()
        Me.DetailsPanel.SuspendLayout()
        Me.InheritanceGroupBox.SuspendLayout()
        Me.PermissionsGroupBox.SuspendLayout()
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProgressPanel.SuspendLayout()
        Me.fraSummary.SuspendLayout()
        Me.pnlReportName.SuspendLayout()
        Me.grpSchedulelater.SuspendLayout()
        Me.FrmScheduleInfo3.SuspendLayout()
        Me.FrmScheduleInfo0.SuspendLayout()
        CType(Me.UDDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo1.SuspendLayout()
        CType(Me.UDWeek, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo4.SuspendLayout()
        CType(Me.UDMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo2.SuspendLayout()
        CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HintLabel
        '
        Me.HintLabel.BackColor = System.Drawing.Color.White
        Me.HintLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(19, 22)
        Me.HintLabel.Name = "lblDescription"
        Me.HintLabel.Size = New System.Drawing.Size(612, 50)
        Me.HintLabel.TabIndex = 12
        Me.HintLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 11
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
        Me.cmdClose.TabIndex = 8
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
        Me.cmdOK.TabIndex = 6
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
        Me.cmdCancel.TabIndex = 7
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
        Me.pnlFolders.Controls.Add(Me.lblExample)
        Me.pnlFolders.Controls.Add(Me.grdFolders)
        Me.pnlFolders.Controls.Add(Me.ShowLogButton)
        Me.pnlFolders.Controls.Add(Me.Label3)
        Me.pnlFolders.Controls.Add(Me.SortComboBox)
        Me.pnlFolders.Controls.Add(Me.HelpButton)
        Me.pnlFolders.Controls.Add(Me.ClearButton)
        Me.pnlFolders.Controls.Add(Me.SaveButton)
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
        Me.pnlFolders.Size = New System.Drawing.Size(674, 333)
        Me.pnlFolders.TabIndex = 0
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'lblExample
        '
        Me.lblExample.AutoSize = True
        Me.lblExample.Location = New System.Drawing.Point(10, 47)
        Me.lblExample.Name = "lblExample"
        Me.lblExample.Size = New System.Drawing.Size(114, 14)
        Me.lblExample.TabIndex = 173
        Me.lblExample.Text = "e.g.,\\fileserver.example\Test folder"
        Me.lblExample.Visible = False
        '
        'grdFolders
        '
        Me.grdFolders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdFolders.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFolders.DefaultCellStyle = DataGridViewCellStyle7
        Me.grdFolders.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.Location = New System.Drawing.Point(13, 6)
        Me.grdFolders.Name = "grdFolders"
        Me.grdFolders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdFolders.Size = New System.Drawing.Size(652, 310)
        Me.grdFolders.TabIndex = 172
        '
        'ShowLogButton
        '
        Me.ShowLogButton.AutoSize = True
        Me.ShowLogButton.BackColor = System.Drawing.SystemColors.Control
        Me.ShowLogButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowLogButton.FlatAppearance.BorderSize = 0
        Me.ShowLogButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ShowLogButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ShowLogButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ShowLogButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ShowLogButton.Location = New System.Drawing.Point(406, 40)
        Me.ShowLogButton.Name = "cmdShareProfileInfo"
        Me.ShowLogButton.Size = New System.Drawing.Size(22, 22)
        Me.ShowLogButton.TabIndex = 171
        Me.ShowLogButton.UseVisualStyleBackColor = False
        Me.ShowLogButton.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(11, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(111, 13)
        Me.Label3.TabIndex = 170
        Me.Label3.Text = "Scan Profile (Shares):"
        Me.Label3.Visible = False
        '
        'SortComboBox
        '
        Me.SortComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SortComboBox.FormattingEnabled = True
        Me.SortComboBox.Location = New System.Drawing.Point(119, 40)
        Me.SortComboBox.Name = "cboSavedShareProfiles"
        Me.SortComboBox.Size = New System.Drawing.Size(281, 22)
        Me.SortComboBox.TabIndex = 2
        Me.SortComboBox.Visible = False
        '
        'HelpButton
        '
        Me.HelpButton.AutoSize = True
        Me.HelpButton.BackColor = System.Drawing.SystemColors.Control
        Me.HelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpButton.FlatAppearance.BorderSize = 0
        Me.HelpButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HelpButton.Location = New System.Drawing.Point(649, 102)
        Me.HelpButton.Name = "btnimportinfo"
        Me.HelpButton.Size = New System.Drawing.Size(22, 22)
        Me.HelpButton.TabIndex = 154
        Me.HelpButton.UseVisualStyleBackColor = False
        Me.HelpButton.Visible = False
        '
        'ClearButton
        '
        Me.ClearButton.AutoSize = True
        Me.ClearButton.BackColor = System.Drawing.SystemColors.Control
        Me.ClearButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearButton.FlatAppearance.BorderSize = 0
        Me.ClearButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearButton.Image = CType(resources.GetObject("btnAddfolderinfo.Image"), System.Drawing.Image)
        Me.ClearButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearButton.Location = New System.Drawing.Point(440, 40)
        Me.ClearButton.Name = "btnAddfolderinfo"
        Me.ClearButton.Size = New System.Drawing.Size(22, 22)
        Me.ClearButton.TabIndex = 8
        Me.ClearButton.UseVisualStyleBackColor = False
        Me.ClearButton.Visible = False
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(583, 145)
        Me.SaveButton.Name = "cmdRemove"
        Me.SaveButton.Size = New System.Drawing.Size(63, 23)
        Me.SaveButton.TabIndex = 5
        Me.SaveButton.Text = "Re&move"
        Me.SaveButton.UseVisualStyleBackColor = True
        Me.SaveButton.Visible = False
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(533, 21)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(132, 23)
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
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(583, 100)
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
        Me.txtFolderPath.Location = New System.Drawing.Point(13, 22)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(447, 21)
        Me.txtFolderPath.TabIndex = 0
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(468, 21)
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
        Me.lvwFolders.Location = New System.Drawing.Point(14, 64)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(554, 236)
        Me.lvwFolders.TabIndex = 6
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
        Me.Label1.Location = New System.Drawing.Point(10, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Share/Folder UNC Path:"
        '
        'AccountLayoutPanel
        '
        Me.AccountLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.AccountLayoutPanel.ColumnCount = 1
        Me.AccountLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AccountLayoutPanel.Location = New System.Drawing.Point(0, 78)
        Me.AccountLayoutPanel.Name = "TableLayoutPanel1"
        Me.AccountLayoutPanel.RowCount = 1
        Me.AccountLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AccountLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.AccountLayoutPanel.TabIndex = 164
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me.lblExampleAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.grdSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.DeleteButton)
        Me.pnlAccountsSelection.Controls.Add(Me.SummaryLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.DescriptionLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.WarningLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.ResetButton)
        Me.pnlAccountsSelection.Controls.Add(Me.RefreshButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AccountComboBox)
        Me.pnlAccountsSelection.Controls.Add(Me.MoveDownButton)
        Me.pnlAccountsSelection.Controls.Add(Me.MoveUpButton)
        Me.pnlAccountsSelection.Controls.Add(Me.RemoveButton)
        Me.pnlAccountsSelection.Controls.Add(Me.BrowseButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AccountFilterTextBox)
        Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 86)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 333)
        Me.pnlAccountsSelection.TabIndex = 165
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        'lblExampleAccounts
        '
        Me.lblExampleAccounts.AutoSize = True
        Me.lblExampleAccounts.Location = New System.Drawing.Point(100, 12)
        Me.lblExampleAccounts.Name = "lblExampleAccounts"
        Me.lblExampleAccounts.Size = New System.Drawing.Size(298, 56)
        Me.lblExampleAccounts.TabIndex = 173
        Me.lblExampleAccounts.Text = resources.GetString("lblExampleAccounts.Text")
        Me.lblExampleAccounts.Visible = False
        '
        'grdSelectedAccounts
        '
        Me.grdSelectedAccounts.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdSelectedAccounts.DefaultCellStyle = DataGridViewCellStyle6
        Me.grdSelectedAccounts.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.Location = New System.Drawing.Point(17, 9)
        Me.grdSelectedAccounts.Name = "grdSelectedAccounts"
        Me.grdSelectedAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSelectedAccounts.Size = New System.Drawing.Size(645, 316)
        Me.grdSelectedAccounts.TabIndex = 172
        '
        'DeleteButton
        '
        Me.DeleteButton.AutoSize = True
        Me.DeleteButton.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DeleteButton.FlatAppearance.BorderSize = 0
        Me.DeleteButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.DeleteButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeleteButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.DeleteButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DeleteButton.Location = New System.Drawing.Point(475, 67)
        Me.DeleteButton.Name = "Button1"
        Me.DeleteButton.Size = New System.Drawing.Size(22, 22)
        Me.DeleteButton.TabIndex = 171
        Me.DeleteButton.UseVisualStyleBackColor = False
        Me.DeleteButton.Visible = False
        '
        'SummaryLabel
        '
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.Location = New System.Drawing.Point(92, 40)
        Me.SummaryLabel.Name = "Label5"
        Me.SummaryLabel.Size = New System.Drawing.Size(154, 14)
        Me.SummaryLabel.TabIndex = 170
        Me.SummaryLabel.Text = "Accounts from domain/server:"
        Me.SummaryLabel.Visible = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(14, 12)
        Me.DescriptionLabel.Name = "Label7"
        Me.DescriptionLabel.Size = New System.Drawing.Size(80, 14)
        Me.DescriptionLabel.TabIndex = 169
        Me.DescriptionLabel.Text = "Account name:"
        Me.DescriptionLabel.Visible = False
        '
        'WarningLabel
        '
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.Location = New System.Drawing.Point(21, 70)
        Me.WarningLabel.Name = "lblSpecifyAccountName"
        Me.WarningLabel.Size = New System.Drawing.Size(228, 14)
        Me.WarningLabel.TabIndex = 168
        Me.WarningLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.WarningLabel.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(570, 158)
        Me.ResetButton.Name = "cmdReset"
        Me.ResetButton.Size = New System.Drawing.Size(92, 23)
        Me.ResetButton.TabIndex = 5
        Me.ResetButton.Text = "Re&set"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(534, 9)
        Me.RefreshButton.Name = "cmdBrowse"
        Me.RefreshButton.Size = New System.Drawing.Size(128, 24)
        Me.RefreshButton.TabIndex = 2
        Me.RefreshButton.Text = "B&rowse and Select..."
        Me.RefreshButton.UseVisualStyleBackColor = True
        Me.RefreshButton.Visible = False
        '
        'AccountComboBox
        '
        Me.AccountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccountComboBox.FormattingEnabled = True
        Me.AccountComboBox.Location = New System.Drawing.Point(255, 66)
        Me.AccountComboBox.Name = "cboSavedUserProfiiles"
        Me.AccountComboBox.Size = New System.Drawing.Size(214, 22)
        Me.AccountComboBox.TabIndex = 3
        Me.AccountComboBox.Visible = False
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Location = New System.Drawing.Point(570, 125)
        Me.MoveDownButton.Name = "cmdRemoveAccounts"
        Me.MoveDownButton.Size = New System.Drawing.Size(92, 23)
        Me.MoveDownButton.TabIndex = 4
        Me.MoveDownButton.Text = " Rem&ove"
        Me.MoveDownButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Location = New System.Drawing.Point(661, 309)
        Me.MoveUpButton.Name = "cmdLoadLocalAccounts"
        Me.MoveUpButton.Size = New System.Drawing.Size(10, 23)
        Me.MoveUpButton.TabIndex = 163
        Me.MoveUpButton.Text = " &Local Accounts..."
        Me.MoveUpButton.UseVisualStyleBackColor = True
        Me.MoveUpButton.Visible = False
        '
        'RemoveButton
        '
        Me.RemoveButton.AutoSize = True
        Me.RemoveButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton.FlatAppearance.BorderSize = 0
        Me.RemoveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.RemoveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveButton.Location = New System.Drawing.Point(506, 68)
        Me.RemoveButton.Name = "cmdUserAcctInfo"
        Me.RemoveButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveButton.TabIndex = 152
        Me.RemoveButton.UseVisualStyleBackColor = False
        Me.RemoveButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BrowseButton.Location = New System.Drawing.Point(466, 8)
        Me.BrowseButton.Name = "cmdAdUserAccounts"
        Me.BrowseButton.Size = New System.Drawing.Size(61, 24)
        Me.BrowseButton.TabIndex = 1
        Me.BrowseButton.Text = "A&dd"
        Me.BrowseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        '
        'AccountFilterTextBox
        '
        Me.AccountFilterTextBox.Location = New System.Drawing.Point(95, 9)
        Me.AccountFilterTextBox.Name = "txtSpecifyAccountName"
        Me.AccountFilterTextBox.Size = New System.Drawing.Size(365, 20)
        Me.AccountFilterTextBox.TabIndex = 0
        Me.AccountFilterTextBox.Visible = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 125)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 198)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwSelectedAccounts.Visible = False
        '
        'ListView3
        '
        Me.ListView3.BackColor = System.Drawing.SystemColors.Window
        Me.ListView3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListView3.LabelEdit = True
        Me.ListView3.Location = New System.Drawing.Point(700, 285)
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(10, 10)
        Me.ListView3.TabIndex = 58
        Me.ListView3.UseCompatibleStateImageBehavior = False
        Me.ListView3.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(14, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        Me.Label4.Visible = False
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.BrowseFolderButton)
        Me.OptionsPanel.Controls.Add(Me.ShowHiddenCheckBox)
        Me.OptionsPanel.Controls.Add(Me.FilterPanel)
        Me.OptionsPanel.Controls.Add(Me.RecursiveCheckBox)
        Me.OptionsPanel.Controls.Add(Me.ImportButton)
        Me.OptionsPanel.Controls.Add(Me.TitleLabel)
        Me.OptionsPanel.Controls.Add(Me.StatusMessageLabel)
        Me.OptionsPanel.Controls.Add(Me.ValidateButton)
        Me.OptionsPanel.Controls.Add(Me.ExportButton)
        Me.OptionsPanel.Controls.Add(Me.WriteRadioButton)
        Me.OptionsPanel.Controls.Add(Me.TreePanel)
        Me.OptionsPanel.Controls.Add(Me.EnableCheckBox)
        Me.OptionsPanel.Controls.Add(Me.AllowRadioButton)
        Me.OptionsPanel.Controls.Add(Me.EditButton)
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 87)
        Me.OptionsPanel.Name = "pnlApplyRules"
        Me.OptionsPanel.Size = New System.Drawing.Size(674, 333)
        Me.OptionsPanel.TabIndex = 4
        '
        'BrowseFolderButton
        '
        Me.BrowseFolderButton.AutoSize = True
        Me.BrowseFolderButton.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseFolderButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseFolderButton.FlatAppearance.BorderSize = 0
        Me.BrowseFolderButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseFolderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseFolderButton.Image = CType(resources.GetObject("btnIncludeDescendantsInfo.Image"), System.Drawing.Image)
        Me.BrowseFolderButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseFolderButton.Location = New System.Drawing.Point(602, 107)
        Me.BrowseFolderButton.Name = "btnIncludeDescendantsInfo"
        Me.BrowseFolderButton.Size = New System.Drawing.Size(22, 22)
        Me.BrowseFolderButton.TabIndex = 175
        Me.BrowseFolderButton.UseVisualStyleBackColor = False
        '
        'ShowHiddenCheckBox
        '
        Me.ShowHiddenCheckBox.AutoSize = True
        Me.ShowHiddenCheckBox.Location = New System.Drawing.Point(69, 109)
        Me.ShowHiddenCheckBox.Name = "ChkIncludeDescendants"
        Me.ShowHiddenCheckBox.Size = New System.Drawing.Size(529, 17)
        Me.ShowHiddenCheckBox.TabIndex = 174
        Me.ShowHiddenCheckBox.Text = "Also apply the above to s&ubfolders and files that do not have inheritance set (n" & _
    "on-inherited folders and files)"
        Me.ShowHiddenCheckBox.UseVisualStyleBackColor = True
        '
        'FilterPanel
        '
        Me.FilterPanel.Controls.Add(Me.ScanButton)
        Me.FilterPanel.Controls.Add(Me.ConfirmButton)
        Me.FilterPanel.Controls.Add(Me.OwnerRadioButton)
        Me.FilterPanel.Controls.Add(Me.GroupRadioButton)
        Me.FilterPanel.Location = New System.Drawing.Point(49, 60)
        Me.FilterPanel.Name = "PnlexistingAccountRule"
        Me.FilterPanel.Size = New System.Drawing.Size(603, 47)
        Me.FilterPanel.TabIndex = 7
        '
        'ScanButton
        '
        Me.ScanButton.AutoSize = True
        Me.ScanButton.BackColor = System.Drawing.SystemColors.Control
        Me.ScanButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScanButton.FlatAppearance.BorderSize = 0
        Me.ScanButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ScanButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ScanButton.Image = CType(resources.GetObject("cmdAddpermission.Image"), System.Drawing.Image)
        Me.ScanButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ScanButton.Location = New System.Drawing.Point(339, 1)
        Me.ScanButton.Name = "cmdAddpermission"
        Me.ScanButton.Size = New System.Drawing.Size(22, 22)
        Me.ScanButton.TabIndex = 155
        Me.ScanButton.UseVisualStyleBackColor = False
        '
        'ConfirmButton
        '
        Me.ConfirmButton.AutoSize = True
        Me.ConfirmButton.BackColor = System.Drawing.SystemColors.Control
        Me.ConfirmButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ConfirmButton.FlatAppearance.BorderSize = 0
        Me.ConfirmButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ConfirmButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConfirmButton.Image = CType(resources.GetObject("cmdReplaceexistAcc.Image"), System.Drawing.Image)
        Me.ConfirmButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ConfirmButton.Location = New System.Drawing.Point(371, 24)
        Me.ConfirmButton.Name = "cmdReplaceexistAcc"
        Me.ConfirmButton.Size = New System.Drawing.Size(22, 22)
        Me.ConfirmButton.TabIndex = 154
        Me.ConfirmButton.UseVisualStyleBackColor = False
        '
        'OwnerRadioButton
        '
        Me.OwnerRadioButton.AutoSize = True
        Me.OwnerRadioButton.Location = New System.Drawing.Point(20, 25)
        Me.OwnerRadioButton.Name = "rdoResetAccount"
        Me.OwnerRadioButton.Size = New System.Drawing.Size(347, 17)
        Me.OwnerRadioButton.TabIndex = 2
        Me.OwnerRadioButton.TabStop = True
        Me.OwnerRadioButton.Text = "Replace the account's &existing permissions with the new permissions"
        Me.OwnerRadioButton.UseVisualStyleBackColor = True
        '
        'GroupRadioButton
        '
        Me.GroupRadioButton.AutoSize = True
        Me.GroupRadioButton.Location = New System.Drawing.Point(20, 2)
        Me.GroupRadioButton.Name = "rdoAddAccount"
        Me.GroupRadioButton.Size = New System.Drawing.Size(316, 17)
        Me.GroupRadioButton.TabIndex = 1
        Me.GroupRadioButton.TabStop = True
        Me.GroupRadioButton.Text = "A&dd the new permissions to the account's existing permissions"
        Me.GroupRadioButton.UseVisualStyleBackColor = True
        '
        'RecursiveCheckBox
        '
        Me.RecursiveCheckBox.AutoSize = True
        Me.RecursiveCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RecursiveCheckBox.Location = New System.Drawing.Point(15, 211)
        Me.RecursiveCheckBox.Name = "chkinheritancerule"
        Me.RecursiveCheckBox.Size = New System.Drawing.Size(128, 17)
        Me.RecursiveCheckBox.TabIndex = 12
        Me.RecursiveCheckBox.Text = "&Inheritance Rule :"
        Me.RecursiveCheckBox.UseVisualStyleBackColor = True
        '
        'ImportButton
        '
        Me.ImportButton.AutoSize = True
        Me.ImportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ImportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImportButton.FlatAppearance.BorderSize = 0
        Me.ImportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ImportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ImportButton.Image = CType(resources.GetObject("cmdviewchildExplicit.Image"), System.Drawing.Image)
        Me.ImportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ImportButton.Location = New System.Drawing.Point(236, 179)
        Me.ImportButton.Name = "cmdviewchildExplicit"
        Me.ImportButton.Size = New System.Drawing.Size(22, 22)
        Me.ImportButton.TabIndex = 169
        Me.ImportButton.UseVisualStyleBackColor = False
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(46, 42)
        Me.TitleLabel.Name = "Label8"
        Me.TitleLabel.Size = New System.Drawing.Size(289, 13)
        Me.TitleLabel.TabIndex = 157
        Me.TitleLabel.Text = "  If the selected account already exists in the permissions list"
        '
        'StatusMessageLabel
        '
        Me.StatusMessageLabel.AutoSize = True
        Me.StatusMessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusMessageLabel.Location = New System.Drawing.Point(12, 4)
        Me.StatusMessageLabel.Name = "Label6"
        Me.StatusMessageLabel.Size = New System.Drawing.Size(105, 13)
        Me.StatusMessageLabel.TabIndex = 156
        Me.StatusMessageLabel.Text = "Assignment Rule:"
        '
        'ValidateButton
        '
        Me.ValidateButton.AutoSize = True
        Me.ValidateButton.BackColor = System.Drawing.SystemColors.Control
        Me.ValidateButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ValidateButton.FlatAppearance.BorderSize = 0
        Me.ValidateButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ValidateButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ValidateButton.Image = CType(resources.GetObject("cmdremovechildexplicit.Image"), System.Drawing.Image)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ValidateButton.Location = New System.Drawing.Point(465, 150)
        Me.ValidateButton.Name = "cmdremovechildexplicit"
        Me.ValidateButton.Size = New System.Drawing.Size(22, 22)
        Me.ValidateButton.TabIndex = 168
        Me.ValidateButton.UseVisualStyleBackColor = False
        '
        'ExportButton
        '
        Me.ExportButton.AutoSize = True
        Me.ExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportButton.FlatAppearance.BorderSize = 0
        Me.ExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.Image = CType(resources.GetObject("cmdReplaceAllAccinfo.Image"), System.Drawing.Image)
        Me.ExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportButton.Location = New System.Drawing.Point(464, 129)
        Me.ExportButton.Name = "cmdReplaceAllAccinfo"
        Me.ExportButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportButton.TabIndex = 153
        Me.ExportButton.UseVisualStyleBackColor = False
        '
        'WriteRadioButton
        '
        Me.WriteRadioButton.AutoSize = True
        Me.WriteRadioButton.Location = New System.Drawing.Point(28, 21)
        Me.WriteRadioButton.Name = "rdobtnApplyRule"
        Me.WriteRadioButton.Size = New System.Drawing.Size(302, 17)
        Me.WriteRadioButton.TabIndex = 6
        Me.WriteRadioButton.TabStop = True
        Me.WriteRadioButton.Text = "Add the &selected permissions to the existing permissions list"
        Me.WriteRadioButton.UseVisualStyleBackColor = True
        '
        'TreePanel
        '
        Me.TreePanel.Controls.Add(Me.ReadRadioButton)
        Me.TreePanel.Controls.Add(Me.DenyRadioButton)
        Me.TreePanel.Controls.Add(Me.AccountsPanel)
        Me.TreePanel.Controls.Add(Me.TestButton)
        Me.TreePanel.Location = New System.Drawing.Point(13, 230)
        Me.TreePanel.Name = "pnlAdvancedrule"
        Me.TreePanel.Size = New System.Drawing.Size(558, 97)
        Me.TreePanel.TabIndex = 13
        '
        'ReadRadioButton
        '
        Me.ReadRadioButton.AutoSize = True
        Me.ReadRadioButton.Location = New System.Drawing.Point(15, 2)
        Me.ReadRadioButton.Name = "rdobtnAllowInheritance"
        Me.ReadRadioButton.Size = New System.Drawing.Size(264, 17)
        Me.ReadRadioButton.TabIndex = 14
        Me.ReadRadioButton.TabStop = True
        Me.ReadRadioButton.Text = "&Allow inherited permissions from this object's parent"
        Me.ReadRadioButton.UseVisualStyleBackColor = True
        '
        'DenyRadioButton
        '
        Me.DenyRadioButton.AutoSize = True
        Me.DenyRadioButton.Location = New System.Drawing.Point(15, 22)
        Me.DenyRadioButton.Name = "rdobtnDenyInheritance"
        Me.DenyRadioButton.Size = New System.Drawing.Size(266, 17)
        Me.DenyRadioButton.TabIndex = 15
        Me.DenyRadioButton.TabStop = True
        Me.DenyRadioButton.Text = "B&lock inherited permissions from this object's parent"
        Me.DenyRadioButton.UseVisualStyleBackColor = True
        '
        'AccountsPanel
        '
        Me.AccountsPanel.Controls.Add(Me.AddAccountButton)
        Me.AccountsPanel.Controls.Add(Me.EveryoneRadioButton)
        Me.AccountsPanel.Controls.Add(Me.CustomRadioButton)
        Me.AccountsPanel.Controls.Add(Me.RemoveAccountButton)
        Me.AccountsPanel.Location = New System.Drawing.Point(35, 42)
        Me.AccountsPanel.Name = "pnlDenyInheritance"
        Me.AccountsPanel.Size = New System.Drawing.Size(450, 51)
        Me.AccountsPanel.TabIndex = 16
        '
        'AddAccountButton
        '
        Me.AddAccountButton.AutoSize = True
        Me.AddAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddAccountButton.FlatAppearance.BorderSize = 0
        Me.AddAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdRemoveinherit.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddAccountButton.Location = New System.Drawing.Point(187, 24)
        Me.AddAccountButton.Name = "cmdRemoveinherit"
        Me.AddAccountButton.Size = New System.Drawing.Size(22, 22)
        Me.AddAccountButton.TabIndex = 157
        Me.AddAccountButton.UseVisualStyleBackColor = False
        '
        'EveryoneRadioButton
        '
        Me.EveryoneRadioButton.AutoSize = True
        Me.EveryoneRadioButton.Location = New System.Drawing.Point(20, 26)
        Me.EveryoneRadioButton.Name = "rdobtnRemoveinheritance"
        Me.EveryoneRadioButton.Size = New System.Drawing.Size(165, 17)
        Me.EveryoneRadioButton.TabIndex = 2
        Me.EveryoneRadioButton.TabStop = True
        Me.EveryoneRadioButton.Text = "&Remove inherited permissions"
        Me.EveryoneRadioButton.UseVisualStyleBackColor = True
        '
        'CustomRadioButton
        '
        Me.CustomRadioButton.AutoSize = True
        Me.CustomRadioButton.Location = New System.Drawing.Point(21, 4)
        Me.CustomRadioButton.Name = "rdobtnCopyinheritance"
        Me.CustomRadioButton.Size = New System.Drawing.Size(149, 17)
        Me.CustomRadioButton.TabIndex = 1
        Me.CustomRadioButton.TabStop = True
        Me.CustomRadioButton.Text = "C&opy inherited permissions"
        Me.CustomRadioButton.UseVisualStyleBackColor = True
        '
        'RemoveAccountButton
        '
        Me.RemoveAccountButton.AutoSize = True
        Me.RemoveAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveAccountButton.FlatAppearance.BorderSize = 0
        Me.RemoveAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveAccountButton.Image = CType(resources.GetObject("cmdCopyinherit.Image"), System.Drawing.Image)
        Me.RemoveAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveAccountButton.Location = New System.Drawing.Point(173, 5)
        Me.RemoveAccountButton.Name = "cmdCopyinherit"
        Me.RemoveAccountButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveAccountButton.TabIndex = 156
        Me.RemoveAccountButton.UseVisualStyleBackColor = False
        '
        'TestButton
        '
        Me.TestButton.AutoSize = True
        Me.TestButton.BackColor = System.Drawing.SystemColors.Control
        Me.TestButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TestButton.FlatAppearance.BorderSize = 0
        Me.TestButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.TestButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TestButton.Image = CType(resources.GetObject("cmdAllowinherit.Image"), System.Drawing.Image)
        Me.TestButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TestButton.Location = New System.Drawing.Point(279, 1)
        Me.TestButton.Name = "cmdAllowinherit"
        Me.TestButton.Size = New System.Drawing.Size(22, 22)
        Me.TestButton.TabIndex = 167
        Me.TestButton.UseVisualStyleBackColor = False
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(27, 153)
        Me.EnableCheckBox.Name = "chkRemoveExplicity"
        Me.EnableCheckBox.Size = New System.Drawing.Size(435, 17)
        Me.EnableCheckBox.TabIndex = 9
        Me.EnableCheckBox.Text = "Re&place all child object existing permissions with inheritable permissions from " & _
    "this object"
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'AllowRadioButton
        '
        Me.AllowRadioButton.AutoSize = True
        Me.AllowRadioButton.Location = New System.Drawing.Point(26, 129)
        Me.AllowRadioButton.Name = "rdobtnRemoveallAccount"
        Me.AllowRadioButton.Size = New System.Drawing.Size(430, 17)
        Me.AllowRadioButton.TabIndex = 5
        Me.AllowRadioButton.TabStop = True
        Me.AllowRadioButton.Text = "Re&move all existing accounts and replace with the selected accounts and permissi" & _
    "ons"
        Me.AllowRadioButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Enabled = False
        Me.EditButton.Location = New System.Drawing.Point(26, 176)
        Me.EditButton.Name = "btnShowExistChildpermissions"
        Me.EditButton.Size = New System.Drawing.Size(204, 26)
        Me.EditButton.TabIndex = 10
        Me.EditButton.Text = "&Export child objects existing permissions"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'DetailsPanel
        '
        Me.DetailsPanel.Controls.Add(Me.ApplyToSubfoldersCheckBox)
        Me.DetailsPanel.Controls.Add(Me.DetailsLabel)
        Me.DetailsPanel.Controls.Add(Me.ScopeComboBox)
        Me.DetailsPanel.Controls.Add(Me.InheritanceGroupBox)
        Me.DetailsPanel.Controls.Add(Me.PermissionsGroupBox)
        Me.DetailsPanel.Location = New System.Drawing.Point(0, 87)
        Me.DetailsPanel.Name = "pnlPermissions"
        Me.DetailsPanel.Size = New System.Drawing.Size(674, 333)
        Me.DetailsPanel.TabIndex = 164
        Me.DetailsPanel.Tag = "permissions"
        '
        'ApplyToSubfoldersCheckBox
        '
        Me.ApplyToSubfoldersCheckBox.AutoSize = True
        Me.ApplyToSubfoldersCheckBox.Location = New System.Drawing.Point(17, 306)
        Me.ApplyToSubfoldersCheckBox.Name = "chkImmediateDir"
        Me.ApplyToSubfoldersCheckBox.Size = New System.Drawing.Size(395, 17)
        Me.ApplyToSubfoldersCheckBox.TabIndex = 129
        Me.ApplyToSubfoldersCheckBox.Text = "A&pply these permissions to objects and/or containers within this container only."
        Me.ApplyToSubfoldersCheckBox.UseVisualStyleBackColor = True
        '
        'DetailsLabel
        '
        Me.DetailsLabel.AutoSize = True
        Me.DetailsLabel.Location = New System.Drawing.Point(14, 281)
        Me.DetailsLabel.Name = "Label2"
        Me.DetailsLabel.Size = New System.Drawing.Size(60, 13)
        Me.DetailsLabel.TabIndex = 121
        Me.DetailsLabel.Text = "Apply onto:"
        '
        'ScopeComboBox
        '
        Me.ScopeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScopeComboBox.FormattingEnabled = True
        Me.ScopeComboBox.Items.AddRange(New Object() {"This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.ScopeComboBox.Location = New System.Drawing.Point(75, 279)
        Me.ScopeComboBox.Name = "cmboxRightsOption"
        Me.ScopeComboBox.Size = New System.Drawing.Size(219, 21)
        Me.ScopeComboBox.TabIndex = 120
        '
        'InheritanceGroupBox
        '
        Me.InheritanceGroupBox.Controls.Add(Me.InheritRadioButton)
        Me.InheritanceGroupBox.Controls.Add(Me.NoInheritRadioButton)
        Me.InheritanceGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InheritanceGroupBox.Location = New System.Drawing.Point(11, 223)
        Me.InheritanceGroupBox.Name = "GroupBox3"
        Me.InheritanceGroupBox.Size = New System.Drawing.Size(651, 42)
        Me.InheritanceGroupBox.TabIndex = 14
        Me.InheritanceGroupBox.TabStop = False
        Me.InheritanceGroupBox.Text = "Access Control Type:"
        '
        'InheritRadioButton
        '
        Me.InheritRadioButton.AutoSize = True
        Me.InheritRadioButton.Location = New System.Drawing.Point(116, 17)
        Me.InheritRadioButton.Name = "rdobtnDeny"
        Me.InheritRadioButton.Size = New System.Drawing.Size(50, 17)
        Me.InheritRadioButton.TabIndex = 7
        Me.InheritRadioButton.TabStop = True
        Me.InheritRadioButton.Text = "&Deny"
        Me.InheritRadioButton.UseVisualStyleBackColor = True
        '
        'NoInheritRadioButton
        '
        Me.NoInheritRadioButton.AutoSize = True
        Me.NoInheritRadioButton.Location = New System.Drawing.Point(38, 17)
        Me.NoInheritRadioButton.Name = "rdobtnAllow"
        Me.NoInheritRadioButton.Size = New System.Drawing.Size(50, 17)
        Me.NoInheritRadioButton.TabIndex = 6
        Me.NoInheritRadioButton.TabStop = True
        Me.NoInheritRadioButton.Text = "&Allow"
        Me.NoInheritRadioButton.UseVisualStyleBackColor = True
        '
        'PermissionsGroupBox
        '
        Me.PermissionsGroupBox.Controls.Add(Me.FolderTree)
        Me.PermissionsGroupBox.Controls.Add(Me.FolderTreeView)
        Me.PermissionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PermissionsGroupBox.Location = New System.Drawing.Point(8, 6)
        Me.PermissionsGroupBox.Name = "GroupBox4"
        Me.PermissionsGroupBox.Size = New System.Drawing.Size(657, 211)
        Me.PermissionsGroupBox.TabIndex = 16
        Me.PermissionsGroupBox.TabStop = False
        Me.PermissionsGroupBox.Text = "Permissions"
        '
        'FolderTree
        '
        Me.FolderTree.CheckBoxes = True
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.Location = New System.Drawing.Point(3, 16)
        Me.FolderTree.Name = "trvchkPermissions"
        Node0.Name = "Node0"
        Node0.Text = "Full Control"
        Node2.Name = "Node1"
        Node2.Text = "Modify"
        Node3.Name = "Node2"
        Node3.Text = "Read and Execute (List folder contents)"
        Node4.Name = "Node3"
        Node4.Text = "Read"
        Node5.Name = "Node4"
        Node5.Text = "Write"
        Node6.Name = "Node6"
        Node6.Text = "Traverse Folder/Execute File"
        Node7.Name = "Node9"
        Node7.Text = "List Folder/Read Data"
        Node8.Name = "Node10"
        Node8.Text = "Read Attributes"
        Node9.Name = "Node11"
        Node9.Text = "Read Extended Attributes"
        Node10.Name = "Node12"
        Node10.Text = "Create Files/Write Data"
        Node11.Name = "Node13"
        Node11.Text = "Create Folders/Append Data"
        Node12.Name = "Node14"
        Node12.Text = "Write Attributes"
        Node13.Name = "Node15"
        Node13.Text = "Write Extended Attributes"
        Node14.Name = "Node16"
        Node14.Text = "Delete Subfolders and Files"
        Node15.Name = "Node17"
        Node15.Text = "Delete"
        Node16.Name = "Node18"
        Node16.Text = "Read Permissions"
        Node17.Name = "Node19"
        Node17.Text = "Change Permissions"
        Node18.Name = "Node20"
        Node18.Text = "Take Ownership"
        Node1.Name = "Node5"
        Node1.Text = "Advanced Permissions"
        Me.FolderTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {Node0, Node2, Node3, Node4, Node5, Node1})
        Me.FolderTree.Size = New System.Drawing.Size(651, 192)
        Me.FolderTree.TabIndex = 16
        '
        'FolderTreeView
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(0, 201)
        Me.FolderTreeView.Name = "trvPermissions"
        Node19.Name = "Node0"
        Node19.Tag = "F1"
        Node19.Text = "Full Control"
        Node20.Name = "Node2"
        Node20.Tag = "b2"
        Node20.Text = "Modify"
        Node21.Name = "Node3"
        Node21.Tag = "b3"
        Node21.Text = "Read and Execute (List folder contents)"
        Node22.Name = "Node7"
        Node22.Tag = "b6"
        Node22.Text = "Read"
        Node23.Name = "Node8"
        Node23.Tag = "b7"
        Node23.Text = "Write"
        Node24.Name = "Node11"
        Node24.Tag = "a2"
        Node24.Text = "Traverse Folder/Execute File"
        Node25.Name = "Node12"
        Node25.Tag = "a3"
        Node25.Text = "List Folder/Read Data"
        Node26.Name = "Node13"
        Node26.Tag = "a4"
        Node26.Text = "Read Attributes"
        Node27.Name = "Node14"
        Node27.Tag = "a5"
        Node27.Text = "Read Extended Attributes"
        Node28.Name = "Node15"
        Node28.Tag = "a6"
        Node28.Text = "Create Files/Write Data"
        Node29.Name = "Node16"
        Node29.Tag = "a7"
        Node29.Text = "Create Folders/Append Data"
        Node30.Name = "Node17"
        Node30.Tag = "a8"
        Node30.Text = "Write Attributes"
        Node31.Name = "Node18"
        Node31.Tag = "a9"
        Node31.Text = "Write Extended Attributes"
        Node32.Name = "Node19"
        Node32.Tag = "a10"
        Node32.Text = "Delete Subfolders and Files"
        Node33.Name = "Node20"
        Node33.Tag = "a11"
        Node33.Text = "Delete"
        Node34.Name = "Node21"
        Node34.Tag = "a12"
        Node34.Text = "Read Permissions"
        Node35.Name = "Node22"
        Node35.Tag = "a13"
        Node35.Text = "Change Permissions"
        Node36.Name = "Node23"
        Node36.Tag = "a14"
        Node36.Text = "Take Ownership"
        Node37.Name = "AdvPermNode"
        Node37.Tag = "RootNode2"
        Node37.Text = "Advanced Permissions"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {Node19, Node20, Node21, Node22, Node23, Node37})
        Me.FolderTreeView.Size = New System.Drawing.Size(28, 10)
        Me.FolderTreeView.TabIndex = 15
        Me.FolderTreeView.Visible = False
        '
        'IconPicture
        '
        Me.IconPicture.BackColor = System.Drawing.Color.White
        Me.IconPicture.Dock = System.Windows.Forms.DockStyle.Top
        Me.IconPicture.Location = New System.Drawing.Point(0, 0)
        Me.IconPicture.Name = "PictureBox1"
        Me.IconPicture.Size = New System.Drawing.Size(677, 76)
        Me.IconPicture.TabIndex = 12
        Me.IconPicture.TabStop = False
        '
        'ValidationToolTip
        '
        Me.ValidationToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'ProgressPanel
        '
        Me.ProgressPanel.Controls.Add(Me.ProgressLabel)
        Me.ProgressPanel.Controls.Add(Me.LogTextBox)
        Me.ProgressPanel.Location = New System.Drawing.Point(0, 88)
        Me.ProgressPanel.Name = "PnlshowReport"
        Me.ProgressPanel.Size = New System.Drawing.Size(674, 333)
        Me.ProgressPanel.TabIndex = 167
        '
        'ProgressLabel
        '
        Me.ProgressLabel.AutoSize = True
        Me.ProgressLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgressLabel.Location = New System.Drawing.Point(6, 8)
        Me.ProgressLabel.Name = "Label9"
        Me.ProgressLabel.Size = New System.Drawing.Size(118, 13)
        Me.ProgressLabel.TabIndex = 165
        Me.ProgressLabel.Text = "Selection Summary:"
        '
        'LogTextBox
        '
        Me.LogTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.LogTextBox.Location = New System.Drawing.Point(9, 24)
        Me.LogTextBox.Name = "SummaryRichTextBox"
        Me.LogTextBox.ReadOnly = True
        Me.LogTextBox.Size = New System.Drawing.Size(660, 299)
        Me.LogTextBox.TabIndex = 164
        Me.LogTextBox.Text = ""
        '
        'fraSummary
        '
        Me.fraSummary.BackColor = System.Drawing.SystemColors.Control
        Me.fraSummary.Controls.Add(Me.OptionsTextBox)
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
        Me.fraSummary.TabIndex = 176
        '
        'OptionsTextBox
        '
        Me.OptionsTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.OptionsTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.OptionsTextBox.Location = New System.Drawing.Point(11, 83)
        Me.OptionsTextBox.Name = "SummaryRichTxtBox"
        Me.OptionsTextBox.ReadOnly = True
        Me.OptionsTextBox.Size = New System.Drawing.Size(654, 252)
        Me.OptionsTextBox.TabIndex = 128
        Me.OptionsTextBox.Text = ""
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
        'pnlReportName
        '
        Me.pnlReportName.Controls.Add(Me.btnSavetemplate)
        Me.pnlReportName.Controls.Add(Me.lblSelected)
        Me.pnlReportName.Controls.Add(Me.btnScheduleInfo)
        Me.pnlReportName.Controls.Add(Me.btnRunnowInfo)
        Me.pnlReportName.Controls.Add(Me.rdobtnGrantnow)
        Me.pnlReportName.Controls.Add(Me.rdobtnSchedulelater)
        Me.pnlReportName.Controls.Add(Me.grpSchedulelater)
        Me.pnlReportName.Location = New System.Drawing.Point(0, 86)
        Me.pnlReportName.Name = "pnlReportName"
        Me.pnlReportName.Size = New System.Drawing.Size(674, 333)
        Me.pnlReportName.TabIndex = 177
        '
        'btnSavetemplate
        '
        Me.btnSavetemplate.Location = New System.Drawing.Point(127, 13)
        Me.btnSavetemplate.Name = "btnSavetemplate"
        Me.btnSavetemplate.Size = New System.Drawing.Size(116, 23)
        Me.btnSavetemplate.TabIndex = 178
        Me.btnSavetemplate.Text = "&Save As Template..."
        Me.btnSavetemplate.UseVisualStyleBackColor = True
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
        Me.lblSelected.TabIndex = 177
        Me.lblSelected.Visible = False
        '
        'btnScheduleInfo
        '
        Me.btnScheduleInfo.AutoSize = True
        Me.btnScheduleInfo.BackColor = System.Drawing.SystemColors.Control
        Me.btnScheduleInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnScheduleInfo.FlatAppearance.BorderSize = 0
        Me.btnScheduleInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnScheduleInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnScheduleInfo.Image = CType(resources.GetObject("btnScheduleInfo.Image"), System.Drawing.Image)
        Me.btnScheduleInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnScheduleInfo.Location = New System.Drawing.Point(87, 43)
        Me.btnScheduleInfo.Name = "btnScheduleInfo"
        Me.btnScheduleInfo.Size = New System.Drawing.Size(22, 22)
        Me.btnScheduleInfo.TabIndex = 173
        Me.btnScheduleInfo.UseVisualStyleBackColor = False
        '
        'btnRunnowInfo
        '
        Me.btnRunnowInfo.AutoSize = True
        Me.btnRunnowInfo.BackColor = System.Drawing.SystemColors.Control
        Me.btnRunnowInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRunnowInfo.FlatAppearance.BorderSize = 0
        Me.btnRunnowInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnRunnowInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRunnowInfo.Image = CType(resources.GetObject("btnRunnowInfo.Image"), System.Drawing.Image)
        Me.btnRunnowInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnRunnowInfo.Location = New System.Drawing.Point(88, 15)
        Me.btnRunnowInfo.Name = "btnRunnowInfo"
        Me.btnRunnowInfo.Size = New System.Drawing.Size(22, 22)
        Me.btnRunnowInfo.TabIndex = 172
        Me.btnRunnowInfo.UseVisualStyleBackColor = False
        '
        'rdobtnGrantnow
        '
        Me.rdobtnGrantnow.AutoSize = True
        Me.rdobtnGrantnow.Location = New System.Drawing.Point(16, 14)
        Me.rdobtnGrantnow.Name = "rdobtnGrantnow"
        Me.rdobtnGrantnow.Size = New System.Drawing.Size(71, 17)
        Me.rdobtnGrantnow.TabIndex = 6
        Me.rdobtnGrantnow.Text = "Run now "
        Me.rdobtnGrantnow.UseVisualStyleBackColor = True
        '
        'rdobtnSchedulelater
        '
        Me.rdobtnSchedulelater.AutoSize = True
        Me.rdobtnSchedulelater.Location = New System.Drawing.Point(16, 45)
        Me.rdobtnSchedulelater.Name = "rdobtnSchedulelater"
        Me.rdobtnSchedulelater.Size = New System.Drawing.Size(68, 17)
        Me.rdobtnSchedulelater.TabIndex = 5
        Me.rdobtnSchedulelater.Text = "Run later"
        Me.rdobtnSchedulelater.UseVisualStyleBackColor = True
        '
        'grpSchedulelater
        '
        Me.grpSchedulelater.Controls.Add(Me.FrmScheduleInfo3)
        Me.grpSchedulelater.Controls.Add(Me.FrmScheduleInfo0)
        Me.grpSchedulelater.Controls.Add(Me.FrmScheduleInfo1)
        Me.grpSchedulelater.Controls.Add(Me.FrmScheduleInfo4)
        Me.grpSchedulelater.Controls.Add(Me.FrmScheduleInfo2)
        Me.grpSchedulelater.Controls.Add(Me.Frame10)
        Me.grpSchedulelater.Controls.Add(Me.TxtTaskName)
        Me.grpSchedulelater.Controls.Add(Me.Label14)
        Me.grpSchedulelater.Controls.Add(Me.dtpStartTime)
        Me.grpSchedulelater.Controls.Add(Me.cmdAdvanced)
        Me.grpSchedulelater.Controls.Add(Me.cmdSetpassword)
        Me.grpSchedulelater.Controls.Add(Me.txtRunas)
        Me.grpSchedulelater.Controls.Add(Me.cboScheduleTask)
        Me.grpSchedulelater.Controls.Add(Me.lblStartTime)
        Me.grpSchedulelater.Controls.Add(Me.Label26)
        Me.grpSchedulelater.Controls.Add(Me.lblScheduledTask)
        Me.grpSchedulelater.Location = New System.Drawing.Point(28, 71)
        Me.grpSchedulelater.Name = "grpSchedulelater"
        Me.grpSchedulelater.Size = New System.Drawing.Size(637, 216)
        Me.grpSchedulelater.TabIndex = 4
        Me.grpSchedulelater.TabStop = False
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
        Me.FrmScheduleInfo3.Size = New System.Drawing.Size(391, 97)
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
        Me.FrmScheduleInfo1.Size = New System.Drawing.Size(391, 97)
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
        Me.Label20.TabIndex = 103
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
        Me.FrmScheduleInfo4.Size = New System.Drawing.Size(391, 97)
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
        Me.FrmScheduleInfo2.Size = New System.Drawing.Size(375, 97)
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
        Me.OptThe.TabIndex = 91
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
        Me.cboWeek.TabIndex = 92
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
        Me.TxtTaskName.Location = New System.Drawing.Point(115, 13)
        Me.TxtTaskName.MaxLength = 30
        Me.TxtTaskName.Name = "TxtTaskName"
        Me.TxtTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtTaskName.Size = New System.Drawing.Size(304, 21)
        Me.TxtTaskName.TabIndex = 25
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(30, 16)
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
        Me.dtpStartTime.Location = New System.Drawing.Point(318, 82)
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
        Me.cmdAdvanced.Location = New System.Drawing.Point(430, 82)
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
        Me.cmdSetpassword.Location = New System.Drawing.Point(430, 49)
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
        Me.txtRunas.Location = New System.Drawing.Point(115, 50)
        Me.txtRunas.MaxLength = 0
        Me.txtRunas.Name = "txtRunas"
        Me.txtRunas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRunas.Size = New System.Drawing.Size(304, 21)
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
        Me.cboScheduleTask.Location = New System.Drawing.Point(115, 82)
        Me.cboScheduleTask.Name = "cboScheduleTask"
        Me.cboScheduleTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScheduleTask.Size = New System.Drawing.Size(138, 21)
        Me.cboScheduleTask.TabIndex = 122
        '
        'lblStartTime
        '
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.BackColor = System.Drawing.Color.Transparent
        Me.lblStartTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStartTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStartTime.Location = New System.Drawing.Point(258, 84)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStartTime.Size = New System.Drawing.Size(58, 13)
        Me.lblStartTime.TabIndex = 124
        Me.lblStartTime.Text = "S&tart time:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(30, 54)
        Me.Label26.Name = "Label26"
        Me.Label26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label26.Size = New System.Drawing.Size(45, 13)
        Me.Label26.TabIndex = 123
        Me.Label26.Text = "Run As:"
        '
        'lblScheduledTask
        '
        Me.lblScheduledTask.AutoSize = True
        Me.lblScheduledTask.BackColor = System.Drawing.Color.Transparent
        Me.lblScheduledTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScheduledTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScheduledTask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScheduledTask.Location = New System.Drawing.Point(30, 86)
        Me.lblScheduledTask.Name = "lblScheduledTask"
        Me.lblScheduledTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScheduledTask.Size = New System.Drawing.Size(79, 13)
        Me.lblScheduledTask.TabIndex = 121
        Me.lblScheduledTask.Text = "&Schedule Task:"
        '
        'GrantPermissionWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me.pnlReportName)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.fraSummary)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.ProgressPanel)
        Me.Controls.Add(Me.AccountLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.IconPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGrantPermissionWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Grant Permissions Wizard"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.FilterPanel.ResumeLayout(False)
        Me.FilterPanel.PerformLayout()
        Me.TreePanel.ResumeLayout(False)
        Me.TreePanel.PerformLayout()
        Me.AccountsPanel.ResumeLayout(False)
        Me.AccountsPanel.PerformLayout()
        Me.DetailsPanel.ResumeLayout(False)
        Me.DetailsPanel.PerformLayout()
        Me.InheritanceGroupBox.ResumeLayout(False)
        Me.InheritanceGroupBox.PerformLayout()
        Me.PermissionsGroupBox.ResumeLayout(False)
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProgressPanel.ResumeLayout(False)
        Me.ProgressPanel.PerformLayout()
        Me.fraSummary.ResumeLayout(False)
        Me.fraSummary.PerformLayout()
        Me.pnlReportName.ResumeLayout(False)
        Me.pnlReportName.PerformLayout()
        Me.grpSchedulelater.ResumeLayout(False)
        Me.grpSchedulelater.PerformLayout()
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
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents lblExampleAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents lblReportType As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblTaskName As System.Windows.Forms.Label
    Friend WithEvents lblRunAs As System.Windows.Forms.Label
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents btnSavetemplate As System.Windows.Forms.Button
    Friend WithEvents lblSelected As System.Windows.Forms.Label
    Friend WithEvents btnScheduleInfo As System.Windows.Forms.Button
    Friend WithEvents btnRunnowInfo As System.Windows.Forms.Button
    Friend WithEvents rdobtnGrantnow As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnSchedulelater As System.Windows.Forms.RadioButton
    Friend WithEvents grpSchedulelater As System.Windows.Forms.GroupBox
    Friend WithEvents FrmScheduleInfo3 As System.Windows.Forms.GroupBox
    Friend WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents FrmScheduleInfo0 As System.Windows.Forms.GroupBox
    Friend WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblEvery As System.Windows.Forms.Label
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents FrmScheduleInfo1 As System.Windows.Forms.GroupBox
    Friend WithEvents UDWeek As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkday1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkday0 As System.Windows.Forms.CheckBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents FrmScheduleInfo4 As System.Windows.Forms.GroupBox
    Friend WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents FrmScheduleInfo2 As System.Windows.Forms.GroupBox
    Friend WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdMonths As System.Windows.Forms.Button
    Friend WithEvents OptDay As System.Windows.Forms.RadioButton
    Friend WithEvents OptThe As System.Windows.Forms.RadioButton
    Friend WithEvents cboWeek As System.Windows.Forms.ComboBox
    Friend WithEvents cboday As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtTaskName As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
    Friend WithEvents cmdSetpassword As System.Windows.Forms.Button
    Friend WithEvents txtRunas As System.Windows.Forms.TextBox
    Friend WithEvents cboScheduleTask As System.Windows.Forms.ComboBox
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents lblScheduledTask As System.Windows.Forms.Label
End Class
End Namespace
