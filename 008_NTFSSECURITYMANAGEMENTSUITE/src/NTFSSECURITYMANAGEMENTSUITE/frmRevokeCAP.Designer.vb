Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRevokeCAP))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ViewButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.DomainComboBox = New System.Windows.Forms.ComboBox()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.WizardTabs = New System.Windows.Forms.TabControl()
        Me.ConfirmTabPage = New System.Windows.Forms.TabPage()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.ModeRadioButton = New System.Windows.Forms.RadioButton()
        Me.ManualRadioButton = New System.Windows.Forms.RadioButton()
        Me.IntroTabPage = New System.Windows.Forms.TabPage()
        Me.EmptyLabel = New System.Windows.Forms.Label()
        Me.PermissionGrid = New System.Windows.Forms.DataGridView()
        Me.IncludeCheckBox = New System.Windows.Forms.CheckBox()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.PrintButton = New System.Windows.Forms.Button()
        Me.ConfirmCheckBox = New System.Windows.Forms.CheckBox()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.ResultListView = New System.Windows.Forms.ListView()
        Me.ResultColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.PathColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.ReportTabPage = New System.Windows.Forms.TabPage()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.PathTextBox = New System.Windows.Forms.TextBox()
        Me.CommentTextBox = New System.Windows.Forms.TextBox()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.PreviewListView = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.TypeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.AccessColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.SelectionLabel = New System.Windows.Forms.Label()
        Me.HelpLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.ReportComboBox = New System.Windows.Forms.ComboBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.DividerShapeContainer = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.DividerLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.HeaderRectangle = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.ScopeTabPage = New System.Windows.Forms.TabPage()
        Me.ScopeTextBox = New System.Windows.Forms.TextBox()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.ReportNameLabel = New System.Windows.Forms.Label()
        Me.ScopeLabel = New System.Windows.Forms.Label()
        Me.ResultsTabPage = New System.Windows.Forms.TabPage()
        Me.DescriptionTextBox = New System.Windows.Forms.RichTextBox()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.StepTabs = New System.Windows.Forms.TabControl()
        Me.SummaryTabPage = New System.Windows.Forms.TabPage()
        Me.lblDescrip = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.BackToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.NextToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.FinishToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.CopyButton = New System.Windows.Forms.Button()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.WizardTabs.SuspendLayout()
        Me.ConfirmTabPage.SuspendLayout()
        Me.IntroTabPage.SuspendLayout()
        CType(Me.PermissionGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTabPage.SuspendLayout()
        Me.ScopeTabPage.SuspendLayout()
        Me.ResultsTabPage.SuspendLayout()
        Me.StepTabs.SuspendLayout()
        Me.SummaryTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(571, 112)
        Me.HelpButton.Name = "btnImport"
        Me.HelpButton.Size = New System.Drawing.Size(75, 23)
        Me.HelpButton.TabIndex = 40
        Me.HelpButton.Text = "&Import"
        Me.HelpButton.UseVisualStyleBackColor = True
        Me.HelpButton.Visible = False
        '
        'BackButton
        '
        Me.BackButton.Enabled = False
        Me.BackButton.Location = New System.Drawing.Point(411, 418)
        Me.BackButton.Name = "btnBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 23)
        Me.BackButton.TabIndex = 45
        Me.BackButton.Text = "&Back"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(15, 39)
        Me.TitleLabel.Name = "Label8"
        Me.TitleLabel.Size = New System.Drawing.Size(111, 13)
        Me.TitleLabel.TabIndex = 38
        Me.TitleLabel.Text = "Scan Profiles(Shares):"
        Me.TitleLabel.Visible = False
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(570, 418)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 44
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ViewButton
        '
        Me.ViewButton.Location = New System.Drawing.Point(546, 8)
        Me.ViewButton.Name = "btnAddFrom"
        Me.ViewButton.Size = New System.Drawing.Size(123, 23)
        Me.ViewButton.TabIndex = 39
        Me.ViewButton.Text = "Browse and Select..."
        Me.ViewButton.UseVisualStyleBackColor = True
        Me.ViewButton.Visible = False
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(8, 13)
        Me.InfoLabel.Name = "lblFolderName"
        Me.InfoLabel.Size = New System.Drawing.Size(123, 13)
        Me.InfoLabel.TabIndex = 30
        Me.InfoLabel.Text = "Share/Folder UNC Path:"
        Me.InfoLabel.Visible = False
        '
        'SearchTextBox
        '
        Me.SearchTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.SearchTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.SearchTextBox.Location = New System.Drawing.Point(131, 10)
        Me.SearchTextBox.Name = "txtFolderPath"
        Me.SearchTextBox.Size = New System.Drawing.Size(336, 20)
        Me.SearchTextBox.TabIndex = 31
        Me.SearchTextBox.Visible = False
        '
        'DomainComboBox
        '
        Me.DomainComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DomainComboBox.FormattingEnabled = True
        Me.DomainComboBox.Location = New System.Drawing.Point(132, 36)
        Me.DomainComboBox.Name = "cmbScanProfile"
        Me.DomainComboBox.Size = New System.Drawing.Size(215, 21)
        Me.DomainComboBox.TabIndex = 41
        Me.DomainComboBox.Visible = False
        '
        'FinishButton
        '
        Me.FinishButton.Location = New System.Drawing.Point(490, 418)
        Me.FinishButton.Name = "btnNext"
        Me.FinishButton.Size = New System.Drawing.Size(75, 23)
        Me.FinishButton.TabIndex = 46
        Me.FinishButton.Text = "&Next"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'WizardTabs
        '
        Me.WizardTabs.Controls.Add(Me.ConfirmTabPage)
        Me.WizardTabs.Controls.Add(Me.IntroTabPage)
        Me.WizardTabs.Controls.Add(Me.ReportTabPage)
        Me.WizardTabs.Controls.Add(Me.ScopeTabPage)
        Me.WizardTabs.Controls.Add(Me.ResultsTabPage)
        Me.WizardTabs.Location = New System.Drawing.Point(-5, 69)
        Me.WizardTabs.Name = "TabControl1"
        Me.WizardTabs.SelectedIndex = 0
        Me.WizardTabs.Size = New System.Drawing.Size(712, 330)
        Me.WizardTabs.TabIndex = 43
        '
        'ConfirmTabPage
        '
        Me.ConfirmTabPage.BackColor = System.Drawing.SystemColors.Window
        Me.ConfirmTabPage.Controls.Add(Me.EditButton)
        Me.ConfirmTabPage.Controls.Add(Me.SelectAllButton)
        Me.ConfirmTabPage.Controls.Add(Me.ModeRadioButton)
        Me.ConfirmTabPage.Controls.Add(Me.ManualRadioButton)
        Me.ConfirmTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ConfirmTabPage.Name = "TabPage1"
        Me.ConfirmTabPage.Size = New System.Drawing.Size(704, 304)
        Me.ConfirmTabPage.TabIndex = 3
        Me.ConfirmTabPage.Text = "1"
        '
        'EditButton
        '
        Me.EditButton.AutoSize = True
        Me.EditButton.BackColor = System.Drawing.SystemColors.Control
        Me.EditButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EditButton.FlatAppearance.BorderSize = 0
        Me.EditButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.EditButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EditButton.Image = CType(resources.GetObject("cmdRevokeselected.Image"), System.Drawing.Image)
        Me.EditButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.EditButton.Location = New System.Drawing.Point(361, 108)
        Me.EditButton.Name = "cmdRevokeselected"
        Me.EditButton.Size = New System.Drawing.Size(22, 22)
        Me.EditButton.TabIndex = 156
        Me.EditButton.UseVisualStyleBackColor = False
        '
        'SelectAllButton
        '
        Me.SelectAllButton.AutoSize = True
        Me.SelectAllButton.BackColor = System.Drawing.SystemColors.Control
        Me.SelectAllButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectAllButton.FlatAppearance.BorderSize = 0
        Me.SelectAllButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SelectAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SelectAllButton.Image = CType(resources.GetObject("cmdRevokeall.Image"), System.Drawing.Image)
        Me.SelectAllButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SelectAllButton.Location = New System.Drawing.Point(368, 64)
        Me.SelectAllButton.Name = "cmdRevokeall"
        Me.SelectAllButton.Size = New System.Drawing.Size(22, 22)
        Me.SelectAllButton.TabIndex = 155
        Me.SelectAllButton.UseVisualStyleBackColor = False
        '
        'ModeRadioButton
        '
        Me.ModeRadioButton.AutoSize = True
        Me.ModeRadioButton.Location = New System.Drawing.Point(66, 110)
        Me.ModeRadioButton.Name = "rdoRevokeExact"
        Me.ModeRadioButton.Size = New System.Drawing.Size(290, 17)
        Me.ModeRadioButton.TabIndex = 1
        Me.ModeRadioButton.Text = "Revoke a specific CAP from selected shares and folders"
        Me.ModeRadioButton.UseVisualStyleBackColor = True
        '
        'ManualRadioButton
        '
        Me.ManualRadioButton.AutoSize = True
        Me.ManualRadioButton.Checked = True
        Me.ManualRadioButton.Location = New System.Drawing.Point(66, 66)
        Me.ManualRadioButton.Name = "rdoRevokeCAP"
        Me.ManualRadioButton.Size = New System.Drawing.Size(299, 17)
        Me.ManualRadioButton.TabIndex = 0
        Me.ManualRadioButton.TabStop = True
        Me.ManualRadioButton.Text = "Revoke any applied CAP from selected shares and folders"
        Me.ManualRadioButton.UseVisualStyleBackColor = True
        '
        'IntroTabPage
        '
        Me.IntroTabPage.BackColor = System.Drawing.SystemColors.Window
        Me.IntroTabPage.Controls.Add(Me.EmptyLabel)
        Me.IntroTabPage.Controls.Add(Me.PermissionGrid)
        Me.IntroTabPage.Controls.Add(Me.IncludeCheckBox)
        Me.IntroTabPage.Controls.Add(Me.RemoveButton)
        Me.IntroTabPage.Controls.Add(Me.BrowseButton)
        Me.IntroTabPage.Controls.Add(Me.PrintButton)
        Me.IntroTabPage.Controls.Add(Me.ConfirmCheckBox)
        Me.IntroTabPage.Controls.Add(Me.HelpButton)
        Me.IntroTabPage.Controls.Add(Me.TitleLabel)
        Me.IntroTabPage.Controls.Add(Me.ViewButton)
        Me.IntroTabPage.Controls.Add(Me.InfoLabel)
        Me.IntroTabPage.Controls.Add(Me.SearchTextBox)
        Me.IntroTabPage.Controls.Add(Me.DomainComboBox)
        Me.IntroTabPage.Controls.Add(Me.RefreshButton)
        Me.IntroTabPage.Controls.Add(Me.ResultListView)
        Me.IntroTabPage.Controls.Add(Me.AddButton)
        Me.IntroTabPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IntroTabPage.Location = New System.Drawing.Point(4, 22)
        Me.IntroTabPage.Name = "TabPage2"
        Me.IntroTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.IntroTabPage.Size = New System.Drawing.Size(704, 304)
        Me.IntroTabPage.TabIndex = 0
        Me.IntroTabPage.Text = "2"
        '
        'EmptyLabel
        '
        Me.EmptyLabel.AutoSize = True
        Me.EmptyLabel.Location = New System.Drawing.Point(128, 33)
        Me.EmptyLabel.Name = "lblExample"
        Me.EmptyLabel.Size = New System.Drawing.Size(121, 13)
        Me.EmptyLabel.TabIndex = 178
        Me.EmptyLabel.Text = "eg., \\fileserver.example\Test folder"
        Me.EmptyLabel.Visible = False
        '
        'PermissionGrid
        '
        Me.PermissionGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PermissionGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.PermissionGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PermissionGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.PermissionGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.PermissionGrid.Location = New System.Drawing.Point(11, 10)
        Me.PermissionGrid.Name = "grdFolderPath"
        Me.PermissionGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PermissionGrid.Size = New System.Drawing.Size(658, 236)
        Me.PermissionGrid.TabIndex = 177
        '
        'IncludeCheckBox
        '
        Me.IncludeCheckBox.AutoSize = True
        Me.IncludeCheckBox.Location = New System.Drawing.Point(11, 273)
        Me.IncludeCheckBox.Name = "chkFiles"
        Me.IncludeCheckBox.Size = New System.Drawing.Size(184, 17)
        Me.IncludeCheckBox.TabIndex = 176
        Me.IncludeCheckBox.Text = "Include files present inside folders"
        Me.IncludeCheckBox.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.AutoSize = True
        Me.RemoveButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton.FlatAppearance.BorderSize = 0
        Me.RemoveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.RemoveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveButton.Location = New System.Drawing.Point(651, 113)
        Me.RemoveButton.Name = "btnimportinfo"
        Me.RemoveButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveButton.TabIndex = 175
        Me.RemoveButton.UseVisualStyleBackColor = False
        Me.RemoveButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.AutoSize = True
        Me.BrowseButton.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseButton.FlatAppearance.BorderSize = 0
        Me.BrowseButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton.Location = New System.Drawing.Point(353, 36)
        Me.BrowseButton.Name = "cmdShareProfileInfo"
        Me.BrowseButton.Size = New System.Drawing.Size(22, 22)
        Me.BrowseButton.TabIndex = 174
        Me.BrowseButton.UseVisualStyleBackColor = False
        Me.BrowseButton.Visible = False
        '
        'PrintButton
        '
        Me.PrintButton.AutoSize = True
        Me.PrintButton.BackColor = System.Drawing.SystemColors.Control
        Me.PrintButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PrintButton.FlatAppearance.BorderSize = 0
        Me.PrintButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.PrintButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PrintButton.Image = CType(resources.GetObject("btnAddTargetfolderinfo.Image"), System.Drawing.Image)
        Me.PrintButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PrintButton.Location = New System.Drawing.Point(381, 35)
        Me.PrintButton.Name = "btnAddTargetfolderinfo"
        Me.PrintButton.Size = New System.Drawing.Size(22, 22)
        Me.PrintButton.TabIndex = 44
        Me.PrintButton.UseVisualStyleBackColor = False
        Me.PrintButton.Visible = False
        '
        'ConfirmCheckBox
        '
        Me.ConfirmCheckBox.AutoSize = True
        Me.ConfirmCheckBox.Location = New System.Drawing.Point(11, 250)
        Me.ConfirmCheckBox.Name = "ChkApplyToSubFolders"
        Me.ConfirmCheckBox.Size = New System.Drawing.Size(149, 17)
        Me.ConfirmCheckBox.TabIndex = 43
        Me.ConfirmCheckBox.Text = "Apply to all the sub-folders"
        Me.ConfirmCheckBox.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Enabled = False
        Me.RefreshButton.Location = New System.Drawing.Point(469, 8)
        Me.RefreshButton.Name = "btnAdd"
        Me.RefreshButton.Size = New System.Drawing.Size(75, 23)
        Me.RefreshButton.TabIndex = 32
        Me.RefreshButton.Text = "Ad&d"
        Me.RefreshButton.UseVisualStyleBackColor = True
        Me.RefreshButton.Visible = False
        '
        'ResultListView
        '
        Me.ResultListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ResultColumnHeader, Me.PathColumnHeader})
        Me.ResultListView.FullRowSelect = True
        Me.ResultListView.HideSelection = False
        Me.ResultListView.Location = New System.Drawing.Point(11, 72)
        Me.ResultListView.Name = "lstFolderPath"
        Me.ResultListView.Size = New System.Drawing.Size(552, 172)
        Me.ResultListView.TabIndex = 33
        Me.ResultListView.UseCompatibleStateImageBehavior = False
        Me.ResultListView.View = System.Windows.Forms.View.Details
        Me.ResultListView.Visible = False
        '
        'ResultColumnHeader
        '
        Me.ResultColumnHeader.Text = "Folder Path"
        Me.ResultColumnHeader.Width = 254
        '
        'PathColumnHeader
        '
        Me.PathColumnHeader.Text = "Domain name"
        Me.PathColumnHeader.Width = 264
        '
        'AddButton
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(571, 150)
        Me.AddButton.Name = "btnRemove"
        Me.AddButton.Size = New System.Drawing.Size(75, 25)
        Me.AddButton.TabIndex = 36
        Me.AddButton.Text = "Re&move"
        Me.AddButton.UseVisualStyleBackColor = True
        Me.AddButton.Visible = False
        '
        'ReportTabPage
        '
        Me.ReportTabPage.BackColor = System.Drawing.SystemColors.Window
        Me.ReportTabPage.Controls.Add(Me.ResetButton)
        Me.ReportTabPage.Controls.Add(Me.PathTextBox)
        Me.ReportTabPage.Controls.Add(Me.CommentTextBox)
        Me.ReportTabPage.Controls.Add(Me.SubtitleLabel)
        Me.ReportTabPage.Controls.Add(Me.HeaderLabel)
        Me.ReportTabPage.Controls.Add(Me.FooterLabel)
        Me.ReportTabPage.Controls.Add(Me.PreviewListView)
        Me.ReportTabPage.Controls.Add(Me.FolderTreeView)
        Me.ReportTabPage.Controls.Add(Me.SelectionLabel)
        Me.ReportTabPage.Controls.Add(Me.HelpLinkLabel)
        Me.ReportTabPage.Controls.Add(Me.ReportComboBox)
        Me.ReportTabPage.Controls.Add(Me.StatusLabel)
        Me.ReportTabPage.Controls.Add(Me.DividerShapeContainer)
        Me.ReportTabPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ReportTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ReportTabPage.Name = "TabPage3"
        Me.ReportTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ReportTabPage.Size = New System.Drawing.Size(704, 304)
        Me.ReportTabPage.TabIndex = 1
        Me.ReportTabPage.Text = "3"
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.FlatAppearance.BorderSize = 0
        Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Image = CType(resources.GetObject("btnChangeInfo.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton.Location = New System.Drawing.Point(482, 7)
        Me.ResetButton.Name = "btnChangeInfo"
        Me.ResetButton.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton.TabIndex = 158
        Me.ResetButton.UseVisualStyleBackColor = False
        '
        'PathTextBox
        '
        Me.PathTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.PathTextBox.Location = New System.Drawing.Point(270, 118)
        Me.PathTextBox.Multiline = True
        Me.PathTextBox.Name = "txtDescription"
        Me.PathTextBox.ReadOnly = True
        Me.PathTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.PathTextBox.Size = New System.Drawing.Size(391, 36)
        Me.PathTextBox.TabIndex = 56
        '
        'CommentTextBox
        '
        Me.CommentTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.CommentTextBox.Location = New System.Drawing.Point(270, 59)
        Me.CommentTextBox.Multiline = True
        Me.CommentTextBox.Name = "txtAppliesTo"
        Me.CommentTextBox.ReadOnly = True
        Me.CommentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CommentTextBox.Size = New System.Drawing.Size(391, 40)
        Me.CommentTextBox.TabIndex = 55
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.AutoSize = True
        Me.SubtitleLabel.Location = New System.Drawing.Point(270, 155)
        Me.SubtitleLabel.Name = "lblPermissionEntry"
        Me.SubtitleLabel.Size = New System.Drawing.Size(94, 13)
        Me.SubtitleLabel.TabIndex = 24
        Me.SubtitleLabel.Text = "Permission entries:"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.AutoSize = True
        Me.HeaderLabel.Location = New System.Drawing.Point(270, 41)
        Me.HeaderLabel.Name = "lblApplyTo"
        Me.HeaderLabel.Size = New System.Drawing.Size(56, 13)
        Me.HeaderLabel.TabIndex = 19
        Me.HeaderLabel.Text = "Applies to:"
        '
        'FooterLabel
        '
        Me.FooterLabel.AutoSize = True
        Me.FooterLabel.Location = New System.Drawing.Point(270, 102)
        Me.FooterLabel.Name = "lblDescription"
        Me.FooterLabel.Size = New System.Drawing.Size(63, 13)
        Me.FooterLabel.TabIndex = 20
        Me.FooterLabel.Text = "Description:"
        '
        'PreviewListView
        '
        Me.PreviewListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.TypeColumnHeader, Me.AccessColumnHeader})
        Me.PreviewListView.Location = New System.Drawing.Point(270, 174)
        Me.PreviewListView.Name = "lstCAP"
        Me.PreviewListView.Size = New System.Drawing.Size(391, 116)
        Me.PreviewListView.TabIndex = 18
        Me.PreviewListView.UseCompatibleStateImageBehavior = False
        Me.PreviewListView.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = "Type"
        Me.NameColumnHeader.Width = 59
        '
        'TypeColumnHeader
        '
        Me.TypeColumnHeader.Text = "Principal"
        Me.TypeColumnHeader.Width = 158
        '
        'AccessColumnHeader
        '
        Me.AccessColumnHeader.Text = "Access"
        Me.AccessColumnHeader.Width = 250
        '
        'FolderTreeView
        '
        Me.FolderTreeView.FullRowSelect = True
        Me.FolderTreeView.HideSelection = False
        Me.FolderTreeView.Location = New System.Drawing.Point(25, 59)
        Me.FolderTreeView.Name = "tvwRules"
        Me.FolderTreeView.Size = New System.Drawing.Size(225, 231)
        Me.FolderTreeView.TabIndex = 14
        '
        'SelectionLabel
        '
        Me.SelectionLabel.AutoSize = True
        Me.SelectionLabel.Location = New System.Drawing.Point(22, 39)
        Me.SelectionLabel.Name = "Label2"
        Me.SelectionLabel.Size = New System.Drawing.Size(205, 13)
        Me.SelectionLabel.TabIndex = 13
        Me.SelectionLabel.Text = "The following Central Access Rules apply:"
        '
        'HelpLinkLabel
        '
        Me.HelpLinkLabel.AutoSize = True
        Me.HelpLinkLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpLinkLabel.Location = New System.Drawing.Point(434, 10)
        Me.HelpLinkLabel.Name = "lblChange"
        Me.HelpLinkLabel.Size = New System.Drawing.Size(44, 13)
        Me.HelpLinkLabel.TabIndex = 12
        Me.HelpLinkLabel.TabStop = True
        Me.HelpLinkLabel.Text = "Change"
        '
        'ReportComboBox
        '
        Me.ReportComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReportComboBox.Enabled = False
        Me.ReportComboBox.FormattingEnabled = True
        Me.ReportComboBox.Items.AddRange(New Object() {"No Central Access Policy"})
        Me.ReportComboBox.Location = New System.Drawing.Point(128, 7)
        Me.ReportComboBox.Name = "cboCAP"
        Me.ReportComboBox.Size = New System.Drawing.Size(299, 21)
        Me.ReportComboBox.TabIndex = 11
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(11, 10)
        Me.StatusLabel.Name = "lblCAP"
        Me.StatusLabel.Size = New System.Drawing.Size(112, 13)
        Me.StatusLabel.TabIndex = 10
        Me.StatusLabel.Text = "Central Access Policy:"
        '
        'DividerShapeContainer
        '
        Me.DividerShapeContainer.Location = New System.Drawing.Point(3, 3)
        Me.DividerShapeContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.DividerShapeContainer.Name = "ShapeContainer1"
        Me.DividerShapeContainer.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.DividerLine, Me.HeaderRectangle})
        Me.DividerShapeContainer.Size = New System.Drawing.Size(698, 298)
        Me.DividerShapeContainer.TabIndex = 23
        Me.DividerShapeContainer.TabStop = False
        '
        'DividerLine
        '
        Me.DividerLine.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.DividerLine.Name = "LineShape1"
        Me.DividerLine.X1 = 257
        Me.DividerLine.X2 = 257
        Me.DividerLine.Y1 = 32
        Me.DividerLine.Y2 = 289
        '
        'HeaderRectangle
        '
        Me.HeaderRectangle.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.HeaderRectangle.Location = New System.Drawing.Point(11, 29)
        Me.HeaderRectangle.Name = "RectangleShape1"
        Me.HeaderRectangle.Size = New System.Drawing.Size(654, 263)
        '
        'ScopeTabPage
        '
        Me.ScopeTabPage.BackColor = System.Drawing.SystemColors.Window
        Me.ScopeTabPage.Controls.Add(Me.ScopeTextBox)
        Me.ScopeTabPage.Controls.Add(Me.ReportNameTextBox)
        Me.ScopeTabPage.Controls.Add(Me.ReportNameLabel)
        Me.ScopeTabPage.Controls.Add(Me.ScopeLabel)
        Me.ScopeTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ScopeTabPage.Name = "TabPage4"
        Me.ScopeTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ScopeTabPage.Size = New System.Drawing.Size(704, 304)
        Me.ScopeTabPage.TabIndex = 2
        Me.ScopeTabPage.Text = "4"
        '
        'ScopeTextBox
        '
        Me.ScopeTextBox.Location = New System.Drawing.Point(134, 72)
        Me.ScopeTextBox.Name = "txtReportDecription"
        Me.ScopeTextBox.Size = New System.Drawing.Size(371, 20)
        Me.ScopeTextBox.TabIndex = 7
        '
        'ReportNameTextBox
        '
        Me.ReportNameTextBox.Location = New System.Drawing.Point(134, 33)
        Me.ReportNameTextBox.Name = "txtReportName"
        Me.ReportNameTextBox.Size = New System.Drawing.Size(241, 20)
        Me.ReportNameTextBox.TabIndex = 6
        '
        'ReportNameLabel
        '
        Me.ReportNameLabel.AutoSize = True
        Me.ReportNameLabel.Location = New System.Drawing.Point(22, 75)
        Me.ReportNameLabel.Name = "Label10"
        Me.ReportNameLabel.Size = New System.Drawing.Size(110, 13)
        Me.ReportNameLabel.TabIndex = 5
        Me.ReportNameLabel.Text = "Template Description:"
        Me.ReportNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ScopeLabel
        '
        Me.ScopeLabel.AutoSize = True
        Me.ScopeLabel.Location = New System.Drawing.Point(22, 36)
        Me.ScopeLabel.Name = "Label11"
        Me.ScopeLabel.Size = New System.Drawing.Size(85, 13)
        Me.ScopeLabel.TabIndex = 4
        Me.ScopeLabel.Text = "Template Name:"
        Me.ScopeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ResultsTabPage
        '
        Me.ResultsTabPage.BackColor = System.Drawing.SystemColors.Window
        Me.ResultsTabPage.Controls.Add(Me.DescriptionTextBox)
        Me.ResultsTabPage.Controls.Add(Me.CountLabel)
        Me.ResultsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ResultsTabPage.Name = "TabPage7"
        Me.ResultsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ResultsTabPage.Size = New System.Drawing.Size(704, 304)
        Me.ResultsTabPage.TabIndex = 4
        Me.ResultsTabPage.Text = "5"
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionTextBox.Location = New System.Drawing.Point(8, 16)
        Me.DescriptionTextBox.Name = "SummaryRichTextBox"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.Size = New System.Drawing.Size(668, 282)
        Me.DescriptionTextBox.TabIndex = 169
        Me.DescriptionTextBox.Text = ""
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountLabel.Location = New System.Drawing.Point(5, 1)
        Me.CountLabel.Name = "Label1"
        Me.CountLabel.Size = New System.Drawing.Size(118, 13)
        Me.CountLabel.TabIndex = 168
        Me.CountLabel.Text = "Selection Summary:"
        '
        'StepTabs
        '
        Me.StepTabs.Controls.Add(Me.SummaryTabPage)
        Me.StepTabs.Location = New System.Drawing.Point(-5, -28)
        Me.StepTabs.Name = "TabControl2"
        Me.StepTabs.SelectedIndex = 0
        Me.StepTabs.Size = New System.Drawing.Size(712, 118)
        Me.StepTabs.TabIndex = 47
        '
        'SummaryTabPage
        '
        Me.SummaryTabPage.Controls.Add(Me.lblDescrip)
        Me.SummaryTabPage.Controls.Add(Me.lblStep)
        Me.SummaryTabPage.Location = New System.Drawing.Point(4, 22)
        Me.SummaryTabPage.Name = "TabPage5"
        Me.SummaryTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.SummaryTabPage.Size = New System.Drawing.Size(704, 92)
        Me.SummaryTabPage.TabIndex = 0
        Me.SummaryTabPage.Text = "TabPage5"
        Me.SummaryTabPage.UseVisualStyleBackColor = True
        '
        'lblDescrip
        '
        Me.lblDescrip.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescrip.Location = New System.Drawing.Point(28, 34)
        Me.lblDescrip.Name = "lblDescrip"
        Me.lblDescrip.Size = New System.Drawing.Size(610, 55)
        Me.lblDescrip.TabIndex = 21
        Me.lblDescrip.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of s" & _
    "hares, Import to import a list of UNC folder paths from a text file."
        '
        'lblStep
        '
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(3, 17)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(264, 14)
        Me.lblStep.TabIndex = 20
        Me.lblStep.Text = "Step 1 of 4: Select shared folder(s)/file(s)"
        '
        'CopyButton
        '
        Me.CopyButton.Enabled = False
        Me.CopyButton.Location = New System.Drawing.Point(166, 418)
        Me.CopyButton.Name = "btnExportCurrentCAP"
        Me.CopyButton.Size = New System.Drawing.Size(208, 23)
        Me.CopyButton.TabIndex = 48
        Me.CopyButton.Text = "Export Current Central Access Policies"
        Me.CopyButton.UseVisualStyleBackColor = True
        Me.CopyButton.Visible = False
        '
        'ApplyButton
        '
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyButton.Enabled = False
        Me.ApplyButton.FlatAppearance.BorderSize = 0
        Me.ApplyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Image = CType(resources.GetObject("btnExportInfo.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(380, 419)
        Me.ApplyButton.Name = "btnExportInfo"
        Me.ApplyButton.Size = New System.Drawing.Size(22, 22)
        Me.ApplyButton.TabIndex = 157
        Me.ApplyButton.UseVisualStyleBackColor = False
        Me.ApplyButton.Visible = False
        '
        'frmRevokeCAP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 453)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.CopyButton)
        Me.Controls.Add(Me.StepTabs)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.FinishButton)
        Me.Controls.Add(Me.WizardTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRevokeCAP"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Revoke Central Access Policy"
        Me.WizardTabs.ResumeLayout(False)
        Me.ConfirmTabPage.ResumeLayout(False)
        Me.ConfirmTabPage.PerformLayout()
        Me.IntroTabPage.ResumeLayout(False)
        Me.IntroTabPage.PerformLayout()
        CType(Me.PermissionGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportTabPage.ResumeLayout(False)
        Me.ReportTabPage.PerformLayout()
        Me.ScopeTabPage.ResumeLayout(False)
        Me.ScopeTabPage.PerformLayout()
        Me.ResultsTabPage.ResumeLayout(False)
        Me.ResultsTabPage.PerformLayout()
        Me.StepTabs.ResumeLayout(False)
        Me.SummaryTabPage.ResumeLayout(False)
        Me.SummaryTabPage.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
