Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCopyPermissionsWizard))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.WizardTabs = New System.Windows.Forms.TabControl()
        Me.SourceSelectionTab = New System.Windows.Forms.TabPage()
        Me.SourceGrid = New System.Windows.Forms.DataGridView()
        Me.TargetCountLabel = New System.Windows.Forms.Label()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.SourceDriveComboBox = New System.Windows.Forms.ComboBox()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.PreviousButton = New System.Windows.Forms.Button()
        Me.AccountsListView = New System.Windows.Forms.ListView()
        Me.AccountNameColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SourcePathTextBox = New System.Windows.Forms.TextBox()
        Me.SourcePathLabel = New System.Windows.Forms.Label()
        Me.TargetSelectionTab = New System.Windows.Forms.TabPage()
        Me.StatusLabel2 = New System.Windows.Forms.Label()
        Me.TargetGrid = New System.Windows.Forms.DataGridView()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.TargetDriveComboBox = New System.Windows.Forms.ComboBox()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.BrowseTargetButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.PermissionsListView = New System.Windows.Forms.ListView()
        Me.PermissionNameColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.AddButton = New System.Windows.Forms.Button()
        Me.TargetPathTextBox = New System.Windows.Forms.TextBox()
        Me.TargetPathLabel = New System.Windows.Forms.Label()
        Me.PermissionsTab = New System.Windows.Forms.TabPage()
        Me.AddButton2 = New System.Windows.Forms.Button()
        Me.AddTargetButton = New System.Windows.Forms.Button()
        Me.InheritCheckBox2 = New System.Windows.Forms.CheckBox()
        Me.ReplaceCheckBox = New System.Windows.Forms.CheckBox()
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.FoldersListView = New System.Windows.Forms.ListView()
        Me.FolderNameColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FolderPathColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StatusColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TypeColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SizeColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SummaryTab = New System.Windows.Forms.TabPage()
        Me.RemoveTargetButton = New System.Windows.Forms.Button()
        Me.TargetRadioButton = New System.Windows.Forms.CheckBox()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.InheritRadioButton = New System.Windows.Forms.RadioButton()
        Me.ReplaceRadioButton = New System.Windows.Forms.RadioButton()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.PreviewRadioButton = New System.Windows.Forms.RadioButton()
        Me.ModeRadioButton = New System.Windows.Forms.RadioButton()
        Me.BrowseButton2 = New System.Windows.Forms.Button()
        Me.ClearButton2 = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.ViewLogButton = New System.Windows.Forms.Button()
        Me.SkipButton = New System.Windows.Forms.Button()
        Me.AllowOverwriteRadioButton = New System.Windows.Forms.RadioButton()
        Me.SkipExistingRadioButton = New System.Windows.Forms.RadioButton()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.HelpRequestButton = New System.Windows.Forms.Button()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReplaceExistingCheckBox = New System.Windows.Forms.CheckBox()
        Me.CopyAllRadioButton = New System.Windows.Forms.RadioButton()
        Me.CopySelectedRadioButton = New System.Windows.Forms.RadioButton()
        Me.OptionsLabel = New System.Windows.Forms.Label()
        Me.OptionsTab = New System.Windows.Forms.TabPage()
        Me.FilterTextBox = New System.Windows.Forms.TextBox()
        Me.CommentTextBox = New System.Windows.Forms.TextBox()
        Me.CommentLabel = New System.Windows.Forms.Label()
        Me.HelpLabel = New System.Windows.Forms.Label()
        Me.ConfirmationTab = New System.Windows.Forms.TabPage()
        Me.LogRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.ConfirmationLabel = New System.Windows.Forms.Label()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.DeselectAllButton = New System.Windows.Forms.Button()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.DetailTabControl = New System.Windows.Forms.TabControl()
        Me.ProgressTab = New System.Windows.Forms.TabPage()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.FinishTab = New System.Windows.Forms.TabPage()
        Me.MainToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.SecondaryToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.BrowseToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.WizardTabs.SuspendLayout()
        Me.SourceSelectionTab.SuspendLayout()
        CType(Me.SourceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TargetSelectionTab.SuspendLayout()
        CType(Me.TargetGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PermissionsTab.SuspendLayout()
        Me.SummaryTab.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        Me.OptionsTab.SuspendLayout()
        Me.ConfirmationTab.SuspendLayout()
        Me.DetailTabControl.SuspendLayout()
        Me.ProgressTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardTabs
        '
        Me.WizardTabs.Controls.Add(Me.SourceSelectionTab)
        Me.WizardTabs.Controls.Add(Me.TargetSelectionTab)
        Me.WizardTabs.Controls.Add(Me.PermissionsTab)
        Me.WizardTabs.Controls.Add(Me.SummaryTab)
        Me.WizardTabs.Controls.Add(Me.OptionsTab)
        Me.WizardTabs.Controls.Add(Me.ConfirmationTab)
        Me.WizardTabs.Location = New System.Drawing.Point(-4, 52)
        Me.WizardTabs.Name = "TabControl1"
        Me.WizardTabs.SelectedIndex = 0
        Me.WizardTabs.Size = New System.Drawing.Size(686, 356)
        Me.WizardTabs.TabIndex = 0
        '
        'SourceSelectionTab
        '
        Me.SourceSelectionTab.BackColor = System.Drawing.SystemColors.Control
        Me.SourceSelectionTab.Controls.Add(Me.SourceGrid)
        Me.SourceSelectionTab.Controls.Add(Me.TargetCountLabel)
        Me.SourceSelectionTab.Controls.Add(Me.LoadButton)
        Me.SourceSelectionTab.Controls.Add(Me.ImportButton)
        Me.SourceSelectionTab.Controls.Add(Me.RefreshButton)
        Me.SourceSelectionTab.Controls.Add(Me.SourceDriveComboBox)
        Me.SourceSelectionTab.Controls.Add(Me.NextButton)
        Me.SourceSelectionTab.Controls.Add(Me.FinishButton)
        Me.SourceSelectionTab.Controls.Add(Me.TitleLabel)
        Me.SourceSelectionTab.Controls.Add(Me.PreviousButton)
        Me.SourceSelectionTab.Controls.Add(Me.AccountsListView)
        Me.SourceSelectionTab.Controls.Add(Me.BrowseButton)
        Me.SourceSelectionTab.Controls.Add(Me.SourcePathTextBox)
        Me.SourceSelectionTab.Controls.Add(Me.SourcePathLabel)
        Me.SourceSelectionTab.Location = New System.Drawing.Point(4, 22)
        Me.SourceSelectionTab.Name = "TabPage1"
        Me.SourceSelectionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SourceSelectionTab.Size = New System.Drawing.Size(678, 330)
        Me.SourceSelectionTab.TabIndex = 0
        Me.SourceSelectionTab.Text = "1"
        '
        'SourceGrid
        '
        Me.SourceGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SourceGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.SourceGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SourceGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.SourceGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SourceGrid.Location = New System.Drawing.Point(6, 3)
        Me.SourceGrid.Name = "grdFolderPath"
        Me.SourceGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SourceGrid.Size = New System.Drawing.Size(664, 309)
        Me.SourceGrid.TabIndex = 175
        '
        'TargetCountLabel
        '
        Me.TargetCountLabel.AutoSize = True
        Me.TargetCountLabel.Location = New System.Drawing.Point(13, 51)
        Me.TargetCountLabel.Name = "lblSourceExample"
        Me.TargetCountLabel.Size = New System.Drawing.Size(124, 13)
        Me.TargetCountLabel.TabIndex = 174
        Me.TargetCountLabel.Text = "e.g., \\fileserver.example\Test folder"
        '
        'LoadButton
        '
        Me.LoadButton.AutoSize = True
        Me.LoadButton.BackColor = System.Drawing.SystemColors.Control
        Me.LoadButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LoadButton.FlatAppearance.BorderSize = 0
        Me.LoadButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.LoadButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoadButton.Image = CType(resources.GetObject("btnimportinfo.Image"), System.Drawing.Image)
        Me.LoadButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LoadButton.Location = New System.Drawing.Point(648, 119)
        Me.LoadButton.Name = "btnimportinfo"
        Me.LoadButton.Size = New System.Drawing.Size(22, 22)
        Me.LoadButton.TabIndex = 173
        Me.LoadButton.UseVisualStyleBackColor = False
        Me.LoadButton.Visible = False
        '
        'ImportButton
        '
        Me.ImportButton.AutoSize = True
        Me.ImportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ImportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImportButton.FlatAppearance.BorderSize = 0
        Me.ImportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ImportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ImportButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.ImportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ImportButton.Location = New System.Drawing.Point(363, 51)
        Me.ImportButton.Name = "cmdShareProfileInfo"
        Me.ImportButton.Size = New System.Drawing.Size(22, 22)
        Me.ImportButton.TabIndex = 172
        Me.ImportButton.UseVisualStyleBackColor = False
        Me.ImportButton.Visible = False
        '
        'RefreshButton
        '
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("btnAddSourcefolderinfo.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(391, 51)
        Me.RefreshButton.Name = "btnAddSourcefolderinfo"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 18
        Me.RefreshButton.UseVisualStyleBackColor = False
        Me.RefreshButton.Visible = False
        '
        'SourceDriveComboBox
        '
        Me.SourceDriveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceDriveComboBox.FormattingEnabled = True
        Me.SourceDriveComboBox.Location = New System.Drawing.Point(142, 48)
        Me.SourceDriveComboBox.Name = "cmbScanProfile"
        Me.SourceDriveComboBox.Size = New System.Drawing.Size(215, 21)
        Me.SourceDriveComboBox.TabIndex = 17
        Me.SourceDriveComboBox.Visible = False
        '
        'NextButton
        '
        Me.NextButton.Location = New System.Drawing.Point(571, 118)
        Me.NextButton.Name = "btnImport"
        Me.NextButton.Size = New System.Drawing.Size(75, 23)
        Me.NextButton.TabIndex = 16
        Me.NextButton.Text = "&Import"
        Me.NextButton.UseVisualStyleBackColor = True
        Me.NextButton.Visible = False
        '
        'FinishButton
        '
        Me.FinishButton.Location = New System.Drawing.Point(540, 21)
        Me.FinishButton.Name = "btnAddFrom"
        Me.FinishButton.Size = New System.Drawing.Size(119, 23)
        Me.FinishButton.TabIndex = 15
        Me.FinishButton.Text = "Browse and Select..."
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(27, 45)
        Me.TitleLabel.Name = "Label8"
        Me.TitleLabel.Size = New System.Drawing.Size(111, 13)
        Me.TitleLabel.TabIndex = 14
        Me.TitleLabel.Text = "Scan Profiles(Shares):"
        Me.TitleLabel.Visible = False
        '
        'PreviousButton
        '
        Me.PreviousButton.Enabled = False
        Me.PreviousButton.Location = New System.Drawing.Point(571, 156)
        Me.PreviousButton.Name = "btnReset"
        Me.PreviousButton.Size = New System.Drawing.Size(75, 25)
        Me.PreviousButton.TabIndex = 13
        Me.PreviousButton.Text = "Re&set"
        Me.PreviousButton.UseVisualStyleBackColor = True
        Me.PreviousButton.Visible = False
        '
        'AccountsListView
        '
        Me.AccountsListView.CheckBoxes = True
        Me.AccountsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.AccountNameColumn})
        Me.AccountsListView.FullRowSelect = True
        Me.AccountsListView.HideSelection = False
        Me.AccountsListView.Location = New System.Drawing.Point(16, 78)
        Me.AccountsListView.Name = "lstFolderPath"
        Me.AccountsListView.Size = New System.Drawing.Size(543, 223)
        Me.AccountsListView.TabIndex = 10
        Me.AccountsListView.UseCompatibleStateImageBehavior = False
        Me.AccountsListView.View = System.Windows.Forms.View.Details
        '
        'AccountNameColumn
        '
        Me.AccountNameColumn.Text = "Folder Path"
        Me.AccountNameColumn.Width = 540
        '
        'BrowseButton
        '
        Me.BrowseButton.Enabled = False
        Me.BrowseButton.Location = New System.Drawing.Point(470, 21)
        Me.BrowseButton.Name = "btnAdd"
        Me.BrowseButton.Size = New System.Drawing.Size(64, 23)
        Me.BrowseButton.TabIndex = 9
        Me.BrowseButton.Text = "Ad&d"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SourcePathTextBox
        '
        Me.SourcePathTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.SourcePathTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.SourcePathTextBox.Location = New System.Drawing.Point(16, 23)
        Me.SourcePathTextBox.Name = "txtSourceFolderPath"
        Me.SourcePathTextBox.Size = New System.Drawing.Size(448, 20)
        Me.SourcePathTextBox.TabIndex = 8
        '
        'SourcePathLabel
        '
        Me.SourcePathLabel.AutoSize = True
        Me.SourcePathLabel.Location = New System.Drawing.Point(13, 4)
        Me.SourcePathLabel.Name = "Label1"
        Me.SourcePathLabel.Size = New System.Drawing.Size(123, 13)
        Me.SourcePathLabel.TabIndex = 7
        Me.SourcePathLabel.Text = "Share/Folder UNC Path:"
        '
        'TargetSelectionTab
        '
        Me.TargetSelectionTab.BackColor = System.Drawing.SystemColors.Control
        Me.TargetSelectionTab.Controls.Add(Me.StatusLabel2)
        Me.TargetSelectionTab.Controls.Add(Me.TargetGrid)
        Me.TargetSelectionTab.Controls.Add(Me.ResetButton)
        Me.TargetSelectionTab.Controls.Add(Me.SaveButton)
        Me.TargetSelectionTab.Controls.Add(Me.ExportButton)
        Me.TargetSelectionTab.Controls.Add(Me.TargetDriveComboBox)
        Me.TargetSelectionTab.Controls.Add(Me.SubtitleLabel)
        Me.TargetSelectionTab.Controls.Add(Me.BrowseTargetButton)
        Me.TargetSelectionTab.Controls.Add(Me.ClearButton)
        Me.TargetSelectionTab.Controls.Add(Me.CancelButton)
        Me.TargetSelectionTab.Controls.Add(Me.PermissionsListView)
        Me.TargetSelectionTab.Controls.Add(Me.AddButton)
        Me.TargetSelectionTab.Controls.Add(Me.TargetPathTextBox)
        Me.TargetSelectionTab.Controls.Add(Me.TargetPathLabel)
        Me.TargetSelectionTab.Location = New System.Drawing.Point(4, 22)
        Me.TargetSelectionTab.Name = "TabPage2"
        Me.TargetSelectionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.TargetSelectionTab.Size = New System.Drawing.Size(678, 330)
        Me.TargetSelectionTab.TabIndex = 1
        Me.TargetSelectionTab.Text = "2"
        '
        'StatusLabel2
        '
        Me.StatusLabel2.AutoSize = True
        Me.StatusLabel2.Location = New System.Drawing.Point(13, 48)
        Me.StatusLabel2.Name = "lblExample"
        Me.StatusLabel2.Size = New System.Drawing.Size(145, 13)
        Me.StatusLabel2.TabIndex = 175
        Me.StatusLabel2.Text = "e.g., \\fileserver.example\Test folder one"
        Me.StatusLabel2.Visible = False
        '
        'TargetGrid
        '
        Me.TargetGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TargetGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TargetGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TargetGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.TargetGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.TargetGrid.Location = New System.Drawing.Point(10, 3)
        Me.TargetGrid.Name = "grdTargetFolderPath"
        Me.TargetGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TargetGrid.Size = New System.Drawing.Size(654, 313)
        Me.TargetGrid.TabIndex = 174
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.FlatAppearance.BorderSize = 0
        Me.ResetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Image = CType(resources.GetObject("btnInfoImport.Image"), System.Drawing.Image)
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ResetButton.Location = New System.Drawing.Point(648, 119)
        Me.ResetButton.Name = "btnInfoImport"
        Me.ResetButton.Size = New System.Drawing.Size(22, 22)
        Me.ResetButton.TabIndex = 173
        Me.ResetButton.UseVisualStyleBackColor = False
        Me.ResetButton.Visible = False
        '
        'SaveButton
        '
        Me.SaveButton.AutoSize = True
        Me.SaveButton.BackColor = System.Drawing.SystemColors.Control
        Me.SaveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveButton.FlatAppearance.BorderSize = 0
        Me.SaveButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveButton.Image = CType(resources.GetObject("cmbShareProfileInformation.Image"), System.Drawing.Image)
        Me.SaveButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SaveButton.Location = New System.Drawing.Point(364, 45)
        Me.SaveButton.Name = "cmbShareProfileInformation"
        Me.SaveButton.Size = New System.Drawing.Size(22, 22)
        Me.SaveButton.TabIndex = 172
        Me.SaveButton.UseVisualStyleBackColor = False
        Me.SaveButton.Visible = False
        '
        'ExportButton
        '
        Me.ExportButton.AutoSize = True
        Me.ExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ExportButton.FlatAppearance.BorderSize = 0
        Me.ExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.Image = CType(resources.GetObject("btnAddTargetfolderinfo.Image"), System.Drawing.Image)
        Me.ExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportButton.Location = New System.Drawing.Point(390, 45)
        Me.ExportButton.Name = "btnAddTargetfolderinfo"
        Me.ExportButton.Size = New System.Drawing.Size(22, 22)
        Me.ExportButton.TabIndex = 19
        Me.ExportButton.UseVisualStyleBackColor = False
        Me.ExportButton.Visible = False
        '
        'TargetDriveComboBox
        '
        Me.TargetDriveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetDriveComboBox.FormattingEnabled = True
        Me.TargetDriveComboBox.Location = New System.Drawing.Point(142, 42)
        Me.TargetDriveComboBox.Name = "cmbScanProfileTarget"
        Me.TargetDriveComboBox.Size = New System.Drawing.Size(216, 21)
        Me.TargetDriveComboBox.TabIndex = 18
        Me.TargetDriveComboBox.Visible = False
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.AutoSize = True
        Me.SubtitleLabel.Location = New System.Drawing.Point(27, 45)
        Me.SubtitleLabel.Name = "Label9"
        Me.SubtitleLabel.Size = New System.Drawing.Size(111, 13)
        Me.SubtitleLabel.TabIndex = 15
        Me.SubtitleLabel.Text = "Scan Profiles(Shares):"
        Me.SubtitleLabel.Visible = False
        '
        'BrowseTargetButton
        '
        Me.BrowseTargetButton.Location = New System.Drawing.Point(571, 118)
        Me.BrowseTargetButton.Name = "btnTargetImport"
        Me.BrowseTargetButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseTargetButton.TabIndex = 14
        Me.BrowseTargetButton.Text = "&Import"
        Me.BrowseTargetButton.UseVisualStyleBackColor = True
        Me.BrowseTargetButton.Visible = False
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(522, 20)
        Me.ClearButton.Name = "btnTargetAddFrom"
        Me.ClearButton.Size = New System.Drawing.Size(130, 23)
        Me.ClearButton.TabIndex = 13
        Me.ClearButton.Text = "Browse and Select..."
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Enabled = False
        Me.CancelButton.Location = New System.Drawing.Point(571, 156)
        Me.CancelButton.Name = "btnRemoveTarget"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 12
        Me.CancelButton.Text = "Rem&ove"
        Me.CancelButton.UseVisualStyleBackColor = True
        Me.CancelButton.Visible = False
        '
        'PermissionsListView
        '
        Me.PermissionsListView.BackColor = System.Drawing.SystemColors.Window
        Me.PermissionsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PermissionNameColumn})
        Me.PermissionsListView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionsListView.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PermissionsListView.FullRowSelect = True
        Me.PermissionsListView.HideSelection = False
        Me.PermissionsListView.Location = New System.Drawing.Point(16, 78)
        Me.PermissionsListView.Name = "lstTargetFolderPath"
        Me.PermissionsListView.Size = New System.Drawing.Size(543, 223)
        Me.PermissionsListView.TabIndex = 11
        Me.PermissionsListView.UseCompatibleStateImageBehavior = False
        Me.PermissionsListView.View = System.Windows.Forms.View.Details
        Me.PermissionsListView.Visible = False
        '
        'PermissionNameColumn
        '
        Me.PermissionNameColumn.Text = "Folder Path"
        Me.PermissionNameColumn.Width = 541
        '
        'AddButton
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(448, 21)
        Me.AddButton.Name = "btnAddTarget"
        Me.AddButton.Size = New System.Drawing.Size(68, 23)
        Me.AddButton.TabIndex = 10
        Me.AddButton.Text = "Ad&d"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'TargetPathTextBox
        '
        Me.TargetPathTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TargetPathTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.TargetPathTextBox.Location = New System.Drawing.Point(16, 23)
        Me.TargetPathTextBox.Name = "txtTargetFolderPath"
        Me.TargetPathTextBox.Size = New System.Drawing.Size(426, 20)
        Me.TargetPathTextBox.TabIndex = 9
        '
        'TargetPathLabel
        '
        Me.TargetPathLabel.AutoSize = True
        Me.TargetPathLabel.Location = New System.Drawing.Point(13, 4)
        Me.TargetPathLabel.Name = "Label2"
        Me.TargetPathLabel.Size = New System.Drawing.Size(123, 13)
        Me.TargetPathLabel.TabIndex = 8
        Me.TargetPathLabel.Text = "Share/Folder UNC Path:"
        '
        'PermissionsTab
        '
        Me.PermissionsTab.BackColor = System.Drawing.SystemColors.Control
        Me.PermissionsTab.Controls.Add(Me.AddButton2)
        Me.PermissionsTab.Controls.Add(Me.AddTargetButton)
        Me.PermissionsTab.Controls.Add(Me.InheritCheckBox2)
        Me.PermissionsTab.Controls.Add(Me.ReplaceCheckBox)
        Me.PermissionsTab.Controls.Add(Me.SelectAllCheckBox)
        Me.PermissionsTab.Controls.Add(Me.FoldersListView)
        Me.PermissionsTab.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.PermissionsTab.Location = New System.Drawing.Point(4, 22)
        Me.PermissionsTab.Name = "TabPage3"
        Me.PermissionsTab.Size = New System.Drawing.Size(678, 330)
        Me.PermissionsTab.TabIndex = 2
        Me.PermissionsTab.Text = "3"
        '
        'AddButton2
        '
        Me.AddButton2.AutoSize = True
        Me.AddButton2.BackColor = System.Drawing.SystemColors.Control
        Me.AddButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddButton2.FlatAppearance.BorderSize = 0
        Me.AddButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddButton2.Image = CType(resources.GetObject("btnInfoSelectInheritPermissions.Image"), System.Drawing.Image)
        Me.AddButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddButton2.Location = New System.Drawing.Point(477, 19)
        Me.AddButton2.Name = "btnInfoSelectInheritPermissions"
        Me.AddButton2.Size = New System.Drawing.Size(22, 22)
        Me.AddButton2.TabIndex = 158
        Me.AddButton2.UseVisualStyleBackColor = False
        '
        'AddTargetButton
        '
        Me.AddTargetButton.AutoSize = True
        Me.AddTargetButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddTargetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddTargetButton.FlatAppearance.BorderSize = 0
        Me.AddTargetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.AddTargetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddTargetButton.Image = CType(resources.GetObject("btnInfoSelectExplicitOnly.Image"), System.Drawing.Image)
        Me.AddTargetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddTargetButton.Location = New System.Drawing.Point(268, 18)
        Me.AddTargetButton.Name = "btnInfoSelectExplicitOnly"
        Me.AddTargetButton.Size = New System.Drawing.Size(22, 22)
        Me.AddTargetButton.TabIndex = 156
        Me.AddTargetButton.UseVisualStyleBackColor = False
        '
        'InheritCheckBox2
        '
        Me.InheritCheckBox2.AutoSize = True
        Me.InheritCheckBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InheritCheckBox2.Location = New System.Drawing.Point(298, 21)
        Me.InheritCheckBox2.Name = "chkSelectInheritOnly"
        Me.InheritCheckBox2.Size = New System.Drawing.Size(178, 17)
        Me.InheritCheckBox2.TabIndex = 41
        Me.InheritCheckBox2.Text = "Select &inherited permissions only"
        Me.InheritCheckBox2.UseVisualStyleBackColor = True
        '
        'ReplaceCheckBox
        '
        Me.ReplaceCheckBox.AutoSize = True
        Me.ReplaceCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ReplaceCheckBox.Location = New System.Drawing.Point(92, 21)
        Me.ReplaceCheckBox.Name = "chkSelectExplicitOnly"
        Me.ReplaceCheckBox.Size = New System.Drawing.Size(173, 17)
        Me.ReplaceCheckBox.TabIndex = 39
        Me.ReplaceCheckBox.Text = "Select &explicit permissions only "
        Me.ReplaceCheckBox.UseVisualStyleBackColor = True
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Checked = True
        Me.SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectAllCheckBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(16, 21)
        Me.SelectAllCheckBox.Name = "chkSelectAll"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(70, 17)
        Me.SelectAllCheckBox.TabIndex = 38
        Me.SelectAllCheckBox.Text = "Select &All"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'FoldersListView
        '
        Me.FoldersListView.AllowColumnReorder = True
        Me.FoldersListView.CheckBoxes = True
        Me.FoldersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FolderNameColumn, Me.FolderPathColumn, Me.StatusColumn, Me.TypeColumn, Me.SizeColumn})
        Me.FoldersListView.FullRowSelect = True
        Me.FoldersListView.HideSelection = False
        Me.FoldersListView.Location = New System.Drawing.Point(16, 60)
        Me.FoldersListView.MultiSelect = False
        Me.FoldersListView.Name = "lstSelectAccounts"
        Me.FoldersListView.ShowItemToolTips = True
        Me.FoldersListView.Size = New System.Drawing.Size(638, 257)
        Me.FoldersListView.TabIndex = 35
        Me.FoldersListView.UseCompatibleStateImageBehavior = False
        Me.FoldersListView.View = System.Windows.Forms.View.Details
        '
        'FolderNameColumn
        '
        Me.FolderNameColumn.Text = "Account Name"
        Me.FolderNameColumn.Width = 132
        '
        'FolderPathColumn
        '
        Me.FolderPathColumn.Text = "Access Type"
        Me.FolderPathColumn.Width = 74
        '
        'StatusColumn
        '
        Me.StatusColumn.Text = "Security"
        Me.StatusColumn.Width = 160
        '
        'TypeColumn
        '
        Me.TypeColumn.Text = "Is Inherited"
        Me.TypeColumn.Width = 99
        '
        'SizeColumn
        '
        Me.SizeColumn.Text = "Apply To"
        Me.SizeColumn.Width = 169
        '
        'SummaryTab
        '
        Me.SummaryTab.BackColor = System.Drawing.SystemColors.Control
        Me.SummaryTab.Controls.Add(Me.RemoveTargetButton)
        Me.SummaryTab.Controls.Add(Me.TargetRadioButton)
        Me.SummaryTab.Controls.Add(Me.OptionsPanel)
        Me.SummaryTab.Controls.Add(Me.StatusLabel)
        Me.SummaryTab.Controls.Add(Me.StatusPanel)
        Me.SummaryTab.Controls.Add(Me.OkButton)
        Me.SummaryTab.Controls.Add(Me.CloseButton)
        Me.SummaryTab.Controls.Add(Me.ApplyButton)
        Me.SummaryTab.Controls.Add(Me.HelpRequestButton)
        Me.SummaryTab.Controls.Add(Me.SummaryLabel)
        Me.SummaryTab.Controls.Add(Me.InheritCheckBox)
        Me.SummaryTab.Controls.Add(Me.ReplaceExistingCheckBox)
        Me.SummaryTab.Controls.Add(Me.CopyAllRadioButton)
        Me.SummaryTab.Controls.Add(Me.CopySelectedRadioButton)
        Me.SummaryTab.Controls.Add(Me.OptionsLabel)
        Me.SummaryTab.Location = New System.Drawing.Point(4, 22)
        Me.SummaryTab.Name = "TabPage4"
        Me.SummaryTab.Size = New System.Drawing.Size(678, 330)
        Me.SummaryTab.TabIndex = 4
        Me.SummaryTab.Text = "4"
        '
        'RemoveTargetButton
        '
        Me.RemoveTargetButton.AutoSize = True
        Me.RemoveTargetButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveTargetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveTargetButton.FlatAppearance.BorderSize = 0
        Me.RemoveTargetButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RemoveTargetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RemoveTargetButton.Image = CType(resources.GetObject("btnIncludeDescendantsInfo.Image"), System.Drawing.Image)
        Me.RemoveTargetButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RemoveTargetButton.Location = New System.Drawing.Point(618, 106)
        Me.RemoveTargetButton.Name = "btnIncludeDescendantsInfo"
        Me.RemoveTargetButton.Size = New System.Drawing.Size(22, 22)
        Me.RemoveTargetButton.TabIndex = 176
        Me.RemoveTargetButton.UseVisualStyleBackColor = False
        '
        'TargetRadioButton
        '
        Me.TargetRadioButton.AutoSize = True
        Me.TargetRadioButton.Location = New System.Drawing.Point(89, 107)
        Me.TargetRadioButton.Name = "ChkIncludeDescendants"
        Me.TargetRadioButton.Size = New System.Drawing.Size(529, 17)
        Me.TargetRadioButton.TabIndex = 175
        Me.TargetRadioButton.Text = "Also apply the above to s&ubfolders and files that do not have inheritance set (n" & _
    "on-inherited folders and files)"
        Me.TargetRadioButton.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.InheritRadioButton)
        Me.OptionsPanel.Controls.Add(Me.ReplaceRadioButton)
        Me.OptionsPanel.Controls.Add(Me.ContentPanel)
        Me.OptionsPanel.Controls.Add(Me.ClearButton2)
        Me.OptionsPanel.Location = New System.Drawing.Point(54, 225)
        Me.OptionsPanel.Name = "pnlAdvancedrule"
        Me.OptionsPanel.Size = New System.Drawing.Size(558, 97)
        Me.OptionsPanel.TabIndex = 174
        '
        'InheritRadioButton
        '
        Me.InheritRadioButton.AutoSize = True
        Me.InheritRadioButton.Enabled = False
        Me.InheritRadioButton.Location = New System.Drawing.Point(15, 2)
        Me.InheritRadioButton.Name = "rdoAllowInheritance"
        Me.InheritRadioButton.Size = New System.Drawing.Size(264, 17)
        Me.InheritRadioButton.TabIndex = 14
        Me.InheritRadioButton.TabStop = True
        Me.InheritRadioButton.Text = "&Allow inherited permissions from this object's parent"
        Me.InheritRadioButton.UseVisualStyleBackColor = True
        '
        'ReplaceRadioButton
        '
        Me.ReplaceRadioButton.AutoSize = True
        Me.ReplaceRadioButton.Enabled = False
        Me.ReplaceRadioButton.Location = New System.Drawing.Point(15, 22)
        Me.ReplaceRadioButton.Name = "rdoBlockInheritance"
        Me.ReplaceRadioButton.Size = New System.Drawing.Size(266, 17)
        Me.ReplaceRadioButton.TabIndex = 15
        Me.ReplaceRadioButton.TabStop = True
        Me.ReplaceRadioButton.Text = "B&lock inherited permissions from this object's parent"
        Me.ReplaceRadioButton.UseVisualStyleBackColor = True
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.StartButton)
        Me.ContentPanel.Controls.Add(Me.PreviewRadioButton)
        Me.ContentPanel.Controls.Add(Me.ModeRadioButton)
        Me.ContentPanel.Controls.Add(Me.BrowseButton2)
        Me.ContentPanel.Location = New System.Drawing.Point(35, 42)
        Me.ContentPanel.Name = "pnlDenyInheritance"
        Me.ContentPanel.Size = New System.Drawing.Size(450, 51)
        Me.ContentPanel.TabIndex = 16
        '
        'StartButton
        '
        Me.StartButton.AutoSize = True
        Me.StartButton.BackColor = System.Drawing.SystemColors.Control
        Me.StartButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartButton.Enabled = False
        Me.StartButton.FlatAppearance.BorderSize = 0
        Me.StartButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.StartButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.StartButton.Image = CType(resources.GetObject("cmdRemoveinherit.Image"), System.Drawing.Image)
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.StartButton.Location = New System.Drawing.Point(187, 24)
        Me.StartButton.Name = "cmdRemoveinherit"
        Me.StartButton.Size = New System.Drawing.Size(22, 22)
        Me.StartButton.TabIndex = 157
        Me.StartButton.UseVisualStyleBackColor = False
        '
        'PreviewRadioButton
        '
        Me.PreviewRadioButton.AutoSize = True
        Me.PreviewRadioButton.Enabled = False
        Me.PreviewRadioButton.Location = New System.Drawing.Point(20, 26)
        Me.PreviewRadioButton.Name = "rdoRemoveInheritance"
        Me.PreviewRadioButton.Size = New System.Drawing.Size(165, 17)
        Me.PreviewRadioButton.TabIndex = 2
        Me.PreviewRadioButton.TabStop = True
        Me.PreviewRadioButton.Text = "&Remove inherited permissions"
        Me.PreviewRadioButton.UseVisualStyleBackColor = True
        '
        'ModeRadioButton
        '
        Me.ModeRadioButton.AutoSize = True
        Me.ModeRadioButton.Enabled = False
        Me.ModeRadioButton.Location = New System.Drawing.Point(21, 4)
        Me.ModeRadioButton.Name = "rdoCopyInheritance"
        Me.ModeRadioButton.Size = New System.Drawing.Size(149, 17)
        Me.ModeRadioButton.TabIndex = 1
        Me.ModeRadioButton.TabStop = True
        Me.ModeRadioButton.Text = "C&opy inherited permissions"
        Me.ModeRadioButton.UseVisualStyleBackColor = True
        '
        'BrowseButton2
        '
        Me.BrowseButton2.AutoSize = True
        Me.BrowseButton2.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseButton2.Enabled = False
        Me.BrowseButton2.FlatAppearance.BorderSize = 0
        Me.BrowseButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton2.Image = CType(resources.GetObject("cmdCopyinherit.Image"), System.Drawing.Image)
        Me.BrowseButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton2.Location = New System.Drawing.Point(173, 5)
        Me.BrowseButton2.Name = "cmdCopyinherit"
        Me.BrowseButton2.Size = New System.Drawing.Size(22, 22)
        Me.BrowseButton2.TabIndex = 156
        Me.BrowseButton2.UseVisualStyleBackColor = False
        '
        'ClearButton2
        '
        Me.ClearButton2.AutoSize = True
        Me.ClearButton2.BackColor = System.Drawing.SystemColors.Control
        Me.ClearButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearButton2.Enabled = False
        Me.ClearButton2.FlatAppearance.BorderSize = 0
        Me.ClearButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ClearButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ClearButton2.Image = CType(resources.GetObject("cmdAllowinherit.Image"), System.Drawing.Image)
        Me.ClearButton2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ClearButton2.Location = New System.Drawing.Point(279, 1)
        Me.ClearButton2.Name = "cmdAllowinherit"
        Me.ClearButton2.Size = New System.Drawing.Size(22, 22)
        Me.ClearButton2.TabIndex = 167
        Me.ClearButton2.UseVisualStyleBackColor = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(69, 42)
        Me.StatusLabel.Name = "Label3"
        Me.StatusLabel.Size = New System.Drawing.Size(289, 13)
        Me.StatusLabel.TabIndex = 173
        Me.StatusLabel.Text = "  If the selected account already exists in the permissions list"
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.ViewLogButton)
        Me.StatusPanel.Controls.Add(Me.SkipButton)
        Me.StatusPanel.Controls.Add(Me.AllowOverwriteRadioButton)
        Me.StatusPanel.Controls.Add(Me.SkipExistingRadioButton)
        Me.StatusPanel.Location = New System.Drawing.Point(54, 58)
        Me.StatusPanel.Name = "PnlexistingAccountRule"
        Me.StatusPanel.Size = New System.Drawing.Size(603, 49)
        Me.StatusPanel.TabIndex = 172
        '
        'ViewLogButton
        '
        Me.ViewLogButton.AutoSize = True
        Me.ViewLogButton.BackColor = System.Drawing.SystemColors.Control
        Me.ViewLogButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ViewLogButton.FlatAppearance.BorderSize = 0
        Me.ViewLogButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ViewLogButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ViewLogButton.Image = CType(resources.GetObject("cmdAddpermission.Image"), System.Drawing.Image)
        Me.ViewLogButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ViewLogButton.Location = New System.Drawing.Point(354, 4)
        Me.ViewLogButton.Name = "cmdAddpermission"
        Me.ViewLogButton.Size = New System.Drawing.Size(22, 22)
        Me.ViewLogButton.TabIndex = 155
        Me.ViewLogButton.UseVisualStyleBackColor = False
        '
        'SkipButton
        '
        Me.SkipButton.AutoSize = True
        Me.SkipButton.BackColor = System.Drawing.SystemColors.Control
        Me.SkipButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SkipButton.FlatAppearance.BorderSize = 0
        Me.SkipButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SkipButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SkipButton.Image = CType(resources.GetObject("cmdReplaceexistAcc.Image"), System.Drawing.Image)
        Me.SkipButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SkipButton.Location = New System.Drawing.Point(383, 24)
        Me.SkipButton.Name = "cmdReplaceexistAcc"
        Me.SkipButton.Size = New System.Drawing.Size(22, 22)
        Me.SkipButton.TabIndex = 154
        Me.SkipButton.UseVisualStyleBackColor = False
        '
        'AllowOverwriteRadioButton
        '
        Me.AllowOverwriteRadioButton.AutoSize = True
        Me.AllowOverwriteRadioButton.Location = New System.Drawing.Point(33, 26)
        Me.AllowOverwriteRadioButton.Name = "rdoReplace"
        Me.AllowOverwriteRadioButton.Size = New System.Drawing.Size(347, 17)
        Me.AllowOverwriteRadioButton.TabIndex = 2
        Me.AllowOverwriteRadioButton.Text = "Replace the account's &existing permissions with the new permissions"
        Me.AllowOverwriteRadioButton.UseVisualStyleBackColor = True
        '
        'SkipExistingRadioButton
        '
        Me.SkipExistingRadioButton.AutoSize = True
        Me.SkipExistingRadioButton.Checked = True
        Me.SkipExistingRadioButton.Location = New System.Drawing.Point(33, 5)
        Me.SkipExistingRadioButton.Name = "rdoAdd"
        Me.SkipExistingRadioButton.Size = New System.Drawing.Size(316, 17)
        Me.SkipExistingRadioButton.TabIndex = 1
        Me.SkipExistingRadioButton.TabStop = True
        Me.SkipExistingRadioButton.Text = "A&dd the new permissions to the account's existing permissions"
        Me.SkipExistingRadioButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.AutoSize = True
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButton.FlatAppearance.BorderSize = 0
        Me.OkButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OkButton.Image = CType(resources.GetObject("cmdviewchildExplicit.Image"), System.Drawing.Image)
        Me.OkButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OkButton.Location = New System.Drawing.Point(264, 174)
        Me.OkButton.Name = "cmdviewchildExplicit"
        Me.OkButton.Size = New System.Drawing.Size(22, 22)
        Me.OkButton.TabIndex = 171
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CloseButton
        '
        Me.CloseButton.Enabled = False
        Me.CloseButton.Location = New System.Drawing.Point(54, 171)
        Me.CloseButton.Name = "btnShowExistChildpermissions"
        Me.CloseButton.Size = New System.Drawing.Size(204, 26)
        Me.CloseButton.TabIndex = 170
        Me.CloseButton.Text = "&Export child objects existing permissions"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApplyButton.FlatAppearance.BorderSize = 0
        Me.ApplyButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Image = CType(resources.GetObject("cmdremovechildexplicit.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(491, 148)
        Me.ApplyButton.Name = "cmdremovechildexplicit"
        Me.ApplyButton.Size = New System.Drawing.Size(22, 22)
        Me.ApplyButton.TabIndex = 169
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'HelpRequestButton
        '
        Me.HelpRequestButton.AutoSize = True
        Me.HelpRequestButton.BackColor = System.Drawing.SystemColors.Control
        Me.HelpRequestButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpRequestButton.FlatAppearance.BorderSize = 0
        Me.HelpRequestButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.HelpRequestButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpRequestButton.Image = CType(resources.GetObject("cmdReplaceAllAccinfo.Image"), System.Drawing.Image)
        Me.HelpRequestButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HelpRequestButton.Location = New System.Drawing.Point(491, 124)
        Me.HelpRequestButton.Name = "cmdReplaceAllAccinfo"
        Me.HelpRequestButton.Size = New System.Drawing.Size(22, 22)
        Me.HelpRequestButton.TabIndex = 154
        Me.HelpRequestButton.UseVisualStyleBackColor = False
        '
        'SummaryLabel
        '
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SummaryLabel.Location = New System.Drawing.Point(31, 2)
        Me.SummaryLabel.Name = "Label7"
        Me.SummaryLabel.Size = New System.Drawing.Size(119, 15)
        Me.SummaryLabel.TabIndex = 39
        Me.SummaryLabel.Text = "Assignment Rule:"
        '
        'InheritCheckBox
        '
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Location = New System.Drawing.Point(54, 148)
        Me.InheritCheckBox.Name = "chkReplaceChild"
        Me.InheritCheckBox.Size = New System.Drawing.Size(430, 17)
        Me.InheritCheckBox.TabIndex = 37
        Me.InheritCheckBox.Text = "Re&place all child object existing permissions with inheritable permission from t" & _
    "his object"
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        '
        'ReplaceExistingCheckBox
        '
        Me.ReplaceExistingCheckBox.AutoSize = True
        Me.ReplaceExistingCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReplaceExistingCheckBox.Location = New System.Drawing.Point(34, 203)
        Me.ReplaceExistingCheckBox.Name = "chkInheritanceRule"
        Me.ReplaceExistingCheckBox.Size = New System.Drawing.Size(136, 19)
        Me.ReplaceExistingCheckBox.TabIndex = 36
        Me.ReplaceExistingCheckBox.Text = "&Inheritance Rule:"
        Me.ReplaceExistingCheckBox.UseVisualStyleBackColor = True
        '
        'CopyAllRadioButton
        '
        Me.CopyAllRadioButton.AutoSize = True
        Me.CopyAllRadioButton.Location = New System.Drawing.Point(54, 126)
        Me.CopyAllRadioButton.Name = "rdoRemove"
        Me.CopyAllRadioButton.Size = New System.Drawing.Size(430, 17)
        Me.CopyAllRadioButton.TabIndex = 34
        Me.CopyAllRadioButton.Text = "Re&move all existing accounts and replace with the selected accounts and permissi" & _
    "ons"
        Me.CopyAllRadioButton.UseVisualStyleBackColor = True
        '
        'CopySelectedRadioButton
        '
        Me.CopySelectedRadioButton.AutoSize = True
        Me.CopySelectedRadioButton.Checked = True
        Me.CopySelectedRadioButton.Location = New System.Drawing.Point(54, 20)
        Me.CopySelectedRadioButton.Name = "rdoAddSelected"
        Me.CopySelectedRadioButton.Size = New System.Drawing.Size(307, 17)
        Me.CopySelectedRadioButton.TabIndex = 33
        Me.CopySelectedRadioButton.TabStop = True
        Me.CopySelectedRadioButton.Text = "Copy the &selected permissions to the existing permissions list"
        Me.CopySelectedRadioButton.UseVisualStyleBackColor = True
        '
        'OptionsLabel
        '
        Me.OptionsLabel.AutoSize = True
        Me.OptionsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionsLabel.Location = New System.Drawing.Point(34, -32)
        Me.OptionsLabel.Name = "Label6"
        Me.OptionsLabel.Size = New System.Drawing.Size(119, 15)
        Me.OptionsLabel.TabIndex = 32
        Me.OptionsLabel.Text = "Assignment Rule:"
        '
        'OptionsTab
        '
        Me.OptionsTab.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsTab.Controls.Add(Me.FilterTextBox)
        Me.OptionsTab.Controls.Add(Me.CommentTextBox)
        Me.OptionsTab.Controls.Add(Me.CommentLabel)
        Me.OptionsTab.Controls.Add(Me.HelpLabel)
        Me.OptionsTab.Location = New System.Drawing.Point(4, 22)
        Me.OptionsTab.Name = "TabPage5"
        Me.OptionsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.OptionsTab.Size = New System.Drawing.Size(678, 330)
        Me.OptionsTab.TabIndex = 5
        Me.OptionsTab.Text = "5"
        '
        'FilterTextBox
        '
        Me.FilterTextBox.Location = New System.Drawing.Point(201, 109)
        Me.FilterTextBox.Name = "txtTempDesc"
        Me.FilterTextBox.Size = New System.Drawing.Size(365, 20)
        Me.FilterTextBox.TabIndex = 3
        '
        'CommentTextBox
        '
        Me.CommentTextBox.Location = New System.Drawing.Point(201, 64)
        Me.CommentTextBox.Name = "txtTempName"
        Me.CommentTextBox.Size = New System.Drawing.Size(264, 20)
        Me.CommentTextBox.TabIndex = 2
        '
        'CommentLabel
        '
        Me.CommentLabel.AutoSize = True
        Me.CommentLabel.Location = New System.Drawing.Point(76, 109)
        Me.CommentLabel.Name = "Label10"
        Me.CommentLabel.Size = New System.Drawing.Size(110, 13)
        Me.CommentLabel.TabIndex = 1
        Me.CommentLabel.Text = "Template Description:"
        '
        'HelpLabel
        '
        Me.HelpLabel.AutoSize = True
        Me.HelpLabel.Location = New System.Drawing.Point(76, 64)
        Me.HelpLabel.Name = "Label5"
        Me.HelpLabel.Size = New System.Drawing.Size(85, 13)
        Me.HelpLabel.TabIndex = 0
        Me.HelpLabel.Text = "Template Name:"
        '
        'ConfirmationTab
        '
        Me.ConfirmationTab.Controls.Add(Me.LogRichTextBox)
        Me.ConfirmationTab.Controls.Add(Me.ConfirmationLabel)
        Me.ConfirmationTab.Location = New System.Drawing.Point(4, 22)
        Me.ConfirmationTab.Name = "TabPage6"
        Me.ConfirmationTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ConfirmationTab.Size = New System.Drawing.Size(678, 330)
        Me.ConfirmationTab.TabIndex = 6
        Me.ConfirmationTab.Text = "6"
        Me.ConfirmationTab.UseVisualStyleBackColor = True
        '
        'LogRichTextBox
        '
        Me.LogRichTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.LogRichTextBox.Location = New System.Drawing.Point(11, 23)
        Me.LogRichTextBox.Name = "SummaryRichTextBox"
        Me.LogRichTextBox.ReadOnly = True
        Me.LogRichTextBox.Size = New System.Drawing.Size(660, 298)
        Me.LogRichTextBox.TabIndex = 165
        Me.LogRichTextBox.Text = ""
        '
        'ConfirmationLabel
        '
        Me.ConfirmationLabel.AutoSize = True
        Me.ConfirmationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfirmationLabel.Location = New System.Drawing.Point(8, 3)
        Me.ConfirmationLabel.Name = "Label11"
        Me.ConfirmationLabel.Size = New System.Drawing.Size(118, 13)
        Me.ConfirmationLabel.TabIndex = 2
        Me.ConfirmationLabel.Text = "Selection Summary:"
        '
        'SelectAllButton
        '
        Me.SelectAllButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SelectAllButton.Location = New System.Drawing.Point(584, 420)
        Me.SelectAllButton.Name = "btnCancel"
        Me.SelectAllButton.Size = New System.Drawing.Size(75, 23)
        Me.SelectAllButton.TabIndex = 12
        Me.SelectAllButton.Text = "&Cancel"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'DeselectAllButton
        '
        Me.DeselectAllButton.Location = New System.Drawing.Point(503, 420)
        Me.DeselectAllButton.Name = "btnNext"
        Me.DeselectAllButton.Size = New System.Drawing.Size(75, 23)
        Me.DeselectAllButton.TabIndex = 11
        Me.DeselectAllButton.Text = "&Next"
        Me.DeselectAllButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(422, 420)
        Me.RemoveButton.Name = "btnBack"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 13
        Me.RemoveButton.Text = "&Back"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'DetailTabControl
        '
        Me.DetailTabControl.Controls.Add(Me.ProgressTab)
        Me.DetailTabControl.Controls.Add(Me.FinishTab)
        Me.DetailTabControl.Location = New System.Drawing.Point(-8, -24)
        Me.DetailTabControl.Name = "TabControl2"
        Me.DetailTabControl.SelectedIndex = 0
        Me.DetailTabControl.Size = New System.Drawing.Size(690, 99)
        Me.DetailTabControl.TabIndex = 16
        '
        'ProgressTab
        '
        Me.ProgressTab.Controls.Add(Me.lblDescription)
        Me.ProgressTab.Controls.Add(Me.lblStep)
        Me.ProgressTab.Controls.Add(Me.ButtonPanel)
        Me.ProgressTab.Location = New System.Drawing.Point(4, 22)
        Me.ProgressTab.Name = "TabPage7"
        Me.ProgressTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ProgressTab.Size = New System.Drawing.Size(682, 73)
        Me.ProgressTab.TabIndex = 0
        Me.ProgressTab.Text = "TabPage7"
        Me.ProgressTab.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(31, 22)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(610, 47)
        Me.lblDescription.TabIndex = 17
        Me.lblDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of s" & _
    "hares, Import to import a list of UNC folder paths from a text file."
        '
        'lblStep
        '
        Me.lblStep.AutoSize = True
        Me.lblStep.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(6, 5)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(276, 14)
        Me.lblStep.TabIndex = 16
        Me.lblStep.Text = "Step 1 of 6: Select source shared folder/file"
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPanel.Location = New System.Drawing.Point(0, -22)
        Me.ButtonPanel.Name = "Panel1"
        Me.ButtonPanel.Size = New System.Drawing.Size(559, 24)
        Me.ButtonPanel.TabIndex = 0
        '
        'FinishTab
        '
        Me.FinishTab.Location = New System.Drawing.Point(4, 22)
        Me.FinishTab.Name = "TabPage8"
        Me.FinishTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FinishTab.Size = New System.Drawing.Size(682, 73)
        Me.FinishTab.TabIndex = 1
        Me.FinishTab.Text = "TabPage8"
        Me.FinishTab.UseVisualStyleBackColor = True
        '
        'FrmCopyPermissionsWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.ClientSize = New System.Drawing.Size(676, 449)
        Me.Controls.Add(Me.DetailTabControl)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.DeselectAllButton)
        Me.Controls.Add(Me.WizardTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCopyPermissionsWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Copy Permissions Wizard"
        Me.WizardTabs.ResumeLayout(False)
        Me.SourceSelectionTab.ResumeLayout(False)
        Me.SourceSelectionTab.PerformLayout()
        CType(Me.SourceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TargetSelectionTab.ResumeLayout(False)
        Me.TargetSelectionTab.PerformLayout()
        CType(Me.TargetGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PermissionsTab.ResumeLayout(False)
        Me.PermissionsTab.PerformLayout()
        Me.SummaryTab.ResumeLayout(False)
        Me.SummaryTab.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        Me.OptionsTab.ResumeLayout(False)
        Me.OptionsTab.PerformLayout()
        Me.ConfirmationTab.ResumeLayout(False)
        Me.ConfirmationTab.PerformLayout()
        Me.DetailTabControl.ResumeLayout(False)
        Me.ProgressTab.ResumeLayout(False)
        Me.ProgressTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
