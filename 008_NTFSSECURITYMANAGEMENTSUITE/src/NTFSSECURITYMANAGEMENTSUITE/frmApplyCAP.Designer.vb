Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmApplyCAP))
        Me.ToolTipOne = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipTwo = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipThree = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTipFour = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.PageFolders = New System.Windows.Forms.TabPage()
        Me.ExampleLabel = New System.Windows.Forms.Label()
        Me.FolderGrid = New System.Windows.Forms.DataGridView()
        Me.IncludeFilesCheck = New System.Windows.Forms.CheckBox()
        Me.ImportInfoButton = New System.Windows.Forms.Button()
        Me.ShareProfileInfoButton = New System.Windows.Forms.Button()
        Me.AddSourceFolderInfoButton = New System.Windows.Forms.Button()
        Me.ApplyToSubFoldersCheck = New System.Windows.Forms.CheckBox()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.ScanProfilesLabel = New System.Windows.Forms.Label()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.FolderPathLabel = New System.Windows.Forms.Label()
        Me.FolderPathTextBox = New System.Windows.Forms.TextBox()
        Me.ScanProfileCombo = New System.Windows.Forms.ComboBox()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.FolderPathList = New System.Windows.Forms.ListView()
        Me.FolderPathHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DomainHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.PageDetails = New System.Windows.Forms.TabPage()
        Me.ChangeInfoButton = New System.Windows.Forms.Button()
        Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.AppliesToTextBox = New System.Windows.Forms.TextBox()
        Me.PermissionEntriesLabel = New System.Windows.Forms.Label()
        Me.AppliesToLabel = New System.Windows.Forms.Label()
        Me.CapList = New System.Windows.Forms.ListView()
        Me.TypeHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PrincipalHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.AccessHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.RulesTree = New System.Windows.Forms.TreeView()
        Me.RulesIntroLabel = New System.Windows.Forms.Label()
        Me.ChangeLink = New System.Windows.Forms.LinkLabel()
        Me.HiddenLabel = New System.Windows.Forms.Label()
        Me.CapCombo = New System.Windows.Forms.ComboBox()
        Me.CapPolicyLabel = New System.Windows.Forms.Label()
        Me.ShapesContainer = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.DividerLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.FrameRectangle = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.PageTemplate = New System.Windows.Forms.TabPage()
        Me.ReportDescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.TemplateDescriptionLabel = New System.Windows.Forms.Label()
        Me.TemplateNameLabel = New System.Windows.Forms.Label()
        Me.PageSummary = New System.Windows.Forms.TabPage()
        Me.SummaryTextBox = New System.Windows.Forms.RichTextBox()
        Me.SelectionSummaryLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.StepTabs = New System.Windows.Forms.TabControl()
        Me.PageStep1 = New System.Windows.Forms.TabPage()
        Me.lblDescrip = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.ExportCurrentCapButton = New System.Windows.Forms.Button()
        Me.ExportInfoButton = New System.Windows.Forms.Button()
        Me.MainTabs.SuspendLayout()
        Me.PageFolders.SuspendLayout()
        CType(Me.FolderGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageDetails.SuspendLayout()
        Me.PageTemplate.SuspendLayout()
        Me.PageSummary.SuspendLayout()
        Me.StepTabs.SuspendLayout()
        Me.PageStep1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.MainTabs.Controls.Add(Me.PageFolders)
        Me.MainTabs.Controls.Add(Me.PageDetails)
        Me.MainTabs.Controls.Add(Me.PageTemplate)
        Me.MainTabs.Controls.Add(Me.PageSummary)
        Me.MainTabs.Location = New System.Drawing.Point(-3, 55)
        Me.MainTabs.Name = "TabControl1"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(694, 349)
        Me.MainTabs.TabIndex = 0
        '
        'TabPage1
        '
        Me.PageFolders.BackColor = System.Drawing.SystemColors.Window
        Me.PageFolders.Controls.Add(Me.ExampleLabel)
        Me.PageFolders.Controls.Add(Me.FolderGrid)
        Me.PageFolders.Controls.Add(Me.IncludeFilesCheck)
        Me.PageFolders.Controls.Add(Me.ImportInfoButton)
        Me.PageFolders.Controls.Add(Me.ShareProfileInfoButton)
        Me.PageFolders.Controls.Add(Me.AddSourceFolderInfoButton)
        Me.PageFolders.Controls.Add(Me.ApplyToSubFoldersCheck)
        Me.PageFolders.Controls.Add(Me.ImportButton)
        Me.PageFolders.Controls.Add(Me.ScanProfilesLabel)
        Me.PageFolders.Controls.Add(Me.BrowseButton)
        Me.PageFolders.Controls.Add(Me.FolderPathLabel)
        Me.PageFolders.Controls.Add(Me.FolderPathTextBox)
        Me.PageFolders.Controls.Add(Me.ScanProfileCombo)
        Me.PageFolders.Controls.Add(Me.AddButton)
        Me.PageFolders.Controls.Add(Me.FolderPathList)
        Me.PageFolders.Controls.Add(Me.RemoveButton)
        Me.PageFolders.Location = New System.Drawing.Point(4, 22)
        Me.PageFolders.Name = "TabPage1"
        Me.PageFolders.Padding = New System.Windows.Forms.Padding(3)
        Me.PageFolders.Size = New System.Drawing.Size(686, 323)
        Me.PageFolders.TabIndex = 0
        Me.PageFolders.Text = "1"
        '
        'lblExample
        '
        Me.ExampleLabel.AutoSize = True
        Me.ExampleLabel.Location = New System.Drawing.Point(8, 50)
        Me.ExampleLabel.Name = "lblExample"
        Me.ExampleLabel.Size = New System.Drawing.Size(156, 13)
        Me.ExampleLabel.TabIndex = 177
        Me.ExampleLabel.Text = "e.g.,\\server name\folder name"
        Me.ExampleLabel.Visible = False
        '
        'grdFolderPath
        '
        Me.FolderGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.FolderGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.FolderGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FolderGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.FolderGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.FolderGrid.Location = New System.Drawing.Point(11, 8)
        Me.FolderGrid.Name = "grdFolderPath"
        Me.FolderGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.FolderGrid.Size = New System.Drawing.Size(658, 252)
        Me.FolderGrid.TabIndex = 176
        '
        'chkFiles
        '
        Me.IncludeFilesCheck.AutoSize = True
        Me.IncludeFilesCheck.Location = New System.Drawing.Point(11, 291)
        Me.IncludeFilesCheck.Name = "chkFiles"
        Me.IncludeFilesCheck.Size = New System.Drawing.Size(184, 17)
        Me.IncludeFilesCheck.TabIndex = 175
        Me.IncludeFilesCheck.Text = "Include files present inside folders"
        Me.IncludeFilesCheck.UseVisualStyleBackColor = True
        '
        'btnimportinfo
        '
        Me.ImportInfoButton.AutoSize = True
        Me.ImportInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ImportInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImportInfoButton.FlatAppearance.BorderSize = 0
        Me.ImportInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ImportInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ImportInfoButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.ImportInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ImportInfoButton.Location = New System.Drawing.Point(647, 113)
        Me.ImportInfoButton.Name = "btnimportinfo"
        Me.ImportInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ImportInfoButton.TabIndex = 174
        Me.ImportInfoButton.UseVisualStyleBackColor = False
        Me.ImportInfoButton.Visible = False
        '
        'cmdShareProfileInfo
        '
        Me.ShareProfileInfoButton.AutoSize = True
        Me.ShareProfileInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ShareProfileInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShareProfileInfoButton.FlatAppearance.BorderSize = 0
        Me.ShareProfileInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ShareProfileInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ShareProfileInfoButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ShareProfileInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ShareProfileInfoButton.Location = New System.Drawing.Point(353, 36)
        Me.ShareProfileInfoButton.Name = "cmdShareProfileInfo"
        Me.ShareProfileInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ShareProfileInfoButton.TabIndex = 173
        Me.ShareProfileInfoButton.UseVisualStyleBackColor = False
        Me.ShareProfileInfoButton.Visible = False
        '
        'btnAddSourcefolderinfo
        '
        Me.AddSourceFolderInfoButton.AutoSize = True
        Me.AddSourceFolderInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddSourceFolderInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddSourceFolderInfoButton.FlatAppearance.BorderSize = 0
        Me.AddSourceFolderInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddSourceFolderInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddSourceFolderInfoButton.Image = CType(resources.GetObject("btnAddSourcefolderinfo.Image"), System.Drawing.Image)
        Me.AddSourceFolderInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddSourceFolderInfoButton.Location = New System.Drawing.Point(381, 51)
        Me.AddSourceFolderInfoButton.Name = "btnAddSourcefolderinfo"
        Me.AddSourceFolderInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.AddSourceFolderInfoButton.TabIndex = 43
        Me.AddSourceFolderInfoButton.UseVisualStyleBackColor = False
        Me.AddSourceFolderInfoButton.Visible = False
        '
        'ChkApplyToSubFolders
        '
        Me.ApplyToSubFoldersCheck.AutoSize = True
        Me.ApplyToSubFoldersCheck.Location = New System.Drawing.Point(11, 266)
        Me.ApplyToSubFoldersCheck.Name = "ChkApplyToSubFolders"
        Me.ApplyToSubFoldersCheck.Size = New System.Drawing.Size(149, 17)
        Me.ApplyToSubFoldersCheck.TabIndex = 42
        Me.ApplyToSubFoldersCheck.Text = "Apply to all the sub-folders"
        Me.ApplyToSubFoldersCheck.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.ImportButton.Location = New System.Drawing.Point(567, 112)
        Me.ImportButton.Name = "btnImport"
        Me.ImportButton.Size = New System.Drawing.Size(75, 23)
        Me.ImportButton.TabIndex = 40
        Me.ImportButton.Text = "&Import"
        Me.ImportButton.UseVisualStyleBackColor = True
        Me.ImportButton.Visible = False
        '
        'Label8
        '
        Me.ScanProfilesLabel.AutoSize = True
        Me.ScanProfilesLabel.Location = New System.Drawing.Point(15, 39)
        Me.ScanProfilesLabel.Name = "Label8"
        Me.ScanProfilesLabel.Size = New System.Drawing.Size(111, 13)
        Me.ScanProfilesLabel.TabIndex = 38
        Me.ScanProfilesLabel.Text = "Scan Profiles(Shares):"
        Me.ScanProfilesLabel.Visible = False
        '
        'btnAddFrom
        '
        Me.BrowseButton.Location = New System.Drawing.Point(541, 25)
        Me.BrowseButton.Name = "btnAddFrom"
        Me.BrowseButton.Size = New System.Drawing.Size(123, 23)
        Me.BrowseButton.TabIndex = 39
        Me.BrowseButton.Text = "Browse and Select..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'lblFolderName
        '
        Me.FolderPathLabel.AutoSize = True
        Me.FolderPathLabel.Location = New System.Drawing.Point(8, 8)
        Me.FolderPathLabel.Name = "lblFolderName"
        Me.FolderPathLabel.Size = New System.Drawing.Size(123, 13)
        Me.FolderPathLabel.TabIndex = 30
        Me.FolderPathLabel.Text = "Share/Folder UNC Path:"
        '
        'txtFolderPath
        '
        Me.FolderPathTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.FolderPathTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.FolderPathTextBox.Location = New System.Drawing.Point(10, 27)
        Me.FolderPathTextBox.Name = "txtFolderPath"
        Me.FolderPathTextBox.Size = New System.Drawing.Size(450, 20)
        Me.FolderPathTextBox.TabIndex = 31
        '
        'cmbScanProfile
        '
        Me.ScanProfileCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScanProfileCombo.FormattingEnabled = True
        Me.ScanProfileCombo.Location = New System.Drawing.Point(132, 36)
        Me.ScanProfileCombo.Name = "cmbScanProfile"
        Me.ScanProfileCombo.Size = New System.Drawing.Size(215, 21)
        Me.ScanProfileCombo.TabIndex = 41
        Me.ScanProfileCombo.Visible = False
        '
        'btnAdd
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(464, 25)
        Me.AddButton.Name = "btnAdd"
        Me.AddButton.Size = New System.Drawing.Size(71, 23)
        Me.AddButton.TabIndex = 32
        Me.AddButton.Text = "Ad&d"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'lstFolderPath
        '
        Me.FolderPathList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FolderPathHeader, Me.DomainHeader})
        Me.FolderPathList.FullRowSelect = True
        Me.FolderPathList.HideSelection = False
        Me.FolderPathList.Location = New System.Drawing.Point(11, 72)
        Me.FolderPathList.Name = "lstFolderPath"
        Me.FolderPathList.Size = New System.Drawing.Size(550, 185)
        Me.FolderPathList.TabIndex = 33
        Me.FolderPathList.UseCompatibleStateImageBehavior = False
        Me.FolderPathList.View = System.Windows.Forms.View.Details
        Me.FolderPathList.Visible = False
        '
        'ColumnHeader1
        '
        Me.FolderPathHeader.Text = "Folder Path"
        Me.FolderPathHeader.Width = 227
        '
        'ColumnHeader2
        '
        Me.DomainHeader.Text = "Domain Name"
        Me.DomainHeader.Width = 356
        '
        'btnRemove
        '
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(567, 150)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 25)
        Me.RemoveButton.TabIndex = 36
        Me.RemoveButton.Text = "Re&move"
        Me.RemoveButton.UseVisualStyleBackColor = True
        Me.RemoveButton.Visible = False
        '
        'TabPage2
        '
        Me.PageDetails.BackColor = System.Drawing.SystemColors.Window
        Me.PageDetails.Controls.Add(Me.ChangeInfoButton)
        Me.PageDetails.Controls.Add(Me.DescriptionTextBox)
        Me.PageDetails.Controls.Add(Me.AppliesToTextBox)
        Me.PageDetails.Controls.Add(Me.PermissionEntriesLabel)
        Me.PageDetails.Controls.Add(Me.AppliesToLabel)
        Me.PageDetails.Controls.Add(Me.CapList)
        Me.PageDetails.Controls.Add(Me.DescriptionLabel)
        Me.PageDetails.Controls.Add(Me.RulesTree)
        Me.PageDetails.Controls.Add(Me.RulesIntroLabel)
        Me.PageDetails.Controls.Add(Me.ChangeLink)
        Me.PageDetails.Controls.Add(Me.HiddenLabel)
        Me.PageDetails.Controls.Add(Me.CapCombo)
        Me.PageDetails.Controls.Add(Me.CapPolicyLabel)
        Me.PageDetails.Controls.Add(Me.ShapesContainer)
        Me.PageDetails.Location = New System.Drawing.Point(4, 22)
        Me.PageDetails.Name = "TabPage2"
        Me.PageDetails.Padding = New System.Windows.Forms.Padding(3)
        Me.PageDetails.Size = New System.Drawing.Size(686, 323)
        Me.PageDetails.TabIndex = 1
        Me.PageDetails.Text = "2"
        '
        'btnChangeInfo
        '
        Me.ChangeInfoButton.AutoSize = True
        Me.ChangeInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ChangeInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangeInfoButton.FlatAppearance.BorderSize = 0
        Me.ChangeInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ChangeInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ChangeInfoButton.Image = CType(resources.GetObject("btnChangeInfo.Image"), System.Drawing.Image)
        Me.ChangeInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ChangeInfoButton.Location = New System.Drawing.Point(492, 5)
        Me.ChangeInfoButton.Name = "btnChangeInfo"
        Me.ChangeInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ChangeInfoButton.TabIndex = 159
        Me.ChangeInfoButton.UseVisualStyleBackColor = False
        '
        'txtDescription
        '
        Me.DescriptionTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionTextBox.Location = New System.Drawing.Point(297, 125)
        Me.DescriptionTextBox.Multiline = True
        Me.DescriptionTextBox.Name = "txtDescription"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionTextBox.Size = New System.Drawing.Size(361, 36)
        Me.DescriptionTextBox.TabIndex = 55
        '
        'txtAppliesTo
        '
        Me.AppliesToTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.AppliesToTextBox.Location = New System.Drawing.Point(297, 66)
        Me.AppliesToTextBox.Multiline = True
        Me.AppliesToTextBox.Name = "txtAppliesTo"
        Me.AppliesToTextBox.ReadOnly = True
        Me.AppliesToTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.AppliesToTextBox.Size = New System.Drawing.Size(361, 40)
        Me.AppliesToTextBox.TabIndex = 54
        '
        'lblPermissionEntries
        '
        Me.PermissionEntriesLabel.AutoSize = True
        Me.PermissionEntriesLabel.Location = New System.Drawing.Point(281, 164)
        Me.PermissionEntriesLabel.Name = "lblPermissionEntries"
        Me.PermissionEntriesLabel.Size = New System.Drawing.Size(94, 13)
        Me.PermissionEntriesLabel.TabIndex = 51
        Me.PermissionEntriesLabel.Text = "Permission entries:"
        '
        'lblApplyTo
        '
        Me.AppliesToLabel.AutoSize = True
        Me.AppliesToLabel.Location = New System.Drawing.Point(281, 47)
        Me.AppliesToLabel.Name = "lblApplyTo"
        Me.AppliesToLabel.Size = New System.Drawing.Size(56, 13)
        Me.AppliesToLabel.TabIndex = 47
        Me.AppliesToLabel.Text = "Applies to:"
        '
        'lstCAP
        '
        Me.CapList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.TypeHeader, Me.PrincipalHeader, Me.AccessHeader})
        Me.CapList.Location = New System.Drawing.Point(297, 182)
        Me.CapList.Name = "lstCAP"
        Me.CapList.Size = New System.Drawing.Size(361, 116)
        Me.CapList.TabIndex = 46
        Me.CapList.UseCompatibleStateImageBehavior = False
        Me.CapList.View = System.Windows.Forms.View.Details
        '
        'chType
        '
        Me.TypeHeader.Text = "Type"
        Me.TypeHeader.Width = 59
        '
        'chPrincipal
        '
        Me.PrincipalHeader.Text = "Principal"
        Me.PrincipalHeader.Width = 158
        '
        'chAccess
        '
        Me.AccessHeader.Text = "Access"
        Me.AccessHeader.Width = 250
        '
        'lblDescription
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(281, 109)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(63, 13)
        Me.DescriptionLabel.TabIndex = 48
        Me.DescriptionLabel.Text = "Description:"
        '
        'tvwRules
        '
        Me.RulesTree.FullRowSelect = True
        Me.RulesTree.HideSelection = False
        Me.RulesTree.Location = New System.Drawing.Point(35, 67)
        Me.RulesTree.Name = "tvwRules"
        Me.RulesTree.Size = New System.Drawing.Size(228, 231)
        Me.RulesTree.TabIndex = 45
        '
        'Label2
        '
        Me.RulesIntroLabel.AutoSize = True
        Me.RulesIntroLabel.Location = New System.Drawing.Point(32, 47)
        Me.RulesIntroLabel.Name = "Label2"
        Me.RulesIntroLabel.Size = New System.Drawing.Size(205, 13)
        Me.RulesIntroLabel.TabIndex = 44
        Me.RulesIntroLabel.Text = "The following Central Access Rules apply:"
        '
        'lblChange
        '
        Me.ChangeLink.AutoSize = True
        Me.ChangeLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangeLink.Location = New System.Drawing.Point(444, 8)
        Me.ChangeLink.Name = "lblChange"
        Me.ChangeLink.Size = New System.Drawing.Size(44, 13)
        Me.ChangeLink.TabIndex = 9
        Me.ChangeLink.TabStop = True
        Me.ChangeLink.Text = "Change"
        '
        'Label3
        '
        Me.HiddenLabel.AutoSize = True
        Me.HiddenLabel.Location = New System.Drawing.Point(104, 159)
        Me.HiddenLabel.Name = "Label3"
        Me.HiddenLabel.Size = New System.Drawing.Size(0, 13)
        Me.HiddenLabel.TabIndex = 8
        '
        'cboCAP
        '
        Me.CapCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CapCombo.Enabled = False
        Me.CapCombo.FormattingEnabled = True
        Me.CapCombo.Items.AddRange(New Object() {"No Central Access Policy"})
        Me.CapCombo.Location = New System.Drawing.Point(139, 5)
        Me.CapCombo.Name = "cboCAP"
        Me.CapCombo.Size = New System.Drawing.Size(299, 21)
        Me.CapCombo.TabIndex = 1
        '
        'lblCAP
        '
        Me.CapPolicyLabel.AutoSize = True
        Me.CapPolicyLabel.Location = New System.Drawing.Point(21, 8)
        Me.CapPolicyLabel.Name = "lblCAP"
        Me.CapPolicyLabel.Size = New System.Drawing.Size(112, 13)
        Me.CapPolicyLabel.TabIndex = 0
        Me.CapPolicyLabel.Text = "Central Access Policy:"
        '
        'ShapeContainer2
        '
        Me.ShapesContainer.Location = New System.Drawing.Point(3, 3)
        Me.ShapesContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapesContainer.Name = "ShapeContainer2"
        Me.ShapesContainer.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.DividerLine, Me.FrameRectangle})
        Me.ShapesContainer.Size = New System.Drawing.Size(680, 317)
        Me.ShapesContainer.TabIndex = 14
        Me.ShapesContainer.TabStop = False
        '
        'LineShape1
        '
        Me.DividerLine.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.DividerLine.Name = "LineShape1"
        Me.DividerLine.X1 = 270
        Me.DividerLine.X2 = 270
        Me.DividerLine.Y1 = 32
        Me.DividerLine.Y2 = 309
        '
        'RectangleShape1
        '
        Me.FrameRectangle.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.FrameRectangle.Location = New System.Drawing.Point(21, 31)
        Me.FrameRectangle.Name = "RectangleShape1"
        Me.FrameRectangle.Size = New System.Drawing.Size(644, 279)
        '
        'TabPage3
        '
        Me.PageTemplate.BackColor = System.Drawing.SystemColors.Window
        Me.PageTemplate.Controls.Add(Me.ReportDescriptionTextBox)
        Me.PageTemplate.Controls.Add(Me.ReportNameTextBox)
        Me.PageTemplate.Controls.Add(Me.TemplateDescriptionLabel)
        Me.PageTemplate.Controls.Add(Me.TemplateNameLabel)
        Me.PageTemplate.Location = New System.Drawing.Point(4, 22)
        Me.PageTemplate.Name = "TabPage3"
        Me.PageTemplate.Padding = New System.Windows.Forms.Padding(3)
        Me.PageTemplate.Size = New System.Drawing.Size(686, 323)
        Me.PageTemplate.TabIndex = 2
        Me.PageTemplate.Text = "3"
        '
        'txtReportDecription
        '
        Me.ReportDescriptionTextBox.Location = New System.Drawing.Point(134, 70)
        Me.ReportDescriptionTextBox.Name = "txtReportDecription"
        Me.ReportDescriptionTextBox.Size = New System.Drawing.Size(371, 20)
        Me.ReportDescriptionTextBox.TabIndex = 7
        '
        'txtReportName
        '
        Me.ReportNameTextBox.Location = New System.Drawing.Point(134, 31)
        Me.ReportNameTextBox.Name = "txtReportName"
        Me.ReportNameTextBox.Size = New System.Drawing.Size(241, 20)
        Me.ReportNameTextBox.TabIndex = 6
        '
        'Label10
        '
        Me.TemplateDescriptionLabel.AutoSize = True
        Me.TemplateDescriptionLabel.Location = New System.Drawing.Point(22, 73)
        Me.TemplateDescriptionLabel.Name = "Label10"
        Me.TemplateDescriptionLabel.Size = New System.Drawing.Size(110, 13)
        Me.TemplateDescriptionLabel.TabIndex = 5
        Me.TemplateDescriptionLabel.Text = "Template Description:"
        Me.TemplateDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.TemplateNameLabel.AutoSize = True
        Me.TemplateNameLabel.Location = New System.Drawing.Point(22, 34)
        Me.TemplateNameLabel.Name = "Label11"
        Me.TemplateNameLabel.Size = New System.Drawing.Size(85, 13)
        Me.TemplateNameLabel.TabIndex = 4
        Me.TemplateNameLabel.Text = "Template Name:"
        Me.TemplateNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage6
        '
        Me.PageSummary.BackColor = System.Drawing.SystemColors.Window
        Me.PageSummary.Controls.Add(Me.SummaryTextBox)
        Me.PageSummary.Controls.Add(Me.SelectionSummaryLabel)
        Me.PageSummary.Location = New System.Drawing.Point(4, 22)
        Me.PageSummary.Name = "TabPage6"
        Me.PageSummary.Padding = New System.Windows.Forms.Padding(3)
        Me.PageSummary.Size = New System.Drawing.Size(686, 323)
        Me.PageSummary.TabIndex = 3
        Me.PageSummary.Text = "4"
        '
        'SummaryRichTextBox
        '
        Me.SummaryTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.SummaryTextBox.Location = New System.Drawing.Point(10, 21)
        Me.SummaryTextBox.Name = "SummaryRichTextBox"
        Me.SummaryTextBox.ReadOnly = True
        Me.SummaryTextBox.Size = New System.Drawing.Size(665, 298)
        Me.SummaryTextBox.TabIndex = 167
        Me.SummaryTextBox.Text = ""
        '
        'Label1
        '
        Me.SelectionSummaryLabel.AutoSize = True
        Me.SelectionSummaryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionSummaryLabel.Location = New System.Drawing.Point(8, 6)
        Me.SelectionSummaryLabel.Name = "Label1"
        Me.SelectionSummaryLabel.Size = New System.Drawing.Size(118, 13)
        Me.SelectionSummaryLabel.TabIndex = 166
        Me.SelectionSummaryLabel.Text = "Selection Summary:"
        '
        'btnCancel
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(568, 418)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 36
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.BackButton.Enabled = False
        Me.BackButton.Location = New System.Drawing.Point(406, 418)
        Me.BackButton.Name = "btnBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 23)
        Me.BackButton.TabIndex = 42
        Me.BackButton.Text = "&Back"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.NextButton.Location = New System.Drawing.Point(487, 418)
        Me.NextButton.Name = "btnNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 23)
        Me.NextButton.TabIndex = 42
        Me.NextButton.Text = "&Next"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.StepTabs.Controls.Add(Me.PageStep1)
        Me.StepTabs.Location = New System.Drawing.Point(-3, -22)
        Me.StepTabs.Name = "TabControl2"
        Me.StepTabs.SelectedIndex = 0
        Me.StepTabs.Size = New System.Drawing.Size(694, 98)
        Me.StepTabs.TabIndex = 43
        '
        'TabPage4
        '
        Me.PageStep1.Controls.Add(Me.lblDescrip)
        Me.PageStep1.Controls.Add(Me.lblStep)
        Me.PageStep1.Location = New System.Drawing.Point(4, 22)
        Me.PageStep1.Name = "TabPage4"
        Me.PageStep1.Padding = New System.Windows.Forms.Padding(3)
        Me.PageStep1.Size = New System.Drawing.Size(686, 72)
        Me.PageStep1.TabIndex = 0
        Me.PageStep1.UseVisualStyleBackColor = True
        '
        'lblDescrip
        '
        Me.lblDescrip.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescrip.Location = New System.Drawing.Point(30, 21)
        Me.lblDescrip.Name = "lblDescrip"
        Me.lblDescrip.Size = New System.Drawing.Size(610, 48)
        Me.lblDescrip.TabIndex = 19
        Me.lblDescrip.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of s" & _
            "hares, Import to import a list of UNC folder paths from a text file."
        '
        'lblStep
        '
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(5, 4)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(264, 14)
        Me.lblStep.TabIndex = 18
        Me.lblStep.Text = "Step 1 of 4: Select shared folder(s)/file(s)"
        '
        'btnExportCurrentCAP
        '
        Me.ExportCurrentCapButton.Enabled = False
        Me.ExportCurrentCapButton.Location = New System.Drawing.Point(140, 418)
        Me.ExportCurrentCapButton.Name = "btnExportCurrentCAP"
        Me.ExportCurrentCapButton.Size = New System.Drawing.Size(208, 23)
        Me.ExportCurrentCapButton.TabIndex = 49
        Me.ExportCurrentCapButton.Text = "Export Current Central Access Policies"
        Me.ExportCurrentCapButton.UseVisualStyleBackColor = True
        Me.ExportCurrentCapButton.Visible = False
        '
        'btnExportInfo
        '
        Me.ExportInfoButton.AutoSize = True
        Me.ExportInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportInfoButton.Enabled = False
        Me.ExportInfoButton.FlatAppearance.BorderSize = 0
        Me.ExportInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportInfoButton.Image = CType(resources.GetObject("btnExportInfo.Image"), System.Drawing.Image)
        Me.ExportInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportInfoButton.Location = New System.Drawing.Point(354, 420)
        Me.ExportInfoButton.Name = "btnExportInfo"
        Me.ExportInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportInfoButton.TabIndex = 158
        Me.ExportInfoButton.UseVisualStyleBackColor = False
        Me.ExportInfoButton.Visible = False
        '
        'frmApplyCAP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.ExportInfoButton)
        Me.Controls.Add(Me.ExportCurrentCapButton)
        Me.Controls.Add(Me.StepTabs)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.MainTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmApplyCAP"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Apply Central Access Policy Wizard"
        Me.MainTabs.ResumeLayout(False)
        Me.PageFolders.ResumeLayout(False)
        Me.PageFolders.PerformLayout()
        CType(Me.FolderGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageDetails.ResumeLayout(False)
        Me.PageDetails.PerformLayout()
        Me.PageTemplate.ResumeLayout(False)
        Me.PageTemplate.PerformLayout()
        Me.PageSummary.ResumeLayout(False)
        Me.PageSummary.PerformLayout()
        Me.StepTabs.ResumeLayout(False)
        Me.PageStep1.ResumeLayout(False)
        Me.PageStep1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AddSourceFolderInfoButton As System.Windows.Forms.Button
    Friend WithEvents AppliesToLabel As System.Windows.Forms.Label
    Friend WithEvents AppliesToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ApplyToSubFoldersCheck As System.Windows.Forms.CheckBox
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents CapCombo As System.Windows.Forms.ComboBox
    Friend WithEvents CapList As System.Windows.Forms.ListView
    Friend WithEvents CapPolicyLabel As System.Windows.Forms.Label
    Friend WithEvents ChangeInfoButton As System.Windows.Forms.Button
    Friend WithEvents ChangeLink As System.Windows.Forms.LinkLabel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DividerLine As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents ExportCurrentCapButton As System.Windows.Forms.Button
    Friend WithEvents ExportInfoButton As System.Windows.Forms.Button
    Friend WithEvents FolderGrid As System.Windows.Forms.DataGridView
    Friend WithEvents FolderPathLabel As System.Windows.Forms.Label
    Friend WithEvents FolderPathList As System.Windows.Forms.ListView
    Friend WithEvents FolderPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FrameRectangle As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents HiddenLabel As System.Windows.Forms.Label
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents ImportInfoButton As System.Windows.Forms.Button
    Friend WithEvents IncludeFilesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents PageDetails As System.Windows.Forms.TabPage
    Friend WithEvents PageFolders As System.Windows.Forms.TabPage
    Friend WithEvents PageStep1 As System.Windows.Forms.TabPage
    Friend WithEvents PageSummary As System.Windows.Forms.TabPage
    Friend WithEvents PageTemplate As System.Windows.Forms.TabPage
    Friend WithEvents PermissionEntriesLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents ReportDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RulesIntroLabel As System.Windows.Forms.Label
    Friend WithEvents RulesTree As System.Windows.Forms.TreeView
    Friend WithEvents ScanProfileCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ScanProfilesLabel As System.Windows.Forms.Label
    Friend WithEvents SelectionSummaryLabel As System.Windows.Forms.Label
    Friend WithEvents ShapesContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents ShareProfileInfoButton As System.Windows.Forms.Button
    Friend WithEvents StepTabs As System.Windows.Forms.TabControl
    Friend WithEvents SummaryTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents TemplateDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents TemplateNameLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTipFour As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipOne As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipThree As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipTwo As System.Windows.Forms.ToolTip
    Friend WithEvents AccessHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents DomainHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderPathHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents PrincipalHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents TypeHeader As System.Windows.Forms.ColumnHeader
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
