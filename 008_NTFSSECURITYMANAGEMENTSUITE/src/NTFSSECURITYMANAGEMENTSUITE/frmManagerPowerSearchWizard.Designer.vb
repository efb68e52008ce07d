Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManagerPowerSearchWizard))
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me.ResultsLabel = New System.Windows.Forms.Label()
        Me.ResultsGrid = New System.Windows.Forms.DataGridView()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ReportTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.PreviousButton = New System.Windows.Forms.Button()
        Me.ShowAdvancedCheckBox = New System.Windows.Forms.CheckBox()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTipHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipPrimary = New System.Windows.Forms.ToolTip(Me._components)
        Me.AdvancedPanel = New System.Windows.Forms.Panel()
        Me.ScopeGroupBox = New System.Windows.Forms.GroupBox()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.PermissionsTreeView = New System.Windows.Forms.TreeView()
        Me.ScopeAllRadioButton = New System.Windows.Forms.RadioButton()
        Me.ScopeFolderRadioButton = New System.Windows.Forms.RadioButton()
        Me.DenyPermissionsCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReadOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.ScopeNoneRadioButton = New System.Windows.Forms.RadioButton()
        Me.ScopeCustomRadioButton = New System.Windows.Forms.RadioButton()
        Me.ScopeDefaultRadioButton = New System.Windows.Forms.RadioButton()
        Me.IncludeInheritedCheckBox = New System.Windows.Forms.CheckBox()
        Me.IncludeSystemCheckBox = New System.Windows.Forms.CheckBox()
        Me.ListAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.SearchOptionsPanel = New System.Windows.Forms.Panel()
        Me.SearchStartTextBox = New System.Windows.Forms.TextBox()
        Me.SearchEndTextBox = New System.Windows.Forms.TextBox()
        Me.SearchStartLabel = New System.Windows.Forms.Label()
        Me.SearchEndLabel = New System.Windows.Forms.Label()
        Me.SearchLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel()
        Me.ResultCountLabel = New System.Windows.Forms.Label()
        Me.SummaryGrid = New System.Windows.Forms.DataGridView()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.DomainComboBox = New System.Windows.Forms.ComboBox()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.RemoveSelectedButton = New System.Windows.Forms.Button()
        Me.AccountSearchTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.RemoveAccountButton = New System.Windows.Forms.Button()
        Me.ToolTipNotes = New System.Windows.Forms.ToolTip(Me._components)
        Me.PictureBoxInfo = New System.Windows.Forms.PictureBox()
        Me.PictureBoxWarning = New System.Windows.Forms.PictureBox()
        Me.pnlFolders.SuspendLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedPanel.SuspendLayout()
        Me.ScopeGroupBox.SuspendLayout()
        Me.PermissionsGroupBox.SuspendLayout()
        Me.SearchOptionsPanel.SuspendLayout()
        Me.pnlAccountsSelection.SuspendLayout()
        CType(Me.SummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.Color.White
        Me.WarningLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WarningLabel.Location = New System.Drawing.Point(8, 18)
        Me.WarningLabel.Name = "lblDescription"
        Me.WarningLabel.Size = New System.Drawing.Size(612, 57)
        Me.WarningLabel.TabIndex = 15
        Me.WarningLabel.Text = "Label2"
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
        Me.pnlFolders.Controls.Add(Me.ResultsLabel)
        Me.pnlFolders.Controls.Add(Me.ResultsGrid)
        Me.pnlFolders.Controls.Add(Me.ImportButton)
        Me.pnlFolders.Controls.Add(Me.ExportButton)
        Me.pnlFolders.Controls.Add(Me.Label2)
        Me.pnlFolders.Controls.Add(Me.ReportTypeComboBox)
        Me.pnlFolders.Controls.Add(Me.PreviousButton)
        Me.pnlFolders.Controls.Add(Me.ShowAdvancedCheckBox)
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
        Me.pnlFolders.Location = New System.Drawing.Point(0, 86)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlFolders.Size = New System.Drawing.Size(674, 328)
        Me.pnlFolders.TabIndex = 87
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        'ResultsLabel
        '
        Me.ResultsLabel.AutoSize = True
        Me.ResultsLabel.Location = New System.Drawing.Point(10, 48)
        Me.ResultsLabel.Name = "lblExample"
        Me.ResultsLabel.Size = New System.Drawing.Size(117, 14)
        Me.ResultsLabel.TabIndex = 186
        Me.ResultsLabel.Text = "e.g., \\RD40\Test folder"
        Me.ResultsLabel.Visible = False
        '
        'ResultsGrid
        '
        Me.ResultsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ResultsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ResultsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ResultsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.ResultsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.ResultsGrid.Location = New System.Drawing.Point(8, 6)
        Me.ResultsGrid.Name = "grdFolders"
        Me.ResultsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsGrid.Size = New System.Drawing.Size(657, 262)
        Me.ResultsGrid.TabIndex = 185
        '
        'ImportButton
        '
        Me.ImportButton.Enabled = False
        Me.ImportButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ImportButton.Location = New System.Drawing.Point(558, 280)
        Me.ImportButton.Name = "btnSearchPattern"
        Me.ImportButton.Size = New System.Drawing.Size(107, 26)
        Me.ImportButton.TabIndex = 184
        Me.ImportButton.Text = "Set Search &Pattern"
        Me.ImportButton.UseVisualStyleBackColor = True
        '
        'ExportButton
        '
        Me.ExportButton.AutoSize = True
        Me.ExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportButton.FlatAppearance.BorderSize = 0
        Me.ExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportButton.Location = New System.Drawing.Point(411, 44)
        Me.ExportButton.Name = "cmdShareProfileInfo"
        Me.ExportButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportButton.TabIndex = 171
        Me.ExportButton.UseVisualStyleBackColor = False
        Me.ExportButton.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(11, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 170
        Me.Label2.Text = "Scan Profile (Shares):"
        Me.Label2.Visible = False
        '
        'ReportTypeComboBox
        '
        Me.ReportTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReportTypeComboBox.FormattingEnabled = True
        Me.ReportTypeComboBox.Location = New System.Drawing.Point(122, 44)
        Me.ReportTypeComboBox.Name = "cboSavedShareProfiles"
        Me.ReportTypeComboBox.Size = New System.Drawing.Size(281, 22)
        Me.ReportTypeComboBox.TabIndex = 169
        Me.ReportTypeComboBox.Visible = False
        '
        'PreviousButton
        '
        Me.PreviousButton.Location = New System.Drawing.Point(607, 150)
        Me.PreviousButton.Name = "cmdRemove"
        Me.PreviousButton.Size = New System.Drawing.Size(64, 23)
        Me.PreviousButton.TabIndex = 77
        Me.PreviousButton.Text = "Re&move"
        Me.PreviousButton.UseVisualStyleBackColor = True
        Me.PreviousButton.Visible = False
        '
        'ShowAdvancedCheckBox
        '
        Me.ShowAdvancedCheckBox.AutoSize = True
        Me.ShowAdvancedCheckBox.Location = New System.Drawing.Point(13, 301)
        Me.ShowAdvancedCheckBox.Name = "chkFiles"
        Me.ShowAdvancedCheckBox.Size = New System.Drawing.Size(191, 18)
        Me.ShowAdvancedCheckBox.TabIndex = 76
        Me.ShowAdvancedCheckBox.Text = "I&nclude files present inside folders"
        Me.ShowAdvancedCheckBox.UseVisualStyleBackColor = True
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(537, 21)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(128, 25)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "Browse and Select..."
        Me.AddServer.UseVisualStyleBackColor = True
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(607, 110)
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
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(13, 280)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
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
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(445, 280)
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
        Me.txtFolderPath.Location = New System.Drawing.Point(13, 23)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(456, 21)
        Me.txtFolderPath.TabIndex = 35
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(475, 22)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(60, 23)
        Me.cmdAddFolder.TabIndex = 36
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
        Me.lvwFolders.Location = New System.Drawing.Point(14, 68)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(587, 197)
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
        Me.Label1.Location = New System.Drawing.Point(10, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Share/Folder UNC Path:"
        '
        'AdvancedPanel
        '
        Me.AdvancedPanel.Controls.Add(Me.ScopeGroupBox)
        Me.AdvancedPanel.Controls.Add(Me.DenyPermissionsCheckBox)
        Me.AdvancedPanel.Controls.Add(Me.ReadOnlyCheckBox)
        Me.AdvancedPanel.Controls.Add(Me.PermissionsGroupBox)
        Me.AdvancedPanel.Controls.Add(Me.ListAllCheckBox)
        Me.AdvancedPanel.Location = New System.Drawing.Point(0, 87)
        Me.AdvancedPanel.Name = "pnlPermissions"
        Me.AdvancedPanel.Size = New System.Drawing.Size(674, 328)
        Me.AdvancedPanel.TabIndex = 163
        Me.AdvancedPanel.Tag = "permissions"
        '
        'ScopeGroupBox
        '
        Me.ScopeGroupBox.Controls.Add(Me.FolderTreeView)
        Me.ScopeGroupBox.Controls.Add(Me.PermissionsTreeView)
        Me.ScopeGroupBox.Controls.Add(Me.ScopeAllRadioButton)
        Me.ScopeGroupBox.Controls.Add(Me.ScopeFolderRadioButton)
        Me.ScopeGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ScopeGroupBox.Location = New System.Drawing.Point(24, 81)
        Me.ScopeGroupBox.Name = "GroupBox1"
        Me.ScopeGroupBox.Size = New System.Drawing.Size(614, 206)
        Me.ScopeGroupBox.TabIndex = 20
        Me.ScopeGroupBox.TabStop = False
        Me.ScopeGroupBox.Text = "Permissions"
        '
        'FolderTreeView
        '
        Me.FolderTreeView.CheckBoxes = True
        Me.FolderTreeView.Location = New System.Drawing.Point(19, 40)
        Me.FolderTreeView.Name = "trvBasicPermissions"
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
        Me.FolderTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6})
        Me.FolderTreeView.Size = New System.Drawing.Size(249, 157)
        Me.FolderTreeView.TabIndex = 15
        '
        'PermissionsTreeView
        '
        Me.PermissionsTreeView.CheckBoxes = True
        Me.PermissionsTreeView.Location = New System.Drawing.Point(309, 40)
        Me.PermissionsTreeView.Name = "trvAdvancedPermissions"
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
        Me.PermissionsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
        Me.PermissionsTreeView.Size = New System.Drawing.Size(272, 159)
        Me.PermissionsTreeView.TabIndex = 15
        '
        'ScopeAllRadioButton
        '
        Me.ScopeAllRadioButton.AutoSize = True
        Me.ScopeAllRadioButton.Location = New System.Drawing.Point(291, 17)
        Me.ScopeAllRadioButton.Name = "optAdvPermission"
        Me.ScopeAllRadioButton.Size = New System.Drawing.Size(118, 17)
        Me.ScopeAllRadioButton.TabIndex = 19
        Me.ScopeAllRadioButton.TabStop = True
        Me.ScopeAllRadioButton.Text = "&Special Permissions"
        Me.ScopeAllRadioButton.UseVisualStyleBackColor = True
        '
        'ScopeFolderRadioButton
        '
        Me.ScopeFolderRadioButton.AutoSize = True
        Me.ScopeFolderRadioButton.Location = New System.Drawing.Point(4, 17)
        Me.ScopeFolderRadioButton.Name = "optBasicPermission"
        Me.ScopeFolderRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.ScopeFolderRadioButton.TabIndex = 18
        Me.ScopeFolderRadioButton.TabStop = True
        Me.ScopeFolderRadioButton.Text = "&Basic Permissions"
        Me.ScopeFolderRadioButton.UseVisualStyleBackColor = True
        '
        'DenyPermissionsCheckBox
        '
        Me.DenyPermissionsCheckBox.Location = New System.Drawing.Point(595, 99)
        Me.DenyPermissionsCheckBox.Name = "chkDenyInherited"
        Me.DenyPermissionsCheckBox.Size = New System.Drawing.Size(10, 10)
        Me.DenyPermissionsCheckBox.TabIndex = 7
        Me.DenyPermissionsCheckBox.Text = "Deny(Inherited)"
        Me.DenyPermissionsCheckBox.UseVisualStyleBackColor = True
        Me.DenyPermissionsCheckBox.Visible = False
        '
        'ReadOnlyCheckBox
        '
        Me.ReadOnlyCheckBox.Location = New System.Drawing.Point(591, 140)
        Me.ReadOnlyCheckBox.Name = "chkAllowInherited"
        Me.ReadOnlyCheckBox.Size = New System.Drawing.Size(10, 10)
        Me.ReadOnlyCheckBox.TabIndex = 6
        Me.ReadOnlyCheckBox.Text = "Allow(Inherited)"
        Me.ReadOnlyCheckBox.UseVisualStyleBackColor = True
        Me.ReadOnlyCheckBox.Visible = False
        '
        'PermissionsGroupBox
        '
        Me.PermissionsGroupBox.Controls.Add(Me.ScopeNoneRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.ScopeCustomRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.ScopeDefaultRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.IncludeInheritedCheckBox)
        Me.PermissionsGroupBox.Controls.Add(Me.IncludeSystemCheckBox)
        Me.PermissionsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PermissionsGroupBox.Location = New System.Drawing.Point(24, 8)
        Me.PermissionsGroupBox.Name = "GroupBox3"
        Me.PermissionsGroupBox.Size = New System.Drawing.Size(614, 67)
        Me.PermissionsGroupBox.TabIndex = 14
        Me.PermissionsGroupBox.TabStop = False
        Me.PermissionsGroupBox.Text = "ACE Type"
        '
        'ScopeNoneRadioButton
        '
        Me.ScopeNoneRadioButton.AutoSize = True
        Me.ScopeNoneRadioButton.Location = New System.Drawing.Point(377, 42)
        Me.ScopeNoneRadioButton.Name = "optShowExplicit"
        Me.ScopeNoneRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.ScopeNoneRadioButton.TabIndex = 10
        Me.ScopeNoneRadioButton.TabStop = True
        Me.ScopeNoneRadioButton.Text = "Show &explicit only"
        Me.ScopeNoneRadioButton.UseVisualStyleBackColor = True
        '
        'ScopeCustomRadioButton
        '
        Me.ScopeCustomRadioButton.AutoSize = True
        Me.ScopeCustomRadioButton.Location = New System.Drawing.Point(252, 42)
        Me.ScopeCustomRadioButton.Name = "optShowInherited"
        Me.ScopeCustomRadioButton.Size = New System.Drawing.Size(117, 17)
        Me.ScopeCustomRadioButton.TabIndex = 9
        Me.ScopeCustomRadioButton.TabStop = True
        Me.ScopeCustomRadioButton.Text = "Show &inherited only"
        Me.ScopeCustomRadioButton.UseVisualStyleBackColor = True
        '
        'ScopeDefaultRadioButton
        '
        Me.ScopeDefaultRadioButton.AutoSize = True
        Me.ScopeDefaultRadioButton.Location = New System.Drawing.Point(15, 42)
        Me.ScopeDefaultRadioButton.Name = "optShowBoth"
        Me.ScopeDefaultRadioButton.Size = New System.Drawing.Size(227, 17)
        Me.ScopeDefaultRadioButton.TabIndex = 8
        Me.ScopeDefaultRadioButton.TabStop = True
        Me.ScopeDefaultRadioButton.Text = "Show &both inherited and explicitly assigned"
        Me.ScopeDefaultRadioButton.UseVisualStyleBackColor = True
        '
        'IncludeInheritedCheckBox
        '
        Me.IncludeInheritedCheckBox.AutoSize = True
        Me.IncludeInheritedCheckBox.Location = New System.Drawing.Point(15, 17)
        Me.IncludeInheritedCheckBox.Name = "chkAllow"
        Me.IncludeInheritedCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.IncludeInheritedCheckBox.TabIndex = 4
        Me.IncludeInheritedCheckBox.Text = "&Allow"
        Me.IncludeInheritedCheckBox.UseVisualStyleBackColor = True
        '
        'IncludeSystemCheckBox
        '
        Me.IncludeSystemCheckBox.AutoSize = True
        Me.IncludeSystemCheckBox.Location = New System.Drawing.Point(87, 17)
        Me.IncludeSystemCheckBox.Name = "chkDeny"
        Me.IncludeSystemCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.IncludeSystemCheckBox.TabIndex = 5
        Me.IncludeSystemCheckBox.Text = "&Deny"
        Me.IncludeSystemCheckBox.UseVisualStyleBackColor = True
        '
        'ListAllCheckBox
        '
        Me.ListAllCheckBox.AutoSize = True
        Me.ListAllCheckBox.Location = New System.Drawing.Point(23, 309)
        Me.ListAllCheckBox.Name = "chkExactPerms"
        Me.ListAllCheckBox.Size = New System.Drawing.Size(347, 17)
        Me.ListAllCheckBox.TabIndex = 3
        Me.ListAllCheckBox.Text = "Show exact &match (folders/files that have exactly these permissions)"
        Me.ListAllCheckBox.UseVisualStyleBackColor = True
        '
        'SearchOptionsPanel
        '
        Me.SearchOptionsPanel.Controls.Add(Me.SearchStartTextBox)
        Me.SearchOptionsPanel.Controls.Add(Me.SearchEndTextBox)
        Me.SearchOptionsPanel.Controls.Add(Me.SearchStartLabel)
        Me.SearchOptionsPanel.Controls.Add(Me.SearchEndLabel)
        Me.SearchOptionsPanel.Location = New System.Drawing.Point(0, 87)
        Me.SearchOptionsPanel.Name = "pnlReportName"
        Me.SearchOptionsPanel.Size = New System.Drawing.Size(674, 328)
        Me.SearchOptionsPanel.TabIndex = 15
        '
        'SearchStartTextBox
        '
        Me.SearchStartTextBox.Location = New System.Drawing.Point(152, 64)
        Me.SearchStartTextBox.Name = "txtReportDecription"
        Me.SearchStartTextBox.Size = New System.Drawing.Size(371, 20)
        Me.SearchStartTextBox.TabIndex = 3
        '
        'SearchEndTextBox
        '
        Me.SearchEndTextBox.Location = New System.Drawing.Point(152, 30)
        Me.SearchEndTextBox.Name = "txtReportName"
        Me.SearchEndTextBox.Size = New System.Drawing.Size(241, 20)
        Me.SearchEndTextBox.TabIndex = 2
        '
        'SearchStartLabel
        '
        Me.SearchStartLabel.AutoSize = True
        Me.SearchStartLabel.Location = New System.Drawing.Point(41, 67)
        Me.SearchStartLabel.Name = "Label10"
        Me.SearchStartLabel.Size = New System.Drawing.Size(100, 13)
        Me.SearchStartLabel.TabIndex = 1
        Me.SearchStartLabel.Text = "Search Description:"
        Me.SearchStartLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SearchEndLabel
        '
        Me.SearchEndLabel.AutoSize = True
        Me.SearchEndLabel.Location = New System.Drawing.Point(41, 33)
        Me.SearchEndLabel.Name = "Label11"
        Me.SearchEndLabel.Size = New System.Drawing.Size(75, 13)
        Me.SearchEndLabel.TabIndex = 0
        Me.SearchEndLabel.Text = "Search Name:"
        Me.SearchEndLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SearchLayoutPanel
        '
        Me.SearchLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.SearchLayoutPanel.ColumnCount = 1
        Me.SearchLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchLayoutPanel.Location = New System.Drawing.Point(0, 78)
        Me.SearchLayoutPanel.Name = "TableLayoutPanel1"
        Me.SearchLayoutPanel.RowCount = 1
        Me.SearchLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SearchLayoutPanel.Size = New System.Drawing.Size(693, 3)
        Me.SearchLayoutPanel.TabIndex = 164
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me.ResultCountLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.SummaryGrid)
        Me.pnlAccountsSelection.Controls.Add(Me.ValidateButton)
        Me.pnlAccountsSelection.Controls.Add(Me.InstructionLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.DescriptionLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.NoteLabel)
        Me.pnlAccountsSelection.Controls.Add(Me.HelpButton)
        Me.pnlAccountsSelection.Controls.Add(Me.ResetButton)
        Me.pnlAccountsSelection.Controls.Add(Me.DomainComboBox)
        Me.pnlAccountsSelection.Controls.Add(Me.SearchButton)
        Me.pnlAccountsSelection.Controls.Add(Me.BrowseButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AddAccountButton)
        Me.pnlAccountsSelection.Controls.Add(Me.RemoveSelectedButton)
        Me.pnlAccountsSelection.Controls.Add(Me.AccountSearchTextBox)
        Me.pnlAccountsSelection.Controls.Add(Me.lvwSelectedAccounts)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(0, 87)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 328)
        Me.pnlAccountsSelection.TabIndex = 165
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        'ResultCountLabel
        '
        Me.ResultCountLabel.AutoSize = True
        Me.ResultCountLabel.Location = New System.Drawing.Point(100, 34)
        Me.ResultCountLabel.Name = "lblExampleSelectedAccounts"
        Me.ResultCountLabel.Size = New System.Drawing.Size(298, 56)
        Me.ResultCountLabel.TabIndex = 173
        Me.ResultCountLabel.Text = resources.GetString("lblExampleSelectedAccounts.Text")
        Me.ResultCountLabel.Visible = False
        '
        'SummaryGrid
        '
        Me.SummaryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SummaryGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.SummaryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SummaryGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.SummaryGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SummaryGrid.Location = New System.Drawing.Point(23, 8)
        Me.SummaryGrid.Name = "grdSelectedAccounts"
        Me.SummaryGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SummaryGrid.Size = New System.Drawing.Size(642, 310)
        Me.SummaryGrid.TabIndex = 172
        '
        'ValidateButton
        '
        Me.ValidateButton.AutoSize = True
        Me.ValidateButton.BackColor = System.Drawing.SystemColors.Control
        Me.ValidateButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ValidateButton.FlatAppearance.BorderSize = 0
        Me.ValidateButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ValidateButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ValidateButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ValidateButton.Location = New System.Drawing.Point(480, 66)
        Me.ValidateButton.Name = "Button1"
        Me.ValidateButton.Size = New System.Drawing.Size(22, 22)
        Me.ValidateButton.TabIndex = 171
        Me.ValidateButton.UseVisualStyleBackColor = False
        Me.ValidateButton.Visible = False
        '
        'InstructionLabel
        '
        Me.InstructionLabel.AutoSize = True
        Me.InstructionLabel.Location = New System.Drawing.Point(20, 56)
        Me.InstructionLabel.Name = "Label5"
        Me.InstructionLabel.Size = New System.Drawing.Size(154, 14)
        Me.InstructionLabel.TabIndex = 170
        Me.InstructionLabel.Text = "Accounts from domain/server:"
        Me.InstructionLabel.Visible = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(20, 13)
        Me.DescriptionLabel.Name = "Label7"
        Me.DescriptionLabel.Size = New System.Drawing.Size(83, 14)
        Me.DescriptionLabel.TabIndex = 169
        Me.DescriptionLabel.Text = "Account name :"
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
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(573, 144)
        Me.HelpButton.Name = "cmdReset"
        Me.HelpButton.Size = New System.Drawing.Size(92, 23)
        Me.HelpButton.TabIndex = 167
        Me.HelpButton.Text = "Re&set"
        Me.HelpButton.UseVisualStyleBackColor = True
        Me.HelpButton.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(529, 8)
        Me.ResetButton.Name = "cmdBrowse"
        Me.ResetButton.Size = New System.Drawing.Size(124, 22)
        Me.ResetButton.TabIndex = 165
        Me.ResetButton.Text = "Browse and Select..."
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'DomainComboBox
        '
        Me.DomainComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DomainComboBox.FormattingEnabled = True
        Me.DomainComboBox.Location = New System.Drawing.Point(255, 66)
        Me.DomainComboBox.Name = "cboSavedUserProfiiles"
        Me.DomainComboBox.Size = New System.Drawing.Size(214, 22)
        Me.DomainComboBox.TabIndex = 158
        Me.DomainComboBox.Visible = False
        '
        'SearchButton
        '
        Me.SearchButton.Location = New System.Drawing.Point(573, 115)
        Me.SearchButton.Name = "cmdRemoveAccounts"
        Me.SearchButton.Size = New System.Drawing.Size(92, 23)
        Me.SearchButton.TabIndex = 164
        Me.SearchButton.Text = " Rem&ove"
        Me.SearchButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.SearchButton.UseVisualStyleBackColor = True
        Me.SearchButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(661, 309)
        Me.BrowseButton.Name = "cmdLoadLocalAccounts"
        Me.BrowseButton.Size = New System.Drawing.Size(10, 23)
        Me.BrowseButton.TabIndex = 163
        Me.BrowseButton.Text = " &Local Accounts..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        '
        'AddAccountButton
        '
        Me.AddAccountButton.AutoSize = True
        Me.AddAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddAccountButton.FlatAppearance.BorderSize = 0
        Me.AddAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddAccountButton.Location = New System.Drawing.Point(508, 67)
        Me.AddAccountButton.Name = "cmdUserAcctInfo"
        Me.AddAccountButton.Size = New System.Drawing.Size(22, 22)
        Me.AddAccountButton.TabIndex = 152
        Me.AddAccountButton.UseVisualStyleBackColor = False
        Me.AddAccountButton.Visible = False
        '
        'RemoveSelectedButton
        '
        Me.RemoveSelectedButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.RemoveSelectedButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveSelectedButton.Location = New System.Drawing.Point(462, 8)
        Me.RemoveSelectedButton.Name = "cmdAdUserAccounts"
        Me.RemoveSelectedButton.Size = New System.Drawing.Size(61, 23)
        Me.RemoveSelectedButton.TabIndex = 151
        Me.RemoveSelectedButton.Text = "A&dd"
        Me.RemoveSelectedButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveSelectedButton.UseVisualStyleBackColor = True
        '
        'AccountSearchTextBox
        '
        Me.AccountSearchTextBox.Location = New System.Drawing.Point(103, 11)
        Me.AccountSearchTextBox.Name = "txtSpecifyAccountName"
        Me.AccountSearchTextBox.Size = New System.Drawing.Size(353, 20)
        Me.AccountSearchTextBox.TabIndex = 150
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
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(539, 191)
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
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(20, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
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
        'PictureBoxInfo
        '
        Me.PictureBoxInfo.BackColor = System.Drawing.Color.White
        Me.PictureBoxInfo.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBoxInfo.Location = New System.Drawing.Point(625, 18)
        Me.PictureBoxInfo.Name = "PictureBox2"
        Me.PictureBoxInfo.Size = New System.Drawing.Size(49, 54)
        Me.PictureBoxInfo.TabIndex = 16
        Me.PictureBoxInfo.TabStop = False
        '
        'PictureBoxWarning
        '
        Me.PictureBoxWarning.BackColor = System.Drawing.Color.White
        Me.PictureBoxWarning.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBoxWarning.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxWarning.Name = "PictureBox1"
        Me.PictureBoxWarning.Size = New System.Drawing.Size(677, 76)
        Me.PictureBoxWarning.TabIndex = 12
        Me.PictureBoxWarning.TabStop = False
        '
        'frmManagerPowerSearchWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.AdvancedPanel)
        Me.Controls.Add(Me.SearchOptionsPanel)
        Me.Controls.Add(Me.SearchLayoutPanel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.RemoveAccountButton)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.PictureBoxInfo)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.PictureBoxWarning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManagerPowerSearchWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizardForPermission"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedPanel.ResumeLayout(False)
        Me.AdvancedPanel.PerformLayout()
        Me.ScopeGroupBox.ResumeLayout(False)
        Me.ScopeGroupBox.PerformLayout()
        Me.PermissionsGroupBox.ResumeLayout(False)
        Me.PermissionsGroupBox.PerformLayout()
        Me.SearchOptionsPanel.ResumeLayout(False)
        Me.SearchOptionsPanel.PerformLayout()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        CType(Me.SummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
