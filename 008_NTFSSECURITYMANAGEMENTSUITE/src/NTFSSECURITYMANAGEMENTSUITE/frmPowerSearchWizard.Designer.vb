Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPowerSearchWizard))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List Folder Contents)")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read,Write and Execute")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Full Control")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modify")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read and Execute (List Folder Contents)")
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read,Write and Execute")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read")
        Dim TreeNode39 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write")
        Dim TreeNode40 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Traverse Folder / Execute File")
        Dim TreeNode41 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List Folder / Read Data")
        Dim TreeNode42 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Attributes")
        Dim TreeNode43 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Extended Attributes")
        Dim TreeNode44 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Files / Write Data")
        Dim TreeNode45 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Create Folders / Append Data")
        Dim TreeNode46 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Attributes")
        Dim TreeNode47 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Write Extended Attributes")
        Dim TreeNode48 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete Subfolders and Files")
        Dim TreeNode49 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Delete")
        Dim TreeNode50 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Read Permissions")
        Dim TreeNode51 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Change Permissions")
        Dim TreeNode52 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Take Ownership")
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.GridFolderList = New System.Windows.Forms.DataGridView()
        Me.LabelSearchStatus = New System.Windows.Forms.Label()
        Me.ButtonNextStep = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.ScanButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ScopeComboBox = New System.Windows.Forms.ComboBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.ApplyPermissionsCheckBox = New System.Windows.Forms.CheckBox()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HeaderToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.FieldToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.PermissionsPanel = New System.Windows.Forms.Panel()
        Me.InheritedOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.ScopeGroupBox = New System.Windows.Forms.GroupBox()
        Me.SubfoldersRadioButton = New System.Windows.Forms.RadioButton()
        Me.FilesRadioButton = New System.Windows.Forms.RadioButton()
        Me.FoldersRadioButton = New System.Windows.Forms.RadioButton()
        Me.IncludeSubfoldersCheckBox = New System.Windows.Forms.CheckBox()
        Me.IncludeFilesCheckBox = New System.Windows.Forms.CheckBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.PermissionTreeView = New System.Windows.Forms.TreeView()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.AllFoldersRadioButton = New System.Windows.Forms.RadioButton()
        Me.SelectedFoldersRadioButton = New System.Windows.Forms.RadioButton()
        Me.AccountsPanel = New System.Windows.Forms.Panel()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.ExcludeTextBox = New System.Windows.Forms.TextBox()
        Me.ResultCountLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FooterLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel()
        Me.GridSearchResults = New System.Windows.Forms.DataGridView()
        Me.LabelRecordCount = New System.Windows.Forms.Label()
        Me.RtbSearchCriteria = New System.Windows.Forms.RichTextBox()
        Me.CheckIncludeInherited = New System.Windows.Forms.CheckBox()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DetailLabel = New System.Windows.Forms.Label()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.AccountComboBox = New System.Windows.Forms.ComboBox()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.AccountTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SidebarPictureBox = New System.Windows.Forms.PictureBox()
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox()
        Me.TipToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.FilterPanel = New System.Windows.Forms.Panel()
        Me.ReadOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.DateGroupBox = New System.Windows.Forms.GroupBox()
        Me.DenyCheckBox = New System.Windows.Forms.CheckBox()
        Me.SinceRadioButton = New System.Windows.Forms.RadioButton()
        Me.BeforeRadioButton = New System.Windows.Forms.RadioButton()
        Me.BetweenRadioButton = New System.Windows.Forms.RadioButton()
        Me.OwnerCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupCheckBox = New System.Windows.Forms.CheckBox()
        Me.TrusteeGroupBox = New System.Windows.Forms.GroupBox()
        Me.TrusteeTreeView = New System.Windows.Forms.TreeView()
        Me.PreviewPanel = New System.Windows.Forms.Panel()
        Me.RtbSearchDetails = New System.Windows.Forms.RichTextBox()
        Me.ShowInheritedCheckBox = New System.Windows.Forms.CheckBox()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.ExplicitGroupBox = New System.Windows.Forms.GroupBox()
        Me.ExplicitRadioButton = New System.Windows.Forms.RadioButton()
        Me.InheritedRadioButton = New System.Windows.Forms.RadioButton()
        Me.NoneRadioButton = New System.Windows.Forms.RadioButton()
        Me.UnknownRadioButton = New System.Windows.Forms.RadioButton()
        Me.SystemCheckBox = New System.Windows.Forms.CheckBox()
        Me.AuditCheckBox = New System.Windows.Forms.CheckBox()
        Me.AuditGroupBox = New System.Windows.Forms.GroupBox()
        Me.AuditTreeView = New System.Windows.Forms.TreeView()
        Me.SecurityTreeView = New System.Windows.Forms.TreeView()
        Me.OwnRadioButton = New System.Windows.Forms.RadioButton()
        Me.ParentRadioButton = New System.Windows.Forms.RadioButton()
        Me.GroupPermissionType = New System.Windows.Forms.GroupBox()
        Me.AllowRadioButton = New System.Windows.Forms.RadioButton()
        Me.DenyRadioButton = New System.Windows.Forms.RadioButton()
        Me.pnlACLAccountsSelection = New System.Windows.Forms.Panel()
        Me.PnlSearchOptions = New System.Windows.Forms.Panel()
        Me.CheckDenyPermissions = New System.Windows.Forms.CheckBox()
        Me.CheckAuditPermissions = New System.Windows.Forms.CheckBox()
        Me.RadioAllPermissions = New System.Windows.Forms.RadioButton()
        Me.RadioSpecificPermissions = New System.Windows.Forms.RadioButton()
        Me.PnlPermissionOptions = New System.Windows.Forms.Panel()
        Me.GroupAccountFilter = New System.Windows.Forms.GroupBox()
        Me.GridAccountList = New System.Windows.Forms.DataGridView()
        Me.LabelFolderCount = New System.Windows.Forms.Label()
        Me.ButtonAddAccount = New System.Windows.Forms.Button()
        Me.lvwACLSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ButtonRemoveAccount = New System.Windows.Forms.Button()
        Me.ButtonClearAccounts = New System.Windows.Forms.Button()
        Me.ButtonBrowseFolder = New System.Windows.Forms.Button()
        Me.LabelFolderPath = New System.Windows.Forms.Label()
        Me.LabelSearchPath = New System.Windows.Forms.Label()
        Me.LabelSelectedCount = New System.Windows.Forms.Label()
        Me.ButtonRemoveFolder = New System.Windows.Forms.Button()
        Me.ComboAccountProfiles = New System.Windows.Forms.ComboBox()
        Me.ButtonSaveProfile = New System.Windows.Forms.Button()
        Me.ButtonLoadProfile = New System.Windows.Forms.Button()
        Me.TextSearchFilter = New System.Windows.Forms.TextBox()
        Me.GroupSearchScope = New System.Windows.Forms.GroupBox()
        Me.RadioApplyToFolders = New System.Windows.Forms.RadioButton()
        Me.RadioApplyToFiles = New System.Windows.Forms.RadioButton()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.RadioOtherPermissions = New System.Windows.Forms.RadioButton()
        Me.RtbSearchSummary = New System.Windows.Forms.RichTextBox()
        Me.pnlFolders.SuspendLayout()
        CType(Me.GridFolderList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PermissionsPanel.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        Me.ScopeGroupBox.SuspendLayout()
        Me.OptionsGroupBox.SuspendLayout()
        Me.AccountsPanel.SuspendLayout()
        Me.pnlAccountsSelection.SuspendLayout()
        CType(Me.GridSearchResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SidebarPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.DateGroupBox.SuspendLayout()
        Me.TrusteeGroupBox.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        Me.ExplicitGroupBox.SuspendLayout()
        Me.AuditGroupBox.SuspendLayout()
        Me.GroupPermissionType.SuspendLayout()
        Me.pnlACLAccountsSelection.SuspendLayout()
        Me.PnlSearchOptions.SuspendLayout()
        Me.PnlPermissionOptions.SuspendLayout()
        Me.GroupAccountFilter.SuspendLayout()
        CType(Me.GridAccountList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSearchScope.SuspendLayout()
        Me.SuspendLayout()
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.BackColor = System.Drawing.Color.White
        Me.SubtitleLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubtitleLabel.Location = New System.Drawing.Point(20, 22)
        Me.SubtitleLabel.Name = "lblDescription"
        Me.SubtitleLabel.Size = New System.Drawing.Size(599, 70)
        Me.SubtitleLabel.TabIndex = 15
        Me.SubtitleLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(5, 1)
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
        Me.cmdClose.Location = New System.Drawing.Point(595, 471)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "C&ancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(437, 471)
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
        Me.cmdCancel.Location = New System.Drawing.Point(516, 471)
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
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 464)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(697, 3)
        Me.ButtonLayoutPanel.TabIndex = 17
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me.GridFolderList)
        Me.pnlFolders.Controls.Add(Me.LabelSearchStatus)
        Me.pnlFolders.Controls.Add(Me.ButtonNextStep)
        Me.pnlFolders.Controls.Add(Me.ExportButton)
        Me.pnlFolders.Controls.Add(Me.ScanButton)
        Me.pnlFolders.Controls.Add(Me.Label2)
        Me.pnlFolders.Controls.Add(Me.ScopeComboBox)
        Me.pnlFolders.Controls.Add(Me.SaveButton)
        Me.pnlFolders.Controls.Add(Me.ApplyPermissionsCheckBox)
        Me.pnlFolders.Controls.Add(Me.AddServer)
        Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.pnlFolders.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.pnlFolders.Controls.Add(Me.chkSelectAllFolders)
        Me.pnlFolders.Controls.Add(Me.cmdEditFolderSettings)
        Me.pnlFolders.Controls.Add(Me.txtFolderPath)
        Me.pnlFolders.Controls.Add(Me.cmdAddFolder)
        Me.pnlFolders.Controls.Add(Me.lvwFolders)
        Me.pnlFolders.Controls.Add(Me.Label1)
        Me.pnlFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFolders.Location = New System.Drawing.Point(0, 99)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlFolders.Size = New System.Drawing.Size(674, 371)
        Me.pnlFolders.TabIndex = 87
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'GridFolderList
        '
        Me.GridFolderList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridFolderList.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridFolderList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridFolderList.DefaultCellStyle = DataGridViewCellStyle5
        Me.GridFolderList.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridFolderList.Location = New System.Drawing.Point(8, 7)
        Me.GridFolderList.Name = "grdFolders"
        Me.GridFolderList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridFolderList.Size = New System.Drawing.Size(660, 306)
        Me.GridFolderList.TabIndex = 188
        '
        'LabelSearchStatus
        '
        Me.LabelSearchStatus.AutoSize = True
        Me.LabelSearchStatus.Location = New System.Drawing.Point(5, 46)
        Me.LabelSearchStatus.Name = "lblExampleShare"
        Me.LabelSearchStatus.Size = New System.Drawing.Size(165, 14)
        Me.LabelSearchStatus.TabIndex = 187
        Me.LabelSearchStatus.Text = "e.g., \\Server01.example or \\Server01.example\Test folder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'ButtonNextStep
        '
        Me.ButtonNextStep.Location = New System.Drawing.Point(561, 341)
        Me.ButtonNextStep.Name = "btnCustomize"
        Me.ButtonNextStep.Size = New System.Drawing.Size(107, 26)
        Me.ButtonNextStep.TabIndex = 186
        Me.ButtonNextStep.Text = "C&ustomize reports"
        Me.ButtonNextStep.UseVisualStyleBackColor = True
        Me.ButtonNextStep.Visible = False
        '
        'ExportButton
        '
        Me.ExportButton.Enabled = False
        Me.ExportButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportButton.Location = New System.Drawing.Point(561, 313)
        Me.ExportButton.Name = "btnSearchPattern"
        Me.ExportButton.Size = New System.Drawing.Size(107, 26)
        Me.ExportButton.TabIndex = 185
        Me.ExportButton.Text = "Set Search &Pattern"
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'ScanButton
        '
        Me.ScanButton.AutoSize = True
        Me.ScanButton.BackColor = System.Drawing.SystemColors.Control
        Me.ScanButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScanButton.FlatAppearance.BorderSize = 0
        Me.ScanButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ScanButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ScanButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ScanButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ScanButton.Location = New System.Drawing.Point(430, 34)
        Me.ScanButton.Name = "cmdShareProfileInfo"
        Me.ScanButton.Size = New System.Drawing.Size(22, 22)
        Me.ScanButton.TabIndex = 168
        Me.ScanButton.UseVisualStyleBackColor = False
        Me.ScanButton.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(23, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 167
        Me.Label2.Text = "Scan Profile (Shares):"
        Me.Label2.Visible = False
        '
        'ScopeComboBox
        '
        Me.ScopeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScopeComboBox.FormattingEnabled = True
        Me.ScopeComboBox.Location = New System.Drawing.Point(140, 34)
        Me.ScopeComboBox.Name = "cboSavedShareProfiles"
        Me.ScopeComboBox.Size = New System.Drawing.Size(281, 22)
        Me.ScopeComboBox.TabIndex = 166
        Me.ScopeComboBox.Visible = False
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(604, 138)
        Me.SaveButton.Name = "cmdRemove"
        Me.SaveButton.Size = New System.Drawing.Size(64, 23)
        Me.SaveButton.TabIndex = 77
        Me.SaveButton.Text = "Re&move"
        Me.SaveButton.UseVisualStyleBackColor = True
        Me.SaveButton.Visible = False
        '
        'ApplyPermissionsCheckBox
        '
        Me.ApplyPermissionsCheckBox.AutoSize = True
        Me.ApplyPermissionsCheckBox.Location = New System.Drawing.Point(13, 339)
        Me.ApplyPermissionsCheckBox.Name = "chkFiles"
        Me.ApplyPermissionsCheckBox.Size = New System.Drawing.Size(191, 18)
        Me.ApplyPermissionsCheckBox.TabIndex = 76
        Me.ApplyPermissionsCheckBox.Text = "Include files &present inside folders"
        Me.ApplyPermissionsCheckBox.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(551, 22)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(117, 23)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "&Browse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        Me.AddServer.Visible = False
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(606, 102)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(63, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        Me.cmdImportFolderUNCPathFromFile.Visible = False
        '
        'chkHideIdenticalPermissions
        '
        Me.chkHideIdenticalPermissions.AutoSize = True
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(14, 318)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "Do not disp&lay files that have the same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        '
        'chkSelectAllFolders
        '
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(383, 292)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 10)
        Me.chkSelectAllFolders.TabIndex = 39
        Me.chkSelectAllFolders.Text = "&Select All"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        Me.chkSelectAllFolders.Visible = False
        '
        'cmdEditFolderSettings
        '
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(393, 316)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
        Me.cmdEditFolderSettings.TabIndex = 41
        Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = True
        Me.cmdEditFolderSettings.Visible = False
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
        Me.txtFolderPath.Location = New System.Drawing.Point(8, 23)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(471, 21)
        Me.txtFolderPath.TabIndex = 35
        Me.txtFolderPath.Visible = False
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(485, 22)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 36
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        Me.cmdAddFolder.Visible = False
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
        Me.lvwFolders.Size = New System.Drawing.Size(587, 242)
        Me.lvwFolders.TabIndex = 37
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
        Me.Label1.Location = New System.Drawing.Point(5, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Server name or Shared Folder path in UNC format:"
        Me.Label1.Visible = False
        '
        'PermissionsPanel
        '
        Me.PermissionsPanel.Controls.Add(Me.InheritedOnlyCheckBox)
        Me.PermissionsPanel.Controls.Add(Me.SummaryPanel)
        Me.PermissionsPanel.Location = New System.Drawing.Point(0, 99)
        Me.PermissionsPanel.Name = "pnlPermissions"
        Me.PermissionsPanel.Size = New System.Drawing.Size(674, 366)
        Me.PermissionsPanel.TabIndex = 163
        Me.PermissionsPanel.Tag = "permissions"
        '
        'InheritedOnlyCheckBox
        '
        Me.InheritedOnlyCheckBox.AutoSize = True
        Me.InheritedOnlyCheckBox.Location = New System.Drawing.Point(23, 347)
        Me.InheritedOnlyCheckBox.Name = "chkExactPerms"
        Me.InheritedOnlyCheckBox.Size = New System.Drawing.Size(347, 17)
        Me.InheritedOnlyCheckBox.TabIndex = 3
        Me.InheritedOnlyCheckBox.Text = "Show exact &match (folders/files that have exactly these permissions)"
        Me.InheritedOnlyCheckBox.UseVisualStyleBackColor = True
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Controls.Add(Me.ScopeGroupBox)
        Me.SummaryPanel.Controls.Add(Me.OptionsGroupBox)
        Me.SummaryPanel.Location = New System.Drawing.Point(8, 9)
        Me.SummaryPanel.Name = "pnlDACLPermissions"
        Me.SummaryPanel.Size = New System.Drawing.Size(657, 332)
        Me.SummaryPanel.TabIndex = 21
        '
        'ScopeGroupBox
        '
        Me.ScopeGroupBox.Controls.Add(Me.SubfoldersRadioButton)
        Me.ScopeGroupBox.Controls.Add(Me.FilesRadioButton)
        Me.ScopeGroupBox.Controls.Add(Me.FoldersRadioButton)
        Me.ScopeGroupBox.Controls.Add(Me.IncludeSubfoldersCheckBox)
        Me.ScopeGroupBox.Controls.Add(Me.IncludeFilesCheckBox)
        Me.ScopeGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ScopeGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.ScopeGroupBox.Name = "GroupBox3"
        Me.ScopeGroupBox.Size = New System.Drawing.Size(614, 67)
        Me.ScopeGroupBox.TabIndex = 14
        Me.ScopeGroupBox.TabStop = False
        Me.ScopeGroupBox.Text = "ACE Type"
        '
        'SubfoldersRadioButton
        '
        Me.SubfoldersRadioButton.AutoSize = True
        Me.SubfoldersRadioButton.Location = New System.Drawing.Point(377, 42)
        Me.SubfoldersRadioButton.Name = "optShowExplicit"
        Me.SubfoldersRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.SubfoldersRadioButton.TabIndex = 10
        Me.SubfoldersRadioButton.TabStop = True
        Me.SubfoldersRadioButton.Text = "Show &explicit only"
        Me.SubfoldersRadioButton.UseVisualStyleBackColor = True
        '
        'FilesRadioButton
        '
        Me.FilesRadioButton.AutoSize = True
        Me.FilesRadioButton.Location = New System.Drawing.Point(252, 42)
        Me.FilesRadioButton.Name = "optShowInherited"
        Me.FilesRadioButton.Size = New System.Drawing.Size(117, 17)
        Me.FilesRadioButton.TabIndex = 9
        Me.FilesRadioButton.TabStop = True
        Me.FilesRadioButton.Text = "Show &inherited only"
        Me.FilesRadioButton.UseVisualStyleBackColor = True
        '
        'FoldersRadioButton
        '
        Me.FoldersRadioButton.AutoSize = True
        Me.FoldersRadioButton.Location = New System.Drawing.Point(15, 42)
        Me.FoldersRadioButton.Name = "optShowBoth"
        Me.FoldersRadioButton.Size = New System.Drawing.Size(227, 17)
        Me.FoldersRadioButton.TabIndex = 8
        Me.FoldersRadioButton.TabStop = True
        Me.FoldersRadioButton.Text = "Show &both inherited and explicitly assigned"
        Me.FoldersRadioButton.UseVisualStyleBackColor = True
        '
        'IncludeSubfoldersCheckBox
        '
        Me.IncludeSubfoldersCheckBox.AutoSize = True
        Me.IncludeSubfoldersCheckBox.Location = New System.Drawing.Point(15, 17)
        Me.IncludeSubfoldersCheckBox.Name = "chkAllow"
        Me.IncludeSubfoldersCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.IncludeSubfoldersCheckBox.TabIndex = 4
        Me.IncludeSubfoldersCheckBox.Text = "&Allow"
        Me.IncludeSubfoldersCheckBox.UseVisualStyleBackColor = True
        '
        'IncludeFilesCheckBox
        '
        Me.IncludeFilesCheckBox.AutoSize = True
        Me.IncludeFilesCheckBox.Location = New System.Drawing.Point(87, 17)
        Me.IncludeFilesCheckBox.Name = "chkDeny"
        Me.IncludeFilesCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.IncludeFilesCheckBox.TabIndex = 5
        Me.IncludeFilesCheckBox.Text = "&Deny"
        Me.IncludeFilesCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.PermissionTreeView)
        Me.OptionsGroupBox.Controls.Add(Me.FolderTreeView)
        Me.OptionsGroupBox.Controls.Add(Me.AllFoldersRadioButton)
        Me.OptionsGroupBox.Controls.Add(Me.SelectedFoldersRadioButton)
        Me.OptionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptionsGroupBox.Location = New System.Drawing.Point(9, 79)
        Me.OptionsGroupBox.Name = "GroupBox1"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(613, 244)
        Me.OptionsGroupBox.TabIndex = 20
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "Permissions"
        '
        'PermissionTreeView
        '
        Me.PermissionTreeView.CheckBoxes = True
        Me.PermissionTreeView.Location = New System.Drawing.Point(19, 40)
        Me.PermissionTreeView.Name = "trvBasicPermissions"
        TreeNode1.Name = "Node0"
        TreeNode1.Tag = "F1"
        TreeNode1.Text = "Full Control"
        TreeNode2.Name = "Node2"
        TreeNode2.Tag = "b2"
        TreeNode2.Text = "Modify"
        TreeNode3.Name = "Node3"
        TreeNode3.Tag = "b3"
        TreeNode3.Text = "Read and Execute (List Folder Contents)"
        TreeNode4.Name = "Node4"
        TreeNode4.Tag = "b4"
        TreeNode4.Text = "Read,Write and Execute"
        TreeNode5.Name = "Node7"
        TreeNode5.Tag = "b6"
        TreeNode5.Text = "Read"
        TreeNode6.Name = "Node8"
        TreeNode6.Tag = "b7"
        TreeNode6.Text = "Write"
        Me.PermissionTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6})
        Me.PermissionTreeView.Size = New System.Drawing.Size(249, 200)
        Me.PermissionTreeView.TabIndex = 15
        '
        'FolderTreeView
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(309, 40)
        Me.FolderTreeView.Name = "trvAdvancedPermissions"
        TreeNode7.Name = "Node11"
        TreeNode7.Tag = "a2"
        TreeNode7.Text = "Traverse Folder / Execute File"
        TreeNode8.Name = "Node12"
        TreeNode8.Tag = "a3"
        TreeNode8.Text = "List Folder / Read Data"
        TreeNode9.Name = "Node13"
        TreeNode9.Tag = "a4"
        TreeNode9.Text = "Read Attributes"
        TreeNode10.Name = "Node14"
        TreeNode10.Tag = "a5"
        TreeNode10.Text = "Read Extended Attributes"
        TreeNode11.Name = "Node15"
        TreeNode11.Tag = "a6"
        TreeNode11.Text = "Create Files / Write Data"
        TreeNode12.Name = "Node16"
        TreeNode12.Tag = "a7"
        TreeNode12.Text = "Create Folders / Append Data"
        TreeNode13.Name = "Node17"
        TreeNode13.Tag = "a8"
        TreeNode13.Text = "Write Attributes"
        TreeNode14.Name = "Node18"
        TreeNode14.Tag = "a9"
        TreeNode14.Text = "Write Extended Attributes"
        TreeNode15.Name = "Node19"
        TreeNode15.Tag = "a10"
        TreeNode15.Text = "Delete Subfolders and Files"
        TreeNode16.Name = "Node20"
        TreeNode16.Tag = "a11"
        TreeNode16.Text = "Delete"
        TreeNode17.Name = "Node21"
        TreeNode17.Tag = "a12"
        TreeNode17.Text = "Read Permissions"
        TreeNode18.Name = "Node22"
        TreeNode18.Tag = "a13"
        TreeNode18.Text = "Change Permissions"
        TreeNode19.Name = "Node23"
        TreeNode19.Tag = "a14"
        TreeNode19.Text = "Take Ownership"
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
        Me.FolderTreeView.Size = New System.Drawing.Size(292, 200)
        Me.FolderTreeView.TabIndex = 15
        '
        'AllFoldersRadioButton
        '
        Me.AllFoldersRadioButton.AutoSize = True
        Me.AllFoldersRadioButton.Location = New System.Drawing.Point(291, 17)
        Me.AllFoldersRadioButton.Name = "optAdvPermission"
        Me.AllFoldersRadioButton.Size = New System.Drawing.Size(118, 17)
        Me.AllFoldersRadioButton.TabIndex = 19
        Me.AllFoldersRadioButton.TabStop = True
        Me.AllFoldersRadioButton.Text = "&Special Permissions"
        Me.AllFoldersRadioButton.UseVisualStyleBackColor = True
        '
        'SelectedFoldersRadioButton
        '
        Me.SelectedFoldersRadioButton.AutoSize = True
        Me.SelectedFoldersRadioButton.Location = New System.Drawing.Point(4, 17)
        Me.SelectedFoldersRadioButton.Name = "optBasicPermission"
        Me.SelectedFoldersRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.SelectedFoldersRadioButton.TabIndex = 18
        Me.SelectedFoldersRadioButton.TabStop = True
        Me.SelectedFoldersRadioButton.Text = "&Basic Permissions"
        Me.SelectedFoldersRadioButton.UseVisualStyleBackColor = True
        '
        'AccountsPanel
        '
        Me.AccountsPanel.Controls.Add(Me.SearchTextBox)
        Me.AccountsPanel.Controls.Add(Me.ExcludeTextBox)
        Me.AccountsPanel.Controls.Add(Me.ResultCountLabel)
        Me.AccountsPanel.Controls.Add(Me.StatusLabel)
        Me.AccountsPanel.Location = New System.Drawing.Point(0, 99)
        Me.AccountsPanel.Name = "pnlReportName"
        Me.AccountsPanel.Size = New System.Drawing.Size(674, 366)
        Me.AccountsPanel.TabIndex = 15
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(152, 64)
        Me.SearchTextBox.Name = "txtReportDecription"
        Me.SearchTextBox.Size = New System.Drawing.Size(371, 20)
        Me.SearchTextBox.TabIndex = 3
        '
        'ExcludeTextBox
        '
        Me.ExcludeTextBox.Location = New System.Drawing.Point(152, 30)
        Me.ExcludeTextBox.Name = "txtReportName"
        Me.ExcludeTextBox.Size = New System.Drawing.Size(241, 20)
        Me.ExcludeTextBox.TabIndex = 2
        '
        'ResultCountLabel
        '
        Me.ResultCountLabel.AutoSize = True
        Me.ResultCountLabel.Location = New System.Drawing.Point(41, 67)
        Me.ResultCountLabel.Name = "Label10"
        Me.ResultCountLabel.Size = New System.Drawing.Size(100, 13)
        Me.ResultCountLabel.TabIndex = 1
        Me.ResultCountLabel.Text = "Search Description:"
        Me.ResultCountLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(41, 33)
        Me.StatusLabel.Name = "Label11"
        Me.StatusLabel.Size = New System.Drawing.Size(75, 13)
        Me.StatusLabel.TabIndex = 0
        Me.StatusLabel.Text = "Search Name:"
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FooterLayoutPanel
        '
        Me.FooterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterLayoutPanel.ColumnCount = 1
        Me.FooterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.Location = New System.Drawing.Point(0, 95)
        Me.FooterLayoutPanel.Name = "TableLayoutPanel1"
        Me.FooterLayoutPanel.RowCount = 1
        Me.FooterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
        Me.FooterLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.FooterLayoutPanel.TabIndex = 164
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me.GridSearchResults)
        Me.pnlAccountsSelection.Controls.Add(Me.LabelRecordCount)
        Me.pnlAccountsSelection.Controls.Add(Me.RtbSearchCriteria)
        Me.pnlAccountsSelection.Controls.Add(Me.CheckIncludeInherited)
        Me.pnlAccountsSelection.Controls.Add(Me.RemoveButton)
        Me.pnlAccountsSelection.Controls.Add(Me.DescriptionLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.DetailLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.NoteLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.LoadButton)
        Me.pnlAccountsSelection.Controls.Add(Me.ResetButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AccountComboBox)
        Me.pnlAccountsSelection.Controls.Add(Me.FinishButton)
        Me.pnlAccountsSelection.Controls.Add(Me.BackButton)
        Me.pnlAccountsSelection.Controls.Add(Me.BrowseButton)
        Me.pnlAccountsSelection.Controls.Add(Me.NextButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AccountTextBox)
        Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 99)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 366)
        Me.pnlAccountsSelection.TabIndex = 165
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        'GridSearchResults
        '
        Me.GridSearchResults.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridSearchResults.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridSearchResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridSearchResults.DefaultCellStyle = DataGridViewCellStyle6
        Me.GridSearchResults.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridSearchResults.Location = New System.Drawing.Point(12, 9)
        Me.GridSearchResults.Name = "grdSelectedAccounts"
        Me.GridSearchResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridSearchResults.Size = New System.Drawing.Size(651, 327)
        Me.GridSearchResults.TabIndex = 205
        '
        'LabelRecordCount
        '
        Me.LabelRecordCount.AutoSize = True
        Me.LabelRecordCount.Location = New System.Drawing.Point(92, 35)
        Me.LabelRecordCount.Name = "lblExampleAccounts"
        Me.LabelRecordCount.Size = New System.Drawing.Size(298, 56)
        Me.LabelRecordCount.TabIndex = 204
        Me.LabelRecordCount.Text = resources.GetString("lblExampleAccounts.Text")
        Me.LabelRecordCount.Visible = False
        '
        'RtbSearchCriteria
        '
        Me.RtbSearchCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.RtbSearchCriteria.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtbSearchCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.RtbSearchCriteria.Location = New System.Drawing.Point(28, 350)
        Me.RtbSearchCriteria.Margin = New System.Windows.Forms.Padding(0)
        Me.RtbSearchCriteria.Multiline = False
        Me.RtbSearchCriteria.Name = "RichTextBox1"
        Me.RtbSearchCriteria.ReadOnly = True
        Me.RtbSearchCriteria.Size = New System.Drawing.Size(318, 20)
        Me.RtbSearchCriteria.TabIndex = 203
        Me.RtbSearchCriteria.Text = "Show folders/files only if all the above accounts are not present"
        Me.RtbSearchCriteria.Visible = False
        '
        'CheckIncludeInherited
        '
        Me.CheckIncludeInherited.AutoSize = True
        Me.CheckIncludeInherited.Location = New System.Drawing.Point(12, 350)
        Me.CheckIncludeInherited.Margin = New System.Windows.Forms.Padding(0)
        Me.CheckIncludeInherited.Name = "ChkShowExactAccount"
        Me.CheckIncludeInherited.Size = New System.Drawing.Size(15, 14)
        Me.CheckIncludeInherited.TabIndex = 202
        Me.CheckIncludeInherited.UseVisualStyleBackColor = True
        Me.CheckIncludeInherited.Visible = False
        '
        'RemoveButton
        '
        Me.RemoveButton.AutoSize = True
        Me.RemoveButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton.FlatAppearance.BorderSize = 0
        Me.RemoveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.RemoveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveButton.Location = New System.Drawing.Point(480, 66)
        Me.RemoveButton.Name = "Button1"
        Me.RemoveButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveButton.TabIndex = 171
        Me.RemoveButton.UseVisualStyleBackColor = False
        Me.RemoveButton.Visible = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(92, 40)
        Me.DescriptionLabel.Name = "Label5"
        Me.DescriptionLabel.Size = New System.Drawing.Size(154, 14)
        Me.DescriptionLabel.TabIndex = 170
        Me.DescriptionLabel.Text = "Accounts from domain/server:"
        Me.DescriptionLabel.Visible = False
        '
        'DetailLabel
        '
        Me.DetailLabel.AutoSize = True
        Me.DetailLabel.Location = New System.Drawing.Point(9, 10)
        Me.DetailLabel.Name = "Label7"
        Me.DetailLabel.Size = New System.Drawing.Size(83, 14)
        Me.DetailLabel.TabIndex = 169
        Me.DetailLabel.Text = "Account name :"
        Me.DetailLabel.Visible = False
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(21, 70)
        Me.NoteLabel.Name = "lblSpecifyAccountName"
        Me.NoteLabel.Size = New System.Drawing.Size(228, 14)
        Me.NoteLabel.TabIndex = 168
        Me.NoteLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.NoteLabel.Visible = False
        '
        'LoadButton
        '
        Me.LoadButton.Location = New System.Drawing.Point(573, 144)
        Me.LoadButton.Name = "cmdReset"
        Me.LoadButton.Size = New System.Drawing.Size(92, 23)
        Me.LoadButton.TabIndex = 167
        Me.LoadButton.Text = "Re&set"
        Me.LoadButton.UseVisualStyleBackColor = True
        Me.LoadButton.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(517, 7)
        Me.ResetButton.Name = "cmdBrowse"
        Me.ResetButton.Size = New System.Drawing.Size(148, 23)
        Me.ResetButton.TabIndex = 165
        Me.ResetButton.Text = "B&rowse and Select..."
        Me.ResetButton.UseVisualStyleBackColor = True
        Me.ResetButton.Visible = False
        '
        'AccountComboBox
        '
        Me.AccountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccountComboBox.FormattingEnabled = True
        Me.AccountComboBox.Location = New System.Drawing.Point(255, 66)
        Me.AccountComboBox.Name = "cboSavedUserProfiiles"
        Me.AccountComboBox.Size = New System.Drawing.Size(214, 22)
        Me.AccountComboBox.TabIndex = 158
        Me.AccountComboBox.Visible = False
        '
        'FinishButton
        '
        Me.FinishButton.Location = New System.Drawing.Point(573, 115)
        Me.FinishButton.Name = "cmdRemoveAccounts"
        Me.FinishButton.Size = New System.Drawing.Size(92, 23)
        Me.FinishButton.TabIndex = 164
        Me.FinishButton.Text = " Rem&ove"
        Me.FinishButton.UseVisualStyleBackColor = True
        Me.FinishButton.Visible = False
        '
        'BackButton
        '
        Me.BackButton.Location = New System.Drawing.Point(661, 309)
        Me.BackButton.Name = "cmdLoadLocalAccounts"
        Me.BackButton.Size = New System.Drawing.Size(10, 23)
        Me.BackButton.TabIndex = 163
        Me.BackButton.Text = " &Local Accounts..."
        Me.BackButton.UseVisualStyleBackColor = True
        Me.BackButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.AutoSize = True
        Me.BrowseButton.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseButton.FlatAppearance.BorderSize = 0
        Me.BrowseButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton.Location = New System.Drawing.Point(480, 36)
        Me.BrowseButton.Name = "cmdUserAcctInfo"
        Me.BrowseButton.Size = New System.Drawing.Size(22, 22)
        Me.BrowseButton.TabIndex = 152
        Me.BrowseButton.UseVisualStyleBackColor = False
        Me.BrowseButton.Visible = False
        '
        'NextButton
        '
        Me.NextButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.NextButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.NextButton.Location = New System.Drawing.Point(445, 7)
        Me.NextButton.Name = "cmdAdUserAccounts"
        Me.NextButton.Size = New System.Drawing.Size(65, 23)
        Me.NextButton.TabIndex = 151
        Me.NextButton.Text = "A&dd"
        Me.NextButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.NextButton.UseVisualStyleBackColor = True
        Me.NextButton.Visible = False
        '
        'AccountTextBox
        '
        Me.AccountTextBox.Location = New System.Drawing.Point(95, 7)
        Me.AccountTextBox.Name = "txtSpecifyAccountName"
        Me.AccountTextBox.Size = New System.Drawing.Size(345, 20)
        Me.AccountTextBox.TabIndex = 150
        Me.AccountTextBox.Visible = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 115)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 233)
        Me.lvwSelectedAccounts.TabIndex = 60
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
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(9, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Select Account"
        Me.Label4.Visible = False
        '
        'SidebarPictureBox
        '
        Me.SidebarPictureBox.BackColor = System.Drawing.Color.White
        Me.SidebarPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.SidebarPictureBox.Location = New System.Drawing.Point(625, 18)
        Me.SidebarPictureBox.Name = "PictureBox2"
        Me.SidebarPictureBox.Size = New System.Drawing.Size(49, 54)
        Me.SidebarPictureBox.TabIndex = 16
        Me.SidebarPictureBox.TabStop = False
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.BackColor = System.Drawing.Color.White
        Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(677, 93)
        Me.HeaderPictureBox.TabIndex = 12
        Me.HeaderPictureBox.TabStop = False
        '
        'FilterPanel
        '
        Me.FilterPanel.Controls.Add(Me.ReadOnlyCheckBox)
        Me.FilterPanel.Controls.Add(Me.OptionsPanel)
        Me.FilterPanel.Location = New System.Drawing.Point(0, 99)
        Me.FilterPanel.Name = "pnlSACL"
        Me.FilterPanel.Size = New System.Drawing.Size(674, 366)
        Me.FilterPanel.TabIndex = 166
        Me.FilterPanel.Tag = "permissions"
        '
        'ReadOnlyCheckBox
        '
        Me.ReadOnlyCheckBox.AutoSize = True
        Me.ReadOnlyCheckBox.Location = New System.Drawing.Point(23, 347)
        Me.ReadOnlyCheckBox.Name = "chkShowExactSACL"
        Me.ReadOnlyCheckBox.Size = New System.Drawing.Size(347, 17)
        Me.ReadOnlyCheckBox.TabIndex = 3
        Me.ReadOnlyCheckBox.Text = "Show exact &match (folders/files that have exactly these permissions)"
        Me.ReadOnlyCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.DateGroupBox)
        Me.OptionsPanel.Controls.Add(Me.TrusteeGroupBox)
        Me.OptionsPanel.Location = New System.Drawing.Point(8, 13)
        Me.OptionsPanel.Name = "Panel2"
        Me.OptionsPanel.Size = New System.Drawing.Size(657, 328)
        Me.OptionsPanel.TabIndex = 166
        '
        'DateGroupBox
        '
        Me.DateGroupBox.Controls.Add(Me.DenyCheckBox)
        Me.DateGroupBox.Controls.Add(Me.SinceRadioButton)
        Me.DateGroupBox.Controls.Add(Me.BeforeRadioButton)
        Me.DateGroupBox.Controls.Add(Me.BetweenRadioButton)
        Me.DateGroupBox.Controls.Add(Me.OwnerCheckBox)
        Me.DateGroupBox.Controls.Add(Me.GroupCheckBox)
        Me.DateGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DateGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.DateGroupBox.Name = "grpAuditType"
        Me.DateGroupBox.Size = New System.Drawing.Size(614, 67)
        Me.DateGroupBox.TabIndex = 22
        Me.DateGroupBox.TabStop = False
        Me.DateGroupBox.Text = "Audit Type"
        '
        'DenyCheckBox
        '
        Me.DenyCheckBox.AutoSize = True
        Me.DenyCheckBox.Location = New System.Drawing.Point(150, 17)
        Me.DenyCheckBox.Name = "chkAll"
        Me.DenyCheckBox.Size = New System.Drawing.Size(147, 17)
        Me.DenyCheckBox.TabIndex = 11
        Me.DenyCheckBox.Text = "&Both Success and Failure"
        Me.DenyCheckBox.UseVisualStyleBackColor = True
        '
        'SinceRadioButton
        '
        Me.SinceRadioButton.AutoSize = True
        Me.SinceRadioButton.Location = New System.Drawing.Point(377, 42)
        Me.SinceRadioButton.Name = "optSaclExplicit"
        Me.SinceRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.SinceRadioButton.TabIndex = 10
        Me.SinceRadioButton.TabStop = True
        Me.SinceRadioButton.Text = "Show &explicit only"
        Me.SinceRadioButton.UseVisualStyleBackColor = True
        '
        'BeforeRadioButton
        '
        Me.BeforeRadioButton.AutoSize = True
        Me.BeforeRadioButton.Location = New System.Drawing.Point(252, 42)
        Me.BeforeRadioButton.Name = "optSaclInherit"
        Me.BeforeRadioButton.Size = New System.Drawing.Size(117, 17)
        Me.BeforeRadioButton.TabIndex = 9
        Me.BeforeRadioButton.TabStop = True
        Me.BeforeRadioButton.Text = "Show &inherited only"
        Me.BeforeRadioButton.UseVisualStyleBackColor = True
        '
        'BetweenRadioButton
        '
        Me.BetweenRadioButton.AutoSize = True
        Me.BetweenRadioButton.Location = New System.Drawing.Point(15, 42)
        Me.BetweenRadioButton.Name = "optSaclShowBoth"
        Me.BetweenRadioButton.Size = New System.Drawing.Size(227, 17)
        Me.BetweenRadioButton.TabIndex = 8
        Me.BetweenRadioButton.TabStop = True
        Me.BetweenRadioButton.Text = "Show &both inherited and explicitly assigned"
        Me.BetweenRadioButton.UseVisualStyleBackColor = True
        '
        'OwnerCheckBox
        '
        Me.OwnerCheckBox.AutoSize = True
        Me.OwnerCheckBox.Location = New System.Drawing.Point(15, 17)
        Me.OwnerCheckBox.Name = "chkSuccess"
        Me.OwnerCheckBox.Size = New System.Drawing.Size(67, 17)
        Me.OwnerCheckBox.TabIndex = 4
        Me.OwnerCheckBox.Text = "&Success"
        Me.OwnerCheckBox.UseVisualStyleBackColor = True
        '
        'GroupCheckBox
        '
        Me.GroupCheckBox.AutoSize = True
        Me.GroupCheckBox.Location = New System.Drawing.Point(87, 17)
        Me.GroupCheckBox.Name = "chkFailure"
        Me.GroupCheckBox.Size = New System.Drawing.Size(57, 17)
        Me.GroupCheckBox.TabIndex = 5
        Me.GroupCheckBox.Text = "&Failure"
        Me.GroupCheckBox.UseVisualStyleBackColor = True
        '
        'TrusteeGroupBox
        '
        Me.TrusteeGroupBox.Controls.Add(Me.TrusteeTreeView)
        Me.TrusteeGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TrusteeGroupBox.Location = New System.Drawing.Point(9, 79)
        Me.TrusteeGroupBox.Name = "grpPermissions"
        Me.TrusteeGroupBox.Size = New System.Drawing.Size(614, 236)
        Me.TrusteeGroupBox.TabIndex = 21
        Me.TrusteeGroupBox.TabStop = False
        Me.TrusteeGroupBox.Text = "Permissions"
        '
        'TrusteeTreeView
        '
        Me.TrusteeTreeView.CheckBoxes = True
        Me.TrusteeTreeView.Location = New System.Drawing.Point(6, 18)
        Me.TrusteeTreeView.Name = "trvAuditPermissions"
        TreeNode20.Name = "FullControl"
        TreeNode20.Tag = "a1"
        TreeNode20.Text = "Full Control"
        TreeNode21.Name = "Node11"
        TreeNode21.Tag = "a2"
        TreeNode21.Text = "Traverse Folder / Execute File"
        TreeNode22.Name = "Node12"
        TreeNode22.Tag = "a3"
        TreeNode22.Text = "List Folder / Read Data"
        TreeNode23.Name = "Node13"
        TreeNode23.Tag = "a4"
        TreeNode23.Text = "Read Attributes"
        TreeNode24.Name = "Node14"
        TreeNode24.Tag = "a5"
        TreeNode24.Text = "Read Extended Attributes"
        TreeNode25.Name = "Node15"
        TreeNode25.Tag = "a6"
        TreeNode25.Text = "Create Files / Write Data"
        TreeNode26.Name = "Node16"
        TreeNode26.Tag = "a7"
        TreeNode26.Text = "Create Folders / Append Data"
        TreeNode27.Name = "Node17"
        TreeNode27.Tag = "a8"
        TreeNode27.Text = "Write Attributes"
        TreeNode28.Name = "Node18"
        TreeNode28.Tag = "a9"
        TreeNode28.Text = "Write Extended Attributes"
        TreeNode29.Name = "Node19"
        TreeNode29.Tag = "a10"
        TreeNode29.Text = "Delete Subfolders and Files"
        TreeNode30.Name = "Node20"
        TreeNode30.Tag = "a11"
        TreeNode30.Text = "Delete"
        TreeNode31.Name = "Node21"
        TreeNode31.Tag = "a12"
        TreeNode31.Text = "Read Permissions"
        TreeNode32.Name = "Node22"
        TreeNode32.Tag = "a13"
        TreeNode32.Text = "Change Permissions"
        TreeNode33.Name = "Node23"
        TreeNode33.Tag = "a14"
        TreeNode33.Text = "Take Ownership"
        Me.TrusteeTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29, TreeNode30, TreeNode31, TreeNode32, TreeNode33})
        Me.TrusteeTreeView.Size = New System.Drawing.Size(377, 207)
        Me.TrusteeTreeView.TabIndex = 15
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Controls.Add(Me.RtbSearchDetails)
        Me.PreviewPanel.Controls.Add(Me.ShowInheritedCheckBox)
        Me.PreviewPanel.Controls.Add(Me.ButtonPanel)
        Me.PreviewPanel.Controls.Add(Me.GroupPermissionType)
        Me.PreviewPanel.Location = New System.Drawing.Point(0, 99)
        Me.PreviewPanel.Name = "PnlPermissionACL"
        Me.PreviewPanel.Size = New System.Drawing.Size(674, 366)
        Me.PreviewPanel.TabIndex = 167
        '
        'RtbSearchDetails
        '
        Me.RtbSearchDetails.BackColor = System.Drawing.SystemColors.Control
        Me.RtbSearchDetails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtbSearchDetails.Cursor = System.Windows.Forms.Cursors.Default
        Me.RtbSearchDetails.Location = New System.Drawing.Point(37, 352)
        Me.RtbSearchDetails.Multiline = False
        Me.RtbSearchDetails.Name = "RichTextBox2"
        Me.RtbSearchDetails.ReadOnly = True
        Me.RtbSearchDetails.Size = New System.Drawing.Size(321, 16)
        Me.RtbSearchDetails.TabIndex = 20
        Me.RtbSearchDetails.Text = "Show folders/files only if all the above permissions are not present"
        '
        'ShowInheritedCheckBox
        '
        Me.ShowInheritedCheckBox.AutoSize = True
        Me.ShowInheritedCheckBox.Location = New System.Drawing.Point(19, 353)
        Me.ShowInheritedCheckBox.Name = "ChkExactACL"
        Me.ShowInheritedCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ShowInheritedCheckBox.TabIndex = 23
        Me.ShowInheritedCheckBox.UseVisualStyleBackColor = True
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.ExplicitGroupBox)
        Me.ButtonPanel.Controls.Add(Me.AuditGroupBox)
        Me.ButtonPanel.Location = New System.Drawing.Point(9, 6)
        Me.ButtonPanel.Name = "PnlPermACL"
        Me.ButtonPanel.Size = New System.Drawing.Size(657, 342)
        Me.ButtonPanel.TabIndex = 22
        '
        'ExplicitGroupBox
        '
        Me.ExplicitGroupBox.Controls.Add(Me.ExplicitRadioButton)
        Me.ExplicitGroupBox.Controls.Add(Me.InheritedRadioButton)
        Me.ExplicitGroupBox.Controls.Add(Me.NoneRadioButton)
        Me.ExplicitGroupBox.Controls.Add(Me.UnknownRadioButton)
        Me.ExplicitGroupBox.Controls.Add(Me.SystemCheckBox)
        Me.ExplicitGroupBox.Controls.Add(Me.AuditCheckBox)
        Me.ExplicitGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ExplicitGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.ExplicitGroupBox.Name = "GroupBox2"
        Me.ExplicitGroupBox.Size = New System.Drawing.Size(645, 67)
        Me.ExplicitGroupBox.TabIndex = 14
        Me.ExplicitGroupBox.TabStop = False
        Me.ExplicitGroupBox.Text = "ACE Type"
        '
        'ExplicitRadioButton
        '
        Me.ExplicitRadioButton.AutoSize = True
        Me.ExplicitRadioButton.Location = New System.Drawing.Point(267, 42)
        Me.ExplicitRadioButton.Name = "optACLInheritOrExplicit"
        Me.ExplicitRadioButton.Size = New System.Drawing.Size(142, 17)
        Me.ExplicitRadioButton.TabIndex = 11
        Me.ExplicitRadioButton.TabStop = True
        Me.ExplicitRadioButton.Text = "Show inherited or explicit"
        Me.ExplicitRadioButton.UseVisualStyleBackColor = True
        '
        'InheritedRadioButton
        '
        Me.InheritedRadioButton.AutoSize = True
        Me.InheritedRadioButton.Location = New System.Drawing.Point(145, 43)
        Me.InheritedRadioButton.Name = "optACLExplicit"
        Me.InheritedRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.InheritedRadioButton.TabIndex = 10
        Me.InheritedRadioButton.TabStop = True
        Me.InheritedRadioButton.Text = "Show &explicit only"
        Me.InheritedRadioButton.UseVisualStyleBackColor = True
        '
        'NoneRadioButton
        '
        Me.NoneRadioButton.AutoSize = True
        Me.NoneRadioButton.Location = New System.Drawing.Point(15, 42)
        Me.NoneRadioButton.Name = "optACLInherited"
        Me.NoneRadioButton.Size = New System.Drawing.Size(117, 17)
        Me.NoneRadioButton.TabIndex = 9
        Me.NoneRadioButton.TabStop = True
        Me.NoneRadioButton.Text = "Show &inherited only"
        Me.NoneRadioButton.UseVisualStyleBackColor = True
        '
        'UnknownRadioButton
        '
        Me.UnknownRadioButton.AutoSize = True
        Me.UnknownRadioButton.Location = New System.Drawing.Point(418, 41)
        Me.UnknownRadioButton.Name = "optACLInheritAndExplicit"
        Me.UnknownRadioButton.Size = New System.Drawing.Size(225, 17)
        Me.UnknownRadioButton.TabIndex = 8
        Me.UnknownRadioButton.TabStop = True
        Me.UnknownRadioButton.Text = "Show ACLs with &both inherited and explicit"
        Me.UnknownRadioButton.UseVisualStyleBackColor = True
        '
        'SystemCheckBox
        '
        Me.SystemCheckBox.AutoSize = True
        Me.SystemCheckBox.Location = New System.Drawing.Point(15, 17)
        Me.SystemCheckBox.Name = "ChkACLAllow"
        Me.SystemCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.SystemCheckBox.TabIndex = 4
        Me.SystemCheckBox.Text = "&Allow"
        Me.SystemCheckBox.UseVisualStyleBackColor = True
        '
        'AuditCheckBox
        '
        Me.AuditCheckBox.AutoSize = True
        Me.AuditCheckBox.Location = New System.Drawing.Point(92, 17)
        Me.AuditCheckBox.Name = "ChkACLDeny"
        Me.AuditCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.AuditCheckBox.TabIndex = 5
        Me.AuditCheckBox.Text = "&Deny"
        Me.AuditCheckBox.UseVisualStyleBackColor = True
        '
        'AuditGroupBox
        '
        Me.AuditGroupBox.Controls.Add(Me.AuditTreeView)
        Me.AuditGroupBox.Controls.Add(Me.SecurityTreeView)
        Me.AuditGroupBox.Controls.Add(Me.OwnRadioButton)
        Me.AuditGroupBox.Controls.Add(Me.ParentRadioButton)
        Me.AuditGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuditGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AuditGroupBox.Location = New System.Drawing.Point(9, 75)
        Me.AuditGroupBox.Name = "GroupBox4"
        Me.AuditGroupBox.Size = New System.Drawing.Size(645, 266)
        Me.AuditGroupBox.TabIndex = 20
        Me.AuditGroupBox.TabStop = False
        Me.AuditGroupBox.Text = "Show folders/files that do not have these permissions"
        '
        'AuditTreeView
        '
        Me.AuditTreeView.CheckBoxes = True
        Me.AuditTreeView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuditTreeView.Location = New System.Drawing.Point(19, 42)
        Me.AuditTreeView.Name = "tvwACLBasicPermission"
        TreeNode34.Name = "Node0"
        TreeNode34.Tag = "F1"
        TreeNode34.Text = "Full Control"
        TreeNode35.Name = "Node2"
        TreeNode35.Tag = "b2"
        TreeNode35.Text = "Modify"
        TreeNode36.Name = "Node3"
        TreeNode36.Tag = "b3"
        TreeNode36.Text = "Read and Execute (List Folder Contents)"
        TreeNode37.Name = "Node4"
        TreeNode37.Tag = "b4"
        TreeNode37.Text = "Read,Write and Execute"
        TreeNode38.Name = "Node7"
        TreeNode38.Tag = "b6"
        TreeNode38.Text = "Read"
        TreeNode39.Name = "Node8"
        TreeNode39.Tag = "b7"
        TreeNode39.Text = "Write"
        Me.AuditTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode34, TreeNode35, TreeNode36, TreeNode37, TreeNode38, TreeNode39})
        Me.AuditTreeView.Size = New System.Drawing.Size(249, 218)
        Me.AuditTreeView.TabIndex = 15
        '
        'SecurityTreeView
        '
        Me.SecurityTreeView.CheckBoxes = True
        Me.SecurityTreeView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecurityTreeView.Location = New System.Drawing.Point(315, 42)
        Me.SecurityTreeView.Name = "tvwACLAdvPermission"
        TreeNode40.Name = "Node11"
        TreeNode40.Tag = "a2"
        TreeNode40.Text = "Traverse Folder / Execute File"
        TreeNode41.Name = "Node12"
        TreeNode41.Tag = "a3"
        TreeNode41.Text = "List Folder / Read Data"
        TreeNode42.Name = "Node13"
        TreeNode42.Tag = "a4"
        TreeNode42.Text = "Read Attributes"
        TreeNode43.Name = "Node14"
        TreeNode43.Tag = "a5"
        TreeNode43.Text = "Read Extended Attributes"
        TreeNode44.Name = "Node15"
        TreeNode44.Tag = "a6"
        TreeNode44.Text = "Create Files / Write Data"
        TreeNode45.Name = "Node16"
        TreeNode45.Tag = "a7"
        TreeNode45.Text = "Create Folders / Append Data"
        TreeNode46.Name = "Node17"
        TreeNode46.Tag = "a8"
        TreeNode46.Text = "Write Attributes"
        TreeNode47.Name = "Node18"
        TreeNode47.Tag = "a9"
        TreeNode47.Text = "Write Extended Attributes"
        TreeNode48.Name = "Node19"
        TreeNode48.Tag = "a10"
        TreeNode48.Text = "Delete Subfolders and Files"
        TreeNode49.Name = "Node20"
        TreeNode49.Tag = "a11"
        TreeNode49.Text = "Delete"
        TreeNode50.Name = "Node21"
        TreeNode50.Tag = "a12"
        TreeNode50.Text = "Read Permissions"
        TreeNode51.Name = "Node22"
        TreeNode51.Tag = "a13"
        TreeNode51.Text = "Change Permissions"
        TreeNode52.Name = "Node23"
        TreeNode52.Tag = "a14"
        TreeNode52.Text = "Take Ownership"
        Me.SecurityTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode40, TreeNode41, TreeNode42, TreeNode43, TreeNode44, TreeNode45, TreeNode46, TreeNode47, TreeNode48, TreeNode49, TreeNode50, TreeNode51, TreeNode52})
        Me.SecurityTreeView.Size = New System.Drawing.Size(292, 218)
        Me.SecurityTreeView.TabIndex = 15
        '
        'OwnRadioButton
        '
        Me.OwnRadioButton.AutoSize = True
        Me.OwnRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OwnRadioButton.Location = New System.Drawing.Point(297, 19)
        Me.OwnRadioButton.Name = "optACLAdvPermission"
        Me.OwnRadioButton.Size = New System.Drawing.Size(118, 17)
        Me.OwnRadioButton.TabIndex = 19
        Me.OwnRadioButton.TabStop = True
        Me.OwnRadioButton.Text = "&Special Permissions"
        Me.OwnRadioButton.UseVisualStyleBackColor = True
        '
        'ParentRadioButton
        '
        Me.ParentRadioButton.AutoSize = True
        Me.ParentRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ParentRadioButton.Location = New System.Drawing.Point(4, 19)
        Me.ParentRadioButton.Name = "optACLBasicPermission"
        Me.ParentRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.ParentRadioButton.TabIndex = 18
        Me.ParentRadioButton.TabStop = True
        Me.ParentRadioButton.Text = "&Basic Permissions"
        Me.ParentRadioButton.UseVisualStyleBackColor = True
        '
        'GroupPermissionType
        '
        Me.GroupPermissionType.Controls.Add(Me.AllowRadioButton)
        Me.GroupPermissionType.Controls.Add(Me.DenyRadioButton)
        Me.GroupPermissionType.Location = New System.Drawing.Point(19, 332)
        Me.GroupPermissionType.Name = "GroupBox5"
        Me.GroupPermissionType.Size = New System.Drawing.Size(646, 41)
        Me.GroupPermissionType.TabIndex = 26
        Me.GroupPermissionType.TabStop = False
        Me.GroupPermissionType.Text = "Permission display option"
        Me.GroupPermissionType.Visible = False
        '
        'AllowRadioButton
        '
        Me.AllowRadioButton.AutoSize = True
        Me.AllowRadioButton.Location = New System.Drawing.Point(282, 15)
        Me.AllowRadioButton.Name = "rdobtnACLexactexplicit"
        Me.AllowRadioButton.Size = New System.Drawing.Size(276, 17)
        Me.AllowRadioButton.TabIndex = 25
        Me.AllowRadioButton.TabStop = True
        Me.AllowRadioButton.Text = "Show folders/files that do not have these permissions"
        Me.AllowRadioButton.UseVisualStyleBackColor = True
        '
        'DenyRadioButton
        '
        Me.DenyRadioButton.AutoSize = True
        Me.DenyRadioButton.Location = New System.Drawing.Point(18, 15)
        Me.DenyRadioButton.Name = "rdobtnACLexactinherit"
        Me.DenyRadioButton.Size = New System.Drawing.Size(243, 17)
        Me.DenyRadioButton.TabIndex = 24
        Me.DenyRadioButton.TabStop = True
        Me.DenyRadioButton.Text = "Show folders/files that have these permissions"
        Me.DenyRadioButton.UseVisualStyleBackColor = True
        '
        'pnlACLAccountsSelection
        '
        Me.pnlACLAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlACLAccountsSelection.Controls.Add(Me.PnlSearchOptions)
        Me.pnlACLAccountsSelection.Controls.Add(Me.RadioAllPermissions)
        Me.pnlACLAccountsSelection.Controls.Add(Me.RadioSpecificPermissions)
        Me.pnlACLAccountsSelection.Controls.Add(Me.PnlPermissionOptions)
        Me.pnlACLAccountsSelection.Controls.Add(Me.ListView2)
        Me.pnlACLAccountsSelection.Controls.Add(Me.RadioOtherPermissions)
        Me.pnlACLAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlACLAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlACLAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlACLAccountsSelection.Location = New System.Drawing.Point(0, 99)
        Me.pnlACLAccountsSelection.Name = "pnlACLAccountsSelection"
        Me.pnlACLAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlACLAccountsSelection.Size = New System.Drawing.Size(674, 366)
        Me.pnlACLAccountsSelection.TabIndex = 168
        Me.pnlACLAccountsSelection.Tag = "usersel"
        '
        'PnlSearchOptions
        '
        Me.PnlSearchOptions.Controls.Add(Me.CheckDenyPermissions)
        Me.PnlSearchOptions.Controls.Add(Me.CheckAuditPermissions)
        Me.PnlSearchOptions.Location = New System.Drawing.Point(32, 28)
        Me.PnlSearchOptions.Name = "pnlAcctype"
        Me.PnlSearchOptions.Size = New System.Drawing.Size(637, 26)
        Me.PnlSearchOptions.TabIndex = 178
        '
        'CheckDenyPermissions
        '
        Me.CheckDenyPermissions.AutoSize = True
        Me.CheckDenyPermissions.Location = New System.Drawing.Point(83, 5)
        Me.CheckDenyPermissions.Name = "ChkACLGroupAcc"
        Me.CheckDenyPermissions.Size = New System.Drawing.Size(56, 18)
        Me.CheckDenyPermissions.TabIndex = 179
        Me.CheckDenyPermissions.Text = "Group"
        Me.CheckDenyPermissions.UseVisualStyleBackColor = True
        '
        'CheckAuditPermissions
        '
        Me.CheckAuditPermissions.AutoSize = True
        Me.CheckAuditPermissions.Location = New System.Drawing.Point(16, 5)
        Me.CheckAuditPermissions.Name = "ChkACLUserAcc"
        Me.CheckAuditPermissions.Size = New System.Drawing.Size(49, 18)
        Me.CheckAuditPermissions.TabIndex = 178
        Me.CheckAuditPermissions.Text = "User"
        Me.CheckAuditPermissions.UseVisualStyleBackColor = True
        '
        'RadioAllPermissions
        '
        Me.RadioAllPermissions.AutoSize = True
        Me.RadioAllPermissions.Location = New System.Drawing.Point(15, 54)
        Me.RadioAllPermissions.Name = "rbtnACLSelectAcc"
        Me.RadioAllPermissions.Size = New System.Drawing.Size(113, 18)
        Me.RadioAllPermissions.TabIndex = 175
        Me.RadioAllPermissions.TabStop = True
        Me.RadioAllPermissions.Text = "Specific Accounts"
        Me.RadioAllPermissions.UseVisualStyleBackColor = True
        '
        'RadioSpecificPermissions
        '
        Me.RadioSpecificPermissions.AutoSize = True
        Me.RadioSpecificPermissions.Location = New System.Drawing.Point(227, 7)
        Me.RadioSpecificPermissions.Name = "rbtnACLAllAccount"
        Me.RadioSpecificPermissions.Size = New System.Drawing.Size(86, 18)
        Me.RadioSpecificPermissions.TabIndex = 173
        Me.RadioSpecificPermissions.TabStop = True
        Me.RadioSpecificPermissions.Text = "All Accounts"
        Me.RadioSpecificPermissions.UseVisualStyleBackColor = True
        Me.RadioSpecificPermissions.Visible = False
        '
        'PnlPermissionOptions
        '
        Me.PnlPermissionOptions.Controls.Add(Me.GroupAccountFilter)
        Me.PnlPermissionOptions.Location = New System.Drawing.Point(32, 69)
        Me.PnlPermissionOptions.Name = "pnlACLSelectedAccount"
        Me.PnlPermissionOptions.Size = New System.Drawing.Size(636, 297)
        Me.PnlPermissionOptions.TabIndex = 172
        '
        'GroupAccountFilter
        '
        Me.GroupAccountFilter.Controls.Add(Me.GridAccountList)
        Me.GroupAccountFilter.Controls.Add(Me.LabelFolderCount)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonAddAccount)
        Me.GroupAccountFilter.Controls.Add(Me.lvwACLSelectedAccounts)
        Me.GroupAccountFilter.Controls.Add(Me.Label9)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonRemoveAccount)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonClearAccounts)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonBrowseFolder)
        Me.GroupAccountFilter.Controls.Add(Me.LabelFolderPath)
        Me.GroupAccountFilter.Controls.Add(Me.LabelSearchPath)
        Me.GroupAccountFilter.Controls.Add(Me.LabelSelectedCount)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonRemoveFolder)
        Me.GroupAccountFilter.Controls.Add(Me.ComboAccountProfiles)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonSaveProfile)
        Me.GroupAccountFilter.Controls.Add(Me.ButtonLoadProfile)
        Me.GroupAccountFilter.Controls.Add(Me.TextSearchFilter)
        Me.GroupAccountFilter.Controls.Add(Me.GroupSearchScope)
        Me.GroupAccountFilter.Location = New System.Drawing.Point(5, 0)
        Me.GroupAccountFilter.Name = "grpACLAccount"
        Me.GroupAccountFilter.Size = New System.Drawing.Size(629, 290)
        Me.GroupAccountFilter.TabIndex = 186
        Me.GroupAccountFilter.TabStop = False
        '
        'GridAccountList
        '
        Me.GridAccountList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridAccountList.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridAccountList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridAccountList.DefaultCellStyle = DataGridViewCellStyle4
        Me.GridAccountList.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.GridAccountList.Location = New System.Drawing.Point(8, 11)
        Me.GridAccountList.Name = "grdACLSelectedAccounts"
        Me.GridAccountList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridAccountList.Size = New System.Drawing.Size(615, 270)
        Me.GridAccountList.TabIndex = 202
        '
        'LabelFolderCount
        '
        Me.LabelFolderCount.AutoSize = True
        Me.LabelFolderCount.Location = New System.Drawing.Point(88, 36)
        Me.LabelFolderCount.Name = "lblExampleACLSelectedAccounts"
        Me.LabelFolderCount.Size = New System.Drawing.Size(298, 56)
        Me.LabelFolderCount.TabIndex = 201
        Me.LabelFolderCount.Text = resources.GetString("lblExampleACLSelectedAccounts.Text")
        Me.LabelFolderCount.Visible = False
        '
        'ButtonAddAccount
        '
        Me.ButtonAddAccount.Location = New System.Drawing.Point(634, 205)
        Me.ButtonAddAccount.Name = "Button6"
        Me.ButtonAddAccount.Size = New System.Drawing.Size(10, 25)
        Me.ButtonAddAccount.TabIndex = 199
        Me.ButtonAddAccount.Text = " &Local Accounts..."
        Me.ButtonAddAccount.UseVisualStyleBackColor = True
        Me.ButtonAddAccount.Visible = False
        '
        'lvwACLSelectedAccounts
        '
        Me.lvwACLSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwACLSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwACLSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwACLSelectedAccounts.HideSelection = False
        Me.lvwACLSelectedAccounts.LabelEdit = True
        Me.lvwACLSelectedAccounts.Location = New System.Drawing.Point(8, 108)
        Me.lvwACLSelectedAccounts.Name = "lvwACLSelectedAccounts"
        Me.lvwACLSelectedAccounts.Size = New System.Drawing.Size(515, 187)
        Me.lvwACLSelectedAccounts.TabIndex = 198
        Me.lvwACLSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwACLSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwACLSelectedAccounts.Visible = False
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(9, 92)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(207, 17)
        Me.Label9.TabIndex = 197
        Me.Label9.Text = "Selected Accounts"
        '
        'ButtonRemoveAccount
        '
        Me.ButtonRemoveAccount.Location = New System.Drawing.Point(531, 140)
        Me.ButtonRemoveAccount.Name = "cmdACLReset"
        Me.ButtonRemoveAccount.Size = New System.Drawing.Size(92, 25)
        Me.ButtonRemoveAccount.TabIndex = 196
        Me.ButtonRemoveAccount.Text = "Re&set"
        Me.ButtonRemoveAccount.UseVisualStyleBackColor = True
        Me.ButtonRemoveAccount.Visible = False
        '
        'ButtonClearAccounts
        '
        Me.ButtonClearAccounts.Location = New System.Drawing.Point(531, 107)
        Me.ButtonClearAccounts.Name = "cmdACLRemoveAccounts"
        Me.ButtonClearAccounts.Size = New System.Drawing.Size(92, 25)
        Me.ButtonClearAccounts.TabIndex = 195
        Me.ButtonClearAccounts.Text = " Rem&ove"
        Me.ButtonClearAccounts.UseVisualStyleBackColor = True
        Me.ButtonClearAccounts.Visible = False
        '
        'ButtonBrowseFolder
        '
        Me.ButtonBrowseFolder.AutoSize = True
        Me.ButtonBrowseFolder.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBrowseFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonBrowseFolder.FlatAppearance.BorderSize = 0
        Me.ButtonBrowseFolder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ButtonBrowseFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBrowseFolder.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.ButtonBrowseFolder.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonBrowseFolder.Location = New System.Drawing.Point(467, 67)
        Me.ButtonBrowseFolder.Name = "Button2"
        Me.ButtonBrowseFolder.Size = New System.Drawing.Size(22, 24)
        Me.ButtonBrowseFolder.TabIndex = 194
        Me.ButtonBrowseFolder.UseVisualStyleBackColor = False
        Me.ButtonBrowseFolder.Visible = False
        '
        'LabelFolderPath
        '
        Me.LabelFolderPath.AutoSize = True
        Me.LabelFolderPath.Location = New System.Drawing.Point(81, 41)
        Me.LabelFolderPath.Name = "lblACLServer"
        Me.LabelFolderPath.Size = New System.Drawing.Size(154, 14)
        Me.LabelFolderPath.TabIndex = 193
        Me.LabelFolderPath.Text = "Accounts from domain/server:"
        Me.LabelFolderPath.Visible = False
        '
        'LabelSearchPath
        '
        Me.LabelSearchPath.AutoSize = True
        Me.LabelSearchPath.Location = New System.Drawing.Point(7, 14)
        Me.LabelSearchPath.Name = "lblACLAccount"
        Me.LabelSearchPath.Size = New System.Drawing.Size(83, 14)
        Me.LabelSearchPath.TabIndex = 192
        Me.LabelSearchPath.Text = "Account name :"
        Me.LabelSearchPath.Visible = False
        '
        'LabelSelectedCount
        '
        Me.LabelSelectedCount.AutoSize = True
        Me.LabelSelectedCount.Location = New System.Drawing.Point(9, 71)
        Me.LabelSelectedCount.Name = "lblACLScan"
        Me.LabelSelectedCount.Size = New System.Drawing.Size(228, 14)
        Me.LabelSelectedCount.TabIndex = 191
        Me.LabelSelectedCount.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.LabelSelectedCount.Visible = False
        '
        'ButtonRemoveFolder
        '
        Me.ButtonRemoveFolder.Location = New System.Drawing.Point(473, 10)
        Me.ButtonRemoveFolder.Name = "cmdACLBrowse"
        Me.ButtonRemoveFolder.Size = New System.Drawing.Size(150, 24)
        Me.ButtonRemoveFolder.TabIndex = 190
        Me.ButtonRemoveFolder.Text = "B&rowse and Select..."
        Me.ButtonRemoveFolder.UseVisualStyleBackColor = True
        Me.ButtonRemoveFolder.Visible = False
        '
        'ComboAccountProfiles
        '
        Me.ComboAccountProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboAccountProfiles.FormattingEnabled = True
        Me.ComboAccountProfiles.Location = New System.Drawing.Point(245, 67)
        Me.ComboAccountProfiles.Name = "cboACLSavedUserProfiles"
        Me.ComboAccountProfiles.Size = New System.Drawing.Size(214, 22)
        Me.ComboAccountProfiles.TabIndex = 189
        Me.ComboAccountProfiles.Visible = False
        '
        'ButtonSaveProfile
        '
        Me.ButtonSaveProfile.AutoSize = True
        Me.ButtonSaveProfile.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonSaveProfile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSaveProfile.FlatAppearance.BorderSize = 0
        Me.ButtonSaveProfile.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ButtonSaveProfile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSaveProfile.Image = CType(resources.GetObject("cmdACLUserAccountInfo.Image"), System.Drawing.Image)
        Me.ButtonSaveProfile.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonSaveProfile.Location = New System.Drawing.Point(467, 45)
        Me.ButtonSaveProfile.Name = "cmdACLUserAccountInfo"
        Me.ButtonSaveProfile.Size = New System.Drawing.Size(22, 24)
        Me.ButtonSaveProfile.TabIndex = 188
        Me.ButtonSaveProfile.UseVisualStyleBackColor = False
        Me.ButtonSaveProfile.Visible = False
        '
        'ButtonLoadProfile
        '
        Me.ButtonLoadProfile.Image = CType(resources.GetObject("cmdACLAdUserAccounts.Image"), System.Drawing.Image)
        Me.ButtonLoadProfile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonLoadProfile.Location = New System.Drawing.Point(402, 9)
        Me.ButtonLoadProfile.Name = "cmdACLAdUserAccounts"
        Me.ButtonLoadProfile.Size = New System.Drawing.Size(69, 25)
        Me.ButtonLoadProfile.TabIndex = 187
        Me.ButtonLoadProfile.Text = "A&dd"
        Me.ButtonLoadProfile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ButtonLoadProfile.UseVisualStyleBackColor = True
        Me.ButtonLoadProfile.Visible = False
        '
        'TextSearchFilter
        '
        Me.TextSearchFilter.Location = New System.Drawing.Point(91, 11)
        Me.TextSearchFilter.Name = "txtACLSpecifyAccountName"
        Me.TextSearchFilter.Size = New System.Drawing.Size(305, 20)
        Me.TextSearchFilter.TabIndex = 186
        Me.TextSearchFilter.Visible = False
        '
        'GroupSearchScope
        '
        Me.GroupSearchScope.Controls.Add(Me.RadioApplyToFolders)
        Me.GroupSearchScope.Controls.Add(Me.RadioApplyToFiles)
        Me.GroupSearchScope.Location = New System.Drawing.Point(10, 247)
        Me.GroupSearchScope.Name = "GroupBox6"
        Me.GroupSearchScope.Size = New System.Drawing.Size(613, 37)
        Me.GroupSearchScope.TabIndex = 200
        Me.GroupSearchScope.TabStop = False
        Me.GroupSearchScope.Text = "Account display option"
        Me.GroupSearchScope.Visible = False
        '
        'RadioApplyToFolders
        '
        Me.RadioApplyToFolders.AutoSize = True
        Me.RadioApplyToFolders.Location = New System.Drawing.Point(290, 14)
        Me.RadioApplyToFolders.Name = "rdobtnaclnotsameacc"
        Me.RadioApplyToFolders.Size = New System.Drawing.Size(273, 18)
        Me.RadioApplyToFolders.TabIndex = 1
        Me.RadioApplyToFolders.TabStop = True
        Me.RadioApplyToFolders.Text = "Show folders/files that do not have these accounts"
        Me.RadioApplyToFolders.UseVisualStyleBackColor = True
        '
        'RadioApplyToFiles
        '
        Me.RadioApplyToFiles.AutoSize = True
        Me.RadioApplyToFiles.Location = New System.Drawing.Point(28, 14)
        Me.RadioApplyToFiles.Name = "rdobtnaclsameacc"
        Me.RadioApplyToFiles.Size = New System.Drawing.Size(240, 18)
        Me.RadioApplyToFiles.TabIndex = 0
        Me.RadioApplyToFiles.TabStop = True
        Me.RadioApplyToFiles.Text = "Show folders/files that have these accounts"
        Me.RadioApplyToFiles.UseVisualStyleBackColor = True
        '
        'ListView2
        '
        Me.ListView2.BackColor = System.Drawing.SystemColors.Window
        Me.ListView2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListView2.LabelEdit = True
        Me.ListView2.Location = New System.Drawing.Point(700, 285)
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(10, 10)
        Me.ListView2.TabIndex = 58
        Me.ListView2.UseCompatibleStateImageBehavior = False
        Me.ListView2.Visible = False
        '
        'RadioOtherPermissions
        '
        Me.RadioOtherPermissions.AutoSize = True
        Me.RadioOtherPermissions.Location = New System.Drawing.Point(15, 9)
        Me.RadioOtherPermissions.Name = "rbtnACLAccounttype"
        Me.RadioOtherPermissions.Size = New System.Drawing.Size(139, 18)
        Me.RadioOtherPermissions.TabIndex = 174
        Me.RadioOtherPermissions.TabStop = True
        Me.RadioOtherPermissions.Text = "Specific Account Types"
        Me.RadioOtherPermissions.UseVisualStyleBackColor = True
        '
        'RtbSearchSummary
        '
        Me.RtbSearchSummary.BackColor = System.Drawing.Color.White
        Me.RtbSearchSummary.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtbSearchSummary.Cursor = System.Windows.Forms.Cursors.Default
        Me.RtbSearchSummary.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RtbSearchSummary.Location = New System.Drawing.Point(21, 22)
        Me.RtbSearchSummary.Name = "RtxboxDescription"
        Me.RtbSearchSummary.ReadOnly = True
        Me.RtbSearchSummary.Size = New System.Drawing.Size(598, 71)
        Me.RtbSearchSummary.TabIndex = 12
        Me.RtbSearchSummary.Text = ""
        '
        'frmPowerSearchWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 500)
        Me.Controls.Add(Me.pnlACLAccountsSelection)
        Me.Controls.Add(Me.AccountsPanel)
        Me.Controls.Add(Me.FilterPanel)
        Me.Controls.Add(Me.PermissionsPanel)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.RtbSearchSummary)
        Me.Controls.Add(Me.FooterLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.SidebarPictureBox)
        Me.Controls.Add(Me.SubtitleLabel)
        Me.Controls.Add(Me.HeaderPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPowerSearchWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizardForPermission"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        CType(Me.GridFolderList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionsPanel.ResumeLayout(False)
        Me.PermissionsPanel.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.ScopeGroupBox.ResumeLayout(False)
        Me.ScopeGroupBox.PerformLayout()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.AccountsPanel.ResumeLayout(False)
        Me.AccountsPanel.PerformLayout()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        CType(Me.GridSearchResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SidebarPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterPanel.ResumeLayout(False)
        Me.FilterPanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.DateGroupBox.ResumeLayout(False)
        Me.DateGroupBox.PerformLayout()
        Me.TrusteeGroupBox.ResumeLayout(False)
        Me.PreviewPanel.ResumeLayout(False)
        Me.PreviewPanel.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ExplicitGroupBox.ResumeLayout(False)
        Me.ExplicitGroupBox.PerformLayout()
        Me.AuditGroupBox.ResumeLayout(False)
        Me.AuditGroupBox.PerformLayout()
        Me.GroupPermissionType.ResumeLayout(False)
        Me.GroupPermissionType.PerformLayout()
        Me.pnlACLAccountsSelection.ResumeLayout(False)
        Me.pnlACLAccountsSelection.PerformLayout()
        Me.PnlSearchOptions.ResumeLayout(False)
        Me.PnlSearchOptions.PerformLayout()
        Me.PnlPermissionOptions.ResumeLayout(False)
        Me.GroupAccountFilter.ResumeLayout(False)
        Me.GroupAccountFilter.PerformLayout()
        CType(Me.GridAccountList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSearchScope.ResumeLayout(False)
        Me.GroupSearchScope.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
