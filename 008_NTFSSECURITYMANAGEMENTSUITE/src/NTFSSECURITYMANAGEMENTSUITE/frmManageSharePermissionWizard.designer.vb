Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManageSharePermissionWizard))
        Me.pnlFolders = New System.Windows.Forms.Panel()
        Me._shareFoldersGrid = New System.Windows.Forms.DataGridView()
        Me._browseButton2 = New System.Windows.Forms.Button()
        Me.AddServer = New System.Windows.Forms.Button()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.pnlAccountsSelection = New System.Windows.Forms.Panel()
        Me._accountsGrid2 = New System.Windows.Forms.DataGridView()
        Me._accountNameColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._folderPathColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._denyRadio = New System.Windows.Forms.RadioButton()
        Me._allowRadio = New System.Windows.Forms.RadioButton()
        Me._permissionsGrid = New System.Windows.Forms.DataGridView()
        Me._permissionLevelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._inheritanceColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._accessTypeColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me._appliesToColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me._applyPermissionsButton = New System.Windows.Forms.Button()
        Me._statusLabel = New System.Windows.Forms.Label()
        Me._folderCountLabel = New System.Windows.Forms.Label()
        Me._instructionsLabel = New System.Windows.Forms.Label()
        Me._skipButton = New System.Windows.Forms.Button()
        Me._selectAllButton = New System.Windows.Forms.Button()
        Me._accountComboBox = New System.Windows.Forms.ComboBox()
        Me._addAccountButton = New System.Windows.Forms.Button()
        Me._removeAccountButton = New System.Windows.Forms.Button()
        Me._editAccessButton = New System.Windows.Forms.Button()
        Me._searchTextBox = New System.Windows.Forms.TextBox()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me._revokeButton = New System.Windows.Forms.Button()
        Me._warningPicture = New System.Windows.Forms.PictureBox()
        Me._warningLabel = New System.Windows.Forms.Label()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me._bannerPicture = New System.Windows.Forms.PictureBox()
        Me.pnlAccessType = New System.Windows.Forms.Panel()
        Me._accountsGridPanel = New System.Windows.Forms.Panel()
        Me._selectedFoldersGrid = New System.Windows.Forms.DataGridView()
        Me._refreshButton = New System.Windows.Forms.Button()
        Me._accountsTitleLabel = New System.Windows.Forms.Label()
        Me._accountFilterBox = New System.Windows.Forms.TextBox()
        Me._loadAccountsButton = New System.Windows.Forms.Button()
        Me._clearSelectionButton = New System.Windows.Forms.Button()
        Me._selectedAccountsView = New System.Windows.Forms.ListView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me._accountTree = New System.Windows.Forms.TreeView()
        Me._accessOptionsPanel = New System.Windows.Forms.Panel()
        Me._modifyRadio = New System.Windows.Forms.RadioButton()
        Me._accountsView = New System.Windows.Forms.ListView()
        Me._customRadio = New System.Windows.Forms.RadioButton()
        Me._noAccessRadio = New System.Windows.Forms.RadioButton()
        Me._traverseRadio = New System.Windows.Forms.RadioButton()
        Me._permissionsView = New System.Windows.Forms.ListView()
        Me._fullControlRadio = New System.Windows.Forms.RadioButton()
        Me._readOnlyRadio = New System.Windows.Forms.RadioButton()
        Me._domainComboBox = New System.Windows.Forms.ComboBox()
        Me._folderTitleLabel = New System.Windows.Forms.Label()
        Me._folderTree = New System.Windows.Forms.TreeView()
        Me._accessOptionsGroup = New System.Windows.Forms.GroupBox()
        Me._accountLabel = New System.Windows.Forms.Label()
        Me._inheritanceComboBox = New System.Windows.Forms.ComboBox()
        Me._appliesToComboBox = New System.Windows.Forms.ComboBox()
        Me._accessTypeLabel = New System.Windows.Forms.Label()
        Me._sharePathsGroup = New System.Windows.Forms.GroupBox()
        Me._helpToolTip2 = New System.Windows.Forms.ToolTip(Me._components)
        Me.pnlFolders.SuspendLayout()
        CType(Me._shareFoldersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAccountsSelection.SuspendLayout()
        CType(Me._accountsGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._permissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._warningPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._bannerPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAccessType.SuspendLayout()
        Me._accountsGridPanel.SuspendLayout()
        CType(Me._selectedFoldersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._accessOptionsPanel.SuspendLayout()
        Me._accessOptionsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFolders
        '
        Me.pnlFolders.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFolders.Controls.Add(Me._shareFoldersGrid)
        Me.pnlFolders.Controls.Add(Me._browseButton2)
        Me.pnlFolders.Controls.Add(Me.AddServer)
        Me.pnlFolders.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.pnlFolders.Controls.Add(Me.chkSelectAllFolders)
        Me.pnlFolders.Controls.Add(Me.txtFolderPath)
        Me.pnlFolders.Controls.Add(Me.cmdAddFolder)
        Me.pnlFolders.Controls.Add(Me.lvwFolders)
        Me.pnlFolders.Controls.Add(Me.Label1)
        Me.pnlFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlFolders.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFolders.Location = New System.Drawing.Point(4, 80)
        Me.pnlFolders.Name = "pnlFolders"
        Me.pnlFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlFolders.Size = New System.Drawing.Size(674, 320)
        Me.pnlFolders.TabIndex = 88
        Me.pnlFolders.Text = "Domains/Servers: "
        '
        '_shareFoldersGrid
        '
        Me._shareFoldersGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me._shareFoldersGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me._shareFoldersGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me._shareFoldersGrid.DefaultCellStyle = DataGridViewCellStyle14
        Me._shareFoldersGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me._shareFoldersGrid.Location = New System.Drawing.Point(5, 6)
        Me._shareFoldersGrid.Name = "grdSharePath"
        Me._shareFoldersGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._shareFoldersGrid.Size = New System.Drawing.Size(664, 309)
        Me._shareFoldersGrid.TabIndex = 176
        '
        '_browseButton2
        '
        Me._browseButton2.Location = New System.Drawing.Point(604, 69)
        Me._browseButton2.Name = "cmdRemove"
        Me._browseButton2.Size = New System.Drawing.Size(64, 23)
        Me._browseButton2.TabIndex = 77
        Me._browseButton2.Text = "Re&move"
        Me._browseButton2.UseVisualStyleBackColor = True
        Me._browseButton2.Visible = False
        '
        'AddServer
        '
        Me.AddServer.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AddServer.Location = New System.Drawing.Point(604, 35)
        Me.AddServer.Name = "AddServer"
        Me.AddServer.Size = New System.Drawing.Size(63, 25)
        Me.AddServer.TabIndex = 75
        Me.AddServer.Text = "&Add From"
        Me.AddServer.UseVisualStyleBackColor = True
        Me.AddServer.Visible = False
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
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(140, 5)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(395, 21)
        Me.txtFolderPath.TabIndex = 35
        Me.txtFolderPath.Visible = False
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(541, 3)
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
        Me.lvwFolders.Location = New System.Drawing.Point(6, 5)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(656, 307)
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
        Me.Label1.Location = New System.Drawing.Point(16, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Enter Share UNC Path:"
        Me.Label1.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(596, 419)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 187
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBack.Location = New System.Drawing.Point(435, 419)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBack.Size = New System.Drawing.Size(73, 25)
        Me.cmdBack.TabIndex = 186
        Me.cmdBack.Text = "&Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNext.Location = New System.Drawing.Point(516, 419)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(73, 25)
        Me.cmdNext.TabIndex = 185
        Me.cmdNext.Text = "&Next"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'pnlAccountsSelection
        '
        Me.pnlAccountsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.pnlAccountsSelection.Controls.Add(Me._accountsGrid2)
        Me.pnlAccountsSelection.Controls.Add(Me._denyRadio)
        Me.pnlAccountsSelection.Controls.Add(Me._allowRadio)
        Me.pnlAccountsSelection.Controls.Add(Me._permissionsGrid)
        Me.pnlAccountsSelection.Controls.Add(Me._applyPermissionsButton)
        Me.pnlAccountsSelection.Controls.Add(Me._statusLabel)
        Me.pnlAccountsSelection.Controls.Add(Me._folderCountLabel)
        Me.pnlAccountsSelection.Controls.Add(Me._instructionsLabel)
        Me.pnlAccountsSelection.Controls.Add(Me._skipButton)
        Me.pnlAccountsSelection.Controls.Add(Me._selectAllButton)
        Me.pnlAccountsSelection.Controls.Add(Me._accountComboBox)
        Me.pnlAccountsSelection.Controls.Add(Me._addAccountButton)
        Me.pnlAccountsSelection.Controls.Add(Me._removeAccountButton)
        Me.pnlAccountsSelection.Controls.Add(Me._editAccessButton)
        Me.pnlAccountsSelection.Controls.Add(Me._searchTextBox)
        Me.pnlAccountsSelection.Controls.Add(Me.ListView3)
        Me.pnlAccountsSelection.Controls.Add(Me.Label4)
        Me.pnlAccountsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlAccountsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccountsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlAccountsSelection.Location = New System.Drawing.Point(4, 80)
        Me.pnlAccountsSelection.Name = "pnlAccountsSelection"
        Me.pnlAccountsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlAccountsSelection.Size = New System.Drawing.Size(674, 319)
        Me.pnlAccountsSelection.TabIndex = 188
        Me.pnlAccountsSelection.Tag = "usersel"
        '
        '_accountsGrid2
        '
        Me._accountsGrid2.AllowUserToAddRows = False
        Me._accountsGrid2.AllowUserToResizeRows = False
        Me._accountsGrid2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me._accountsGrid2.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me._accountsGrid2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._accountsGrid2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me._accountNameColumn2, Me._folderPathColumn})
        Me._accountsGrid2.Location = New System.Drawing.Point(23, 130)
        Me._accountsGrid2.Name = "grdRevokePermissions"
        Me._accountsGrid2.Size = New System.Drawing.Size(535, 180)
        Me._accountsGrid2.TabIndex = 175
        '
        '_accountNameColumn2
        '
        Me._accountNameColumn2.HeaderText = "Account Name"
        Me._accountNameColumn2.Name = "DataGridViewTextBoxColumn1"
        '
        '_folderPathColumn
        '
        Me._folderPathColumn.HeaderText = "Type"
        Me._folderPathColumn.Name = "Type"
        '
        '_denyRadio
        '
        Me._denyRadio.AutoSize = True
        Me._denyRadio.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._denyRadio.Location = New System.Drawing.Point(158, 7)
        Me._denyRadio.Name = "rdorevoke"
        Me._denyRadio.Size = New System.Drawing.Size(140, 18)
        Me._denyRadio.TabIndex = 174
        Me._denyRadio.TabStop = True
        Me._denyRadio.Text = "Re&voke Permissions"
        Me._denyRadio.UseVisualStyleBackColor = True
        '
        '_allowRadio
        '
        Me._allowRadio.AutoSize = True
        Me._allowRadio.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._allowRadio.Location = New System.Drawing.Point(23, 7)
        Me._allowRadio.Name = "rdogrant"
        Me._allowRadio.Size = New System.Drawing.Size(129, 18)
        Me._allowRadio.TabIndex = 173
        Me._allowRadio.TabStop = True
        Me._allowRadio.Text = "&Grant Permissions"
        Me._allowRadio.UseVisualStyleBackColor = True
        '
        '_permissionsGrid
        '
        Me._permissionsGrid.AllowUserToAddRows = False
        Me._permissionsGrid.AllowUserToResizeRows = False
        Me._permissionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me._permissionsGrid.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight
        Me._permissionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._permissionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me._permissionLevelColumn, Me._inheritanceColumn, Me._accessTypeColumn, Me._appliesToColumn})
        Me._permissionsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me._permissionsGrid.Location = New System.Drawing.Point(23, 130)
        Me._permissionsGrid.Name = "grdGrantPermissions"
        Me._permissionsGrid.RowHeadersVisible = False
        Me._permissionsGrid.Size = New System.Drawing.Size(535, 180)
        Me._permissionsGrid.TabIndex = 172
        '
        '_permissionLevelColumn
        '
        Me._permissionLevelColumn.HeaderText = "Account Name"
        Me._permissionLevelColumn.Name = "AccountName"
        '
        '_inheritanceColumn
        '
        Me._inheritanceColumn.HeaderText = "Type"
        Me._inheritanceColumn.Name = "AccountType"
        '
        '_accessTypeColumn
        '
        Me._accessTypeColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._accessTypeColumn.HeaderText = "Access Type"
        Me._accessTypeColumn.Items.AddRange(New Object() {"Allow", "Deny"})
        Me._accessTypeColumn.Name = "AcessType"
        '
        '_appliesToColumn
        '
        Me._appliesToColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._appliesToColumn.HeaderText = "Permissions"
        Me._appliesToColumn.Items.AddRange(New Object() {"Full Control", "Change ", "Read"})
        Me._appliesToColumn.Name = "Permissions"
        '
        '_applyPermissionsButton
        '
        Me._applyPermissionsButton.AutoSize = True
        Me._applyPermissionsButton.BackColor = System.Drawing.SystemColors.Control
        Me._applyPermissionsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me._applyPermissionsButton.FlatAppearance.BorderSize = 0
        Me._applyPermissionsButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._applyPermissionsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._applyPermissionsButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me._applyPermissionsButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._applyPermissionsButton.Location = New System.Drawing.Point(480, 84)
        Me._applyPermissionsButton.Name = "Button1"
        Me._applyPermissionsButton.Size = New System.Drawing.Size(22, 22)
        Me._applyPermissionsButton.TabIndex = 171
        Me._applyPermissionsButton.UseVisualStyleBackColor = False
        '
        '_statusLabel
        '
        Me._statusLabel.AutoSize = True
        Me._statusLabel.Location = New System.Drawing.Point(95, 59)
        Me._statusLabel.Name = "Label5"
        Me._statusLabel.Size = New System.Drawing.Size(154, 14)
        Me._statusLabel.TabIndex = 170
        Me._statusLabel.Text = "Accounts from domain/server:"
        '
        '_folderCountLabel
        '
        Me._folderCountLabel.AutoSize = True
        Me._folderCountLabel.Location = New System.Drawing.Point(166, 32)
        Me._folderCountLabel.Name = "Label7"
        Me._folderCountLabel.Size = New System.Drawing.Size(83, 14)
        Me._folderCountLabel.TabIndex = 169
        Me._folderCountLabel.Text = "Account name :"
        '
        '_instructionsLabel
        '
        Me._instructionsLabel.AutoSize = True
        Me._instructionsLabel.Location = New System.Drawing.Point(23, 88)
        Me._instructionsLabel.Name = "lblSpecifyAccountName"
        Me._instructionsLabel.Size = New System.Drawing.Size(228, 14)
        Me._instructionsLabel.TabIndex = 168
        Me._instructionsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        '
        '_skipButton
        '
        Me._skipButton.Location = New System.Drawing.Point(564, 168)
        Me._skipButton.Name = "cmdReset"
        Me._skipButton.Size = New System.Drawing.Size(92, 23)
        Me._skipButton.TabIndex = 167
        Me._skipButton.Text = "Re&set"
        Me._skipButton.UseVisualStyleBackColor = True
        '
        '_selectAllButton
        '
        Me._selectAllButton.Location = New System.Drawing.Point(255, 55)
        Me._selectAllButton.Name = "cmdBrowse"
        Me._selectAllButton.Size = New System.Drawing.Size(214, 22)
        Me._selectAllButton.TabIndex = 165
        Me._selectAllButton.Text = "B&rowse and Select"
        Me._selectAllButton.UseVisualStyleBackColor = True
        '
        '_accountComboBox
        '
        Me._accountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._accountComboBox.FormattingEnabled = True
        Me._accountComboBox.Location = New System.Drawing.Point(257, 83)
        Me._accountComboBox.Name = "cboSavedUserProfiiles"
        Me._accountComboBox.Size = New System.Drawing.Size(214, 22)
        Me._accountComboBox.TabIndex = 158
        '
        '_addAccountButton
        '
        Me._addAccountButton.Image = My.Resources.Resources.Replace_Delete
        Me._addAccountButton.Location = New System.Drawing.Point(564, 130)
        Me._addAccountButton.Name = "cmdRemoveAccounts"
        Me._addAccountButton.Size = New System.Drawing.Size(92, 23)
        Me._addAccountButton.TabIndex = 164
        Me._addAccountButton.Text = " Rem&ove"
        Me._addAccountButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._addAccountButton.UseVisualStyleBackColor = True
        '
        '_removeAccountButton
        '
        Me._removeAccountButton.AutoSize = True
        Me._removeAccountButton.BackColor = System.Drawing.SystemColors.Control
        Me._removeAccountButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me._removeAccountButton.FlatAppearance.BorderSize = 0
        Me._removeAccountButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._removeAccountButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._removeAccountButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me._removeAccountButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._removeAccountButton.Location = New System.Drawing.Point(576, 31)
        Me._removeAccountButton.Name = "cmdUserAcctInfo"
        Me._removeAccountButton.Size = New System.Drawing.Size(22, 22)
        Me._removeAccountButton.TabIndex = 152
        Me._removeAccountButton.UseVisualStyleBackColor = False
        '
        '_editAccessButton
        '
        Me._editAccessButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me._editAccessButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._editAccessButton.Location = New System.Drawing.Point(477, 28)
        Me._editAccessButton.Name = "cmdAdUserAccounts"
        Me._editAccessButton.Size = New System.Drawing.Size(93, 23)
        Me._editAccessButton.TabIndex = 151
        Me._editAccessButton.Text = "A&dd to list"
        Me._editAccessButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._editAccessButton.UseVisualStyleBackColor = True
        '
        '_searchTextBox
        '
        Me._searchTextBox.Location = New System.Drawing.Point(257, 28)
        Me._searchTextBox.Name = "txtSpecifyAccountName"
        Me._searchTextBox.Size = New System.Drawing.Size(214, 20)
        Me._searchTextBox.TabIndex = 150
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
        Me.Label4.Location = New System.Drawing.Point(20, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(140, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        '_revokeButton
        '
        Me._revokeButton.Location = New System.Drawing.Point(10, 419)
        Me._revokeButton.Name = "cmdViewPermission"
        Me._revokeButton.Size = New System.Drawing.Size(139, 23)
        Me._revokeButton.TabIndex = 189
        Me._revokeButton.Text = "&View Existing Permissions"
        Me._revokeButton.UseVisualStyleBackColor = True
        '
        '_warningPicture
        '
        Me._warningPicture.BackColor = System.Drawing.Color.White
        Me._warningPicture.Dock = System.Windows.Forms.DockStyle.Top
        Me._warningPicture.Location = New System.Drawing.Point(0, 0)
        Me._warningPicture.Name = "PictureBox1"
        Me._warningPicture.Size = New System.Drawing.Size(675, 74)
        Me._warningPicture.TabIndex = 175
        Me._warningPicture.TabStop = False
        '
        '_warningLabel
        '
        Me._warningLabel.BackColor = System.Drawing.Color.White
        Me._warningLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._warningLabel.Location = New System.Drawing.Point(7, 21)
        Me._warningLabel.Name = "lblDescription"
        Me._warningLabel.Size = New System.Drawing.Size(607, 43)
        Me._warningLabel.TabIndex = 190
        Me._warningLabel.Text = "Label2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(1, 3)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 191
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_bannerPicture
        '
        Me._bannerPicture.BackColor = System.Drawing.Color.White
        Me._bannerPicture.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me._bannerPicture.Location = New System.Drawing.Point(620, 10)
        Me._bannerPicture.Name = "PictureBox2"
        Me._bannerPicture.Size = New System.Drawing.Size(49, 54)
        Me._bannerPicture.TabIndex = 192
        Me._bannerPicture.TabStop = False
        Me._bannerPicture.Visible = False
        '
        'pnlAccessType
        '
        Me.pnlAccessType.Controls.Add(Me._accountsGridPanel)
        Me.pnlAccessType.Controls.Add(Me._accountTree)
        Me.pnlAccessType.Controls.Add(Me._accessOptionsPanel)
        Me.pnlAccessType.Controls.Add(Me._domainComboBox)
        Me.pnlAccessType.Controls.Add(Me._folderTitleLabel)
        Me.pnlAccessType.Controls.Add(Me._folderTree)
        Me.pnlAccessType.Controls.Add(Me._accessOptionsGroup)
        Me.pnlAccessType.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAccessType.Location = New System.Drawing.Point(4, 80)
        Me.pnlAccessType.Name = "pnlAccessType"
        Me.pnlAccessType.Size = New System.Drawing.Size(674, 326)
        Me.pnlAccessType.TabIndex = 176
        '
        '_accountsGridPanel
        '
        Me._accountsGridPanel.Controls.Add(Me._selectedFoldersGrid)
        Me._accountsGridPanel.Controls.Add(Me._refreshButton)
        Me._accountsGridPanel.Controls.Add(Me._accountsTitleLabel)
        Me._accountsGridPanel.Controls.Add(Me._accountFilterBox)
        Me._accountsGridPanel.Controls.Add(Me._loadAccountsButton)
        Me._accountsGridPanel.Controls.Add(Me._clearSelectionButton)
        Me._accountsGridPanel.Controls.Add(Me._selectedAccountsView)
        Me._accountsGridPanel.Controls.Add(Me.Label18)
        Me._accountsGridPanel.Location = New System.Drawing.Point(92, 98)
        Me._accountsGridPanel.Name = "pnlAddnewAccounts"
        Me._accountsGridPanel.Size = New System.Drawing.Size(573, 222)
        Me._accountsGridPanel.TabIndex = 195
        '
        '_selectedFoldersGrid
        '
        Me._selectedFoldersGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me._selectedFoldersGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me._selectedFoldersGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._selectedFoldersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._selectedFoldersGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me._selectedFoldersGrid.Location = New System.Drawing.Point(0, 0)
        Me._selectedFoldersGrid.Name = "grdAccounts"
        Me._selectedFoldersGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._selectedFoldersGrid.Size = New System.Drawing.Size(573, 222)
        Me._selectedFoldersGrid.TabIndex = 194
        '
        '_refreshButton
        '
        Me._refreshButton.AutoSize = True
        Me._refreshButton.BackColor = System.Drawing.SystemColors.Control
        Me._refreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me._refreshButton.FlatAppearance.BorderSize = 0
        Me._refreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me._refreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._refreshButton.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me._refreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me._refreshButton.Location = New System.Drawing.Point(431, 11)
        Me._refreshButton.Name = "Button2"
        Me._refreshButton.Size = New System.Drawing.Size(22, 22)
        Me._refreshButton.TabIndex = 193
        Me._refreshButton.UseVisualStyleBackColor = False
        Me._refreshButton.Visible = False
        '
        '_accountsTitleLabel
        '
        Me._accountsTitleLabel.AutoSize = True
        Me._accountsTitleLabel.Location = New System.Drawing.Point(7, 12)
        Me._accountsTitleLabel.Name = "Label16"
        Me._accountsTitleLabel.Size = New System.Drawing.Size(88, 15)
        Me._accountsTitleLabel.TabIndex = 185
        Me._accountsTitleLabel.Text = "Account name:"
        Me._accountsTitleLabel.Visible = False
        '
        '_accountFilterBox
        '
        Me._accountFilterBox.Location = New System.Drawing.Point(96, 10)
        Me._accountFilterBox.Name = "txtAccountmultiple"
        Me._accountFilterBox.Size = New System.Drawing.Size(236, 21)
        Me._accountFilterBox.TabIndex = 183
        Me._accountFilterBox.Visible = False
        '
        '_loadAccountsButton
        '
        Me._loadAccountsButton.Image = My.Resources.Resources.Replace_Delete
        Me._loadAccountsButton.Location = New System.Drawing.Point(489, 55)
        Me._loadAccountsButton.Name = "btnRemovemultiple"
        Me._loadAccountsButton.Size = New System.Drawing.Size(81, 23)
        Me._loadAccountsButton.TabIndex = 187
        Me._loadAccountsButton.Text = "Rem&ove"
        Me._loadAccountsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._loadAccountsButton.UseVisualStyleBackColor = True
        Me._loadAccountsButton.Visible = False
        '
        '_clearSelectionButton
        '
        Me._clearSelectionButton.Image = CType(resources.GetObject("btnAddAccountmultiple.Image"), System.Drawing.Image)
        Me._clearSelectionButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._clearSelectionButton.Location = New System.Drawing.Point(338, 9)
        Me._clearSelectionButton.Name = "btnAddAccountmultiple"
        Me._clearSelectionButton.Size = New System.Drawing.Size(87, 23)
        Me._clearSelectionButton.TabIndex = 184
        Me._clearSelectionButton.Text = "A&dd to list"
        Me._clearSelectionButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._clearSelectionButton.UseVisualStyleBackColor = True
        Me._clearSelectionButton.Visible = False
        '
        '_selectedAccountsView
        '
        Me._selectedAccountsView.Location = New System.Drawing.Point(10, 52)
        Me._selectedAccountsView.Name = "lvwAddedAccounts"
        Me._selectedAccountsView.Size = New System.Drawing.Size(474, 166)
        Me._selectedAccountsView.TabIndex = 12
        Me._selectedAccountsView.UseCompatibleStateImageBehavior = False
        Me._selectedAccountsView.Visible = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.Control
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(3, 34)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(207, 15)
        Me.Label18.TabIndex = 186
        Me.Label18.Text = "Accounts:"
        Me.Label18.Visible = False
        '
        '_accountTree
        '
        Me._accountTree.CheckBoxes = True
        Me._accountTree.Location = New System.Drawing.Point(92, 97)
        Me._accountTree.Name = "tvwRemoveUsers"
        Me._accountTree.Size = New System.Drawing.Size(521, 219)
        Me._accountTree.TabIndex = 197
        '
        '_accessOptionsPanel
        '
        Me._accessOptionsPanel.AutoScroll = True
        Me._accessOptionsPanel.Controls.Add(Me._modifyRadio)
        Me._accessOptionsPanel.Controls.Add(Me._accountsView)
        Me._accessOptionsPanel.Controls.Add(Me._customRadio)
        Me._accessOptionsPanel.Controls.Add(Me._noAccessRadio)
        Me._accessOptionsPanel.Controls.Add(Me._traverseRadio)
        Me._accessOptionsPanel.Controls.Add(Me._permissionsView)
        Me._accessOptionsPanel.Controls.Add(Me._fullControlRadio)
        Me._accessOptionsPanel.Controls.Add(Me._readOnlyRadio)
        Me._accessOptionsPanel.Location = New System.Drawing.Point(11, 238)
        Me._accessOptionsPanel.Name = "Panel1"
        Me._accessOptionsPanel.Size = New System.Drawing.Size(32, 10)
        Me._accessOptionsPanel.TabIndex = 191
        Me._accessOptionsPanel.Visible = False
        '
        '_modifyRadio
        '
        Me._modifyRadio.AutoSize = True
        Me._modifyRadio.Location = New System.Drawing.Point(9, 186)
        Me._modifyRadio.Name = "rdobtnNewAccounts"
        Me._modifyRadio.Size = New System.Drawing.Size(405, 19)
        Me._modifyRadio.TabIndex = 194
        Me._modifyRadio.TabStop = True
        Me._modifyRadio.Text = "Add new accounts to the share(s) with the above access permissions"
        Me._modifyRadio.UseVisualStyleBackColor = True
        '
        '_accountsView
        '
        Me._accountsView.CheckBoxes = True
        Me._accountsView.Location = New System.Drawing.Point(294, 465)
        Me._accountsView.Name = "lvwRemoveAccounts"
        Me._accountsView.Size = New System.Drawing.Size(287, 98)
        Me._accountsView.TabIndex = 193
        Me._accountsView.UseCompatibleStateImageBehavior = False
        Me._accountsView.Visible = False
        '
        '_customRadio
        '
        Me._customRadio.AutoSize = True
        Me._customRadio.Location = New System.Drawing.Point(9, 446)
        Me._customRadio.Name = "rdoRemoveSpecificAccounts"
        Me._customRadio.Size = New System.Drawing.Size(267, 19)
        Me._customRadio.TabIndex = 192
        Me._customRadio.TabStop = True
        Me._customRadio.Text = "Remove specific accounts from the share(s)"
        Me._customRadio.UseVisualStyleBackColor = True
        '
        '_noAccessRadio
        '
        Me._noAccessRadio.AutoSize = True
        Me._noAccessRadio.Location = New System.Drawing.Point(9, 422)
        Me._noAccessRadio.Name = "rdoRemoveallAccounts"
        Me._noAccessRadio.Size = New System.Drawing.Size(283, 19)
        Me._noAccessRadio.TabIndex = 191
        Me._noAccessRadio.TabStop = True
        Me._noAccessRadio.Text = "Remove all existing accounts from the share(s)"
        Me._noAccessRadio.UseVisualStyleBackColor = True
        '
        '_traverseRadio
        '
        Me._traverseRadio.AutoSize = True
        Me._traverseRadio.Location = New System.Drawing.Point(9, 398)
        Me._traverseRadio.Name = "rdobtnRemovePermissionAccounts"
        Me._traverseRadio.Size = New System.Drawing.Size(335, 19)
        Me._traverseRadio.TabIndex = 190
        Me._traverseRadio.TabStop = True
        Me._traverseRadio.Text = "Remove accounts having the above access permissions"
        Me._traverseRadio.UseVisualStyleBackColor = True
        '
        '_permissionsView
        '
        Me._permissionsView.CheckBoxes = True
        Me._permissionsView.Location = New System.Drawing.Point(303, 52)
        Me._permissionsView.Name = "lvwSelectedAccounts"
        Me._permissionsView.Size = New System.Drawing.Size(227, 128)
        Me._permissionsView.TabIndex = 189
        Me._permissionsView.UseCompatibleStateImageBehavior = False
        Me._permissionsView.Visible = False
        '
        '_fullControlRadio
        '
        Me._fullControlRadio.AutoSize = True
        Me._fullControlRadio.Location = New System.Drawing.Point(9, 30)
        Me._fullControlRadio.Name = "rdobtnSelecteuser"
        Me._fullControlRadio.Size = New System.Drawing.Size(450, 19)
        Me._fullControlRadio.TabIndex = 8
        Me._fullControlRadio.TabStop = True
        Me._fullControlRadio.Text = "Select specific users of the share(s) and apply the access permissions above"
        Me._fullControlRadio.UseVisualStyleBackColor = True
        '
        '_readOnlyRadio
        '
        Me._readOnlyRadio.AutoSize = True
        Me._readOnlyRadio.Location = New System.Drawing.Point(9, 9)
        Me._readOnlyRadio.Name = "rdoExistingAccounts"
        Me._readOnlyRadio.Size = New System.Drawing.Size(396, 19)
        Me._readOnlyRadio.TabIndex = 7
        Me._readOnlyRadio.TabStop = True
        Me._readOnlyRadio.Text = "Apply above access permissions to all existing accounts in share(s)"
        Me._readOnlyRadio.UseVisualStyleBackColor = True
        '
        '_domainComboBox
        '
        Me._domainComboBox.BackColor = System.Drawing.SystemColors.Window
        Me._domainComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._domainComboBox.FormattingEnabled = True
        Me._domainComboBox.Items.AddRange(New Object() {"Apply above access permissions to all existing accounts in share(s)", "Select specific users of the share(s) and apply the access permissions above", "Add new accounts to the share(s) with the above access permissions", "Remove accounts having the above access permissions", "Remove specific accounts from the share(s)"})
        Me._domainComboBox.Location = New System.Drawing.Point(92, 68)
        Me._domainComboBox.Name = "cboApplyRule"
        Me._domainComboBox.Size = New System.Drawing.Size(521, 23)
        Me._domainComboBox.TabIndex = 194
        '
        '_folderTitleLabel
        '
        Me._folderTitleLabel.AutoSize = True
        Me._folderTitleLabel.Location = New System.Drawing.Point(23, 72)
        Me._folderTitleLabel.Name = "Label3"
        Me._folderTitleLabel.Size = New System.Drawing.Size(68, 15)
        Me._folderTitleLabel.TabIndex = 193
        Me._folderTitleLabel.Text = "Apply Rule:"
        '
        '_folderTree
        '
        Me._folderTree.CheckBoxes = True
        Me._folderTree.Location = New System.Drawing.Point(92, 97)
        Me._folderTree.Name = "tvwSelectUsers"
        Me._folderTree.Size = New System.Drawing.Size(521, 219)
        Me._folderTree.TabIndex = 196
        '
        '_accessOptionsGroup
        '
        Me._accessOptionsGroup.Controls.Add(Me._accountLabel)
        Me._accessOptionsGroup.Controls.Add(Me._inheritanceComboBox)
        Me._accessOptionsGroup.Controls.Add(Me._appliesToComboBox)
        Me._accessOptionsGroup.Controls.Add(Me._accessTypeLabel)
        Me._accessOptionsGroup.Location = New System.Drawing.Point(11, 5)
        Me._accessOptionsGroup.Name = "GroupBox1"
        Me._accessOptionsGroup.Size = New System.Drawing.Size(639, 51)
        Me._accessOptionsGroup.TabIndex = 192
        Me._accessOptionsGroup.TabStop = False
        Me._accessOptionsGroup.Text = "Access && Permissions"
        '
        '_accountLabel
        '
        Me._accountLabel.AutoSize = True
        Me._accountLabel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._accountLabel.Location = New System.Drawing.Point(12, 25)
        Me._accountLabel.Name = "lblAcces"
        Me._accountLabel.Size = New System.Drawing.Size(78, 15)
        Me._accountLabel.TabIndex = 1
        Me._accountLabel.Text = "Access Type:"
        '
        '_inheritanceComboBox
        '
        Me._inheritanceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._inheritanceComboBox.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._inheritanceComboBox.FormattingEnabled = True
        Me._inheritanceComboBox.Items.AddRange(New Object() {"Allow", "Deny"})
        Me._inheritanceComboBox.Location = New System.Drawing.Point(92, 21)
        Me._inheritanceComboBox.Name = "cboAccessType"
        Me._inheritanceComboBox.Size = New System.Drawing.Size(81, 23)
        Me._inheritanceComboBox.TabIndex = 2
        '
        '_appliesToComboBox
        '
        Me._appliesToComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._appliesToComboBox.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._appliesToComboBox.FormattingEnabled = True
        Me._appliesToComboBox.Items.AddRange(New Object() {"Full Control", "Change", "Read"})
        Me._appliesToComboBox.Location = New System.Drawing.Point(266, 20)
        Me._appliesToComboBox.Name = "cboPermission"
        Me._appliesToComboBox.Size = New System.Drawing.Size(94, 23)
        Me._appliesToComboBox.TabIndex = 4
        '
        '_accessTypeLabel
        '
        Me._accessTypeLabel.AutoSize = True
        Me._accessTypeLabel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._accessTypeLabel.Location = New System.Drawing.Point(182, 25)
        Me._accessTypeLabel.Name = "lblPermissions"
        Me._accessTypeLabel.Size = New System.Drawing.Size(81, 15)
        Me._accessTypeLabel.TabIndex = 3
        Me._accessTypeLabel.Text = "Permissions:"
        '
        '_sharePathsGroup
        '
        Me._sharePathsGroup.Location = New System.Drawing.Point(-1, 412)
        Me._sharePathsGroup.Name = "GroupBox2"
        Me._sharePathsGroup.Size = New System.Drawing.Size(681, 2)
        Me._sharePathsGroup.TabIndex = 188
        Me._sharePathsGroup.TabStop = False
        '
        'frmManageSharePermissionWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(675, 447)
        Me.Controls.Add(Me.pnlFolders)
        Me.Controls.Add(Me.pnlAccessType)
        Me.Controls.Add(Me.pnlAccountsSelection)
        Me.Controls.Add(Me._sharePathsGroup)
        Me.Controls.Add(Me._bannerPicture)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me._warningLabel)
        Me.Controls.Add(Me._warningPicture)
        Me.Controls.Add(Me._revokeButton)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManageSharePermissionWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manage Share Permissions Wizard"
        Me.pnlFolders.ResumeLayout(False)
        Me.pnlFolders.PerformLayout()
        CType(Me._shareFoldersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAccountsSelection.ResumeLayout(False)
        Me.pnlAccountsSelection.PerformLayout()
        CType(Me._accountsGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._permissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._warningPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._bannerPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAccessType.ResumeLayout(False)
        Me.pnlAccessType.PerformLayout()
        Me._accountsGridPanel.ResumeLayout(False)
        Me._accountsGridPanel.PerformLayout()
        CType(Me._selectedFoldersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me._accessOptionsPanel.ResumeLayout(False)
        Me._accessOptionsPanel.PerformLayout()
        Me._accessOptionsGroup.ResumeLayout(False)
        Me._accessOptionsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents _shareFoldersGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _browseButton2 As System.Windows.Forms.Button
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents _accountsGrid2 As System.Windows.Forms.DataGridView
    Friend WithEvents _accountNameColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _folderPathColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _denyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _allowRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _permissionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _permissionLevelColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _inheritanceColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _accessTypeColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents _appliesToColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents _applyPermissionsButton As System.Windows.Forms.Button
    Friend WithEvents _statusLabel As System.Windows.Forms.Label
    Friend WithEvents _folderCountLabel As System.Windows.Forms.Label
    Friend WithEvents _instructionsLabel As System.Windows.Forms.Label
    Friend WithEvents _skipButton As System.Windows.Forms.Button
    Friend WithEvents _selectAllButton As System.Windows.Forms.Button
    Friend WithEvents _accountComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _addAccountButton As System.Windows.Forms.Button
    Friend WithEvents _removeAccountButton As System.Windows.Forms.Button
    Friend WithEvents _editAccessButton As System.Windows.Forms.Button
    Friend WithEvents _searchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _revokeButton As System.Windows.Forms.Button
    Friend WithEvents _warningPicture As System.Windows.Forms.PictureBox
    Friend WithEvents _warningLabel As System.Windows.Forms.Label
    Friend WithEvents _bannerPicture As System.Windows.Forms.PictureBox
    Friend WithEvents _accountsGridPanel As System.Windows.Forms.Panel
    Friend WithEvents _selectedFoldersGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _refreshButton As System.Windows.Forms.Button
    Friend WithEvents _accountsTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _accountFilterBox As System.Windows.Forms.TextBox
    Friend WithEvents _loadAccountsButton As System.Windows.Forms.Button
    Friend WithEvents _clearSelectionButton As System.Windows.Forms.Button
    Friend WithEvents _selectedAccountsView As System.Windows.Forms.ListView
    Friend WithEvents _accountTree As System.Windows.Forms.TreeView
    Friend WithEvents _accessOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents _modifyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _accountsView As System.Windows.Forms.ListView
    Friend WithEvents _customRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _noAccessRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _traverseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _permissionsView As System.Windows.Forms.ListView
    Friend WithEvents _fullControlRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _readOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _domainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _folderTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _folderTree As System.Windows.Forms.TreeView
    Friend WithEvents _accessOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _accountLabel As System.Windows.Forms.Label
    Friend WithEvents _inheritanceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _appliesToComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _accessTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _sharePathsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _helpToolTip2 As System.Windows.Forms.ToolTip
End Class
End Namespace
