Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmShareSelection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShareSelection))
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me._components)
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.PollTimer = New System.Windows.Forms.Timer(Me._components)
        Me.IconList = New System.Windows.Forms.ImageList(Me._components)
        Me.SharesGroupBox = New System.Windows.Forms.GroupBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.ConfirmButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ShareListPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.SummaryGroupBox = New System.Windows.Forms.GroupBox()
        Me.ScopeGroupBox = New System.Windows.Forms.GroupBox()
        Me.tvwSharedFolder = New System.Windows.Forms.TreeView()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.AllSharesRadio = New System.Windows.Forms.RadioButton()
        Me.SpecificSharesRadio = New System.Windows.Forms.RadioButton()
        Me.DomainPanel = New System.Windows.Forms.Panel()
        Me.DomainComboBox = New System.Windows.Forms.ComboBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.ServerComboBox = New System.Windows.Forms.ComboBox()
        Me.IncludeHiddenCheck = New System.Windows.Forms.CheckBox()
        Me.PathTextBox = New System.Windows.Forms.TextBox()
        Me.PathLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ResultTree = New System.Windows.Forms.TreeView()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.FilterGroupBox = New System.Windows.Forms.GroupBox()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.ShareGrid = New System.Windows.Forms.DataGridView()
        Me.GridLabel = New System.Windows.Forms.Label()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.SearchLabel = New System.Windows.Forms.Label()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.ActionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.FavoritesTree = New System.Windows.Forms.TreeView()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.ReportToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ScanButton = New System.Windows.Forms.Button()
        Me.AdvancedGroupBox = New System.Windows.Forms.GroupBox()
        Me.TotalLabel = New System.Windows.Forms.Label()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.DetailsButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.LocalOnlyRadio = New System.Windows.Forms.RadioButton()
        Me.RemoteOnlyRadio = New System.Windows.Forms.RadioButton()
        Me.RecursiveCheck = New System.Windows.Forms.CheckBox()
        Me.ShowSystemCheck = New System.Windows.Forms.CheckBox()
        Me.ReadOnlyCheck = New System.Windows.Forms.CheckBox()
        Me.PermissionTree = New System.Windows.Forms.TreeView()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.RetryButton = New System.Windows.Forms.Button()
        Me.PauseButton = New System.Windows.Forms.Button()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.ToolIconList = New System.Windows.Forms.ImageList(Me._components)
        Me.ShareListPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.DomainPanel.SuspendLayout()
        Me.ButtonPanel.SuspendLayout()
        CType(Me.ShareGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SearchPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
        Me.ProgressPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Interval = 1
        '
        'PollTimer
        '
        Me.PollTimer.Interval = 1
        '
        'IconList
        '
        Me.IconList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconList.Images.SetKeyName(0, "computer3.png")
        Me.IconList.Images.SetKeyName(1, "sharedocuments.ico")
        Me.IconList.Images.SetKeyName(2, "folder_closed_16_h.ico")
        Me.IconList.Images.SetKeyName(3, "folder_open_16.ico")
        Me.IconList.Images.SetKeyName(4, "Image.png")
        '
        'SharesGroupBox
        '
        Me.SharesGroupBox.Location = New System.Drawing.Point(2, 93)
        Me.SharesGroupBox.Name = "GroupBox1"
        Me.SharesGroupBox.Size = New System.Drawing.Size(589, 2)
        Me.SharesGroupBox.TabIndex = 101
        Me.SharesGroupBox.TabStop = False
        Me.SharesGroupBox.Text = "GroupBox1"
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Location = New System.Drawing.Point(0, 63)
        Me.OptionsGroupBox.Name = "GroupBox2"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(620, 2)
        Me.OptionsGroupBox.TabIndex = 104
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "GroupBox2"
        '
        'ConfirmButton
        '
        Me.ConfirmButton.Location = New System.Drawing.Point(463, 458)
        Me.ConfirmButton.Name = "btnOK"
        Me.ConfirmButton.Size = New System.Drawing.Size(75, 23)
        Me.ConfirmButton.TabIndex = 105
        Me.ConfirmButton.Text = "&OK"
        Me.ConfirmButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(544, 458)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 106
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(400, 93)
        Me.RefreshButton.Name = "btnRefresh"
        Me.RefreshButton.Size = New System.Drawing.Size(25, 25)
        Me.RefreshButton.TabIndex = 102
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(400, 174)
        Me.BrowseButton.Name = "btnRefresh1"
        Me.BrowseButton.Size = New System.Drawing.Size(24, 23)
        Me.BrowseButton.TabIndex = 39
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        '
        'ShareListPanel
        '
        Me.ShareListPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ShareListPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ShareListPanel.Controls.Add(Me.DescriptionLabel)
        Me.ShareListPanel.Controls.Add(Me.FooterLabel)
        Me.ShareListPanel.Controls.Add(Me.SummaryGroupBox)
        Me.ShareListPanel.Controls.Add(Me.ScopeGroupBox)
        Me.ShareListPanel.Controls.Add(Me.tvwSharedFolder)
        Me.ShareListPanel.Controls.Add(Me.OptionsPanel)
        Me.ShareListPanel.Controls.Add(Me.DomainPanel)
        Me.ShareListPanel.Location = New System.Drawing.Point(3, 122)
        Me.ShareListPanel.Name = "PnlServerShares"
        Me.ShareListPanel.Size = New System.Drawing.Size(619, 326)
        Me.ShareListPanel.TabIndex = 108
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 6)
        Me.DescriptionLabel.Name = "lblSelectShares"
        Me.DescriptionLabel.Size = New System.Drawing.Size(612, 34)
        Me.DescriptionLabel.TabIndex = 98
        Me.DescriptionLabel.Text = "Enter the name of a file server. You may have the application process all availab" & _
            "le shares in the server or select specific shares and folders from the file serv" & _
            "er." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'FooterLabel
        '
        Me.FooterLabel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.FooterLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FooterLabel.Location = New System.Drawing.Point(304, 75)
        Me.FooterLabel.Name = "lblAllSharesDescription"
        Me.FooterLabel.Size = New System.Drawing.Size(310, 57)
        Me.FooterLabel.TabIndex = 96
        Me.FooterLabel.Text = "All available shares in the server will be scanned and reported. This option will" & _
            " exclude admin shares. If you wish to select specific shares or folders please s" & _
            "elect ""Select specific shares"" option."
        '
        'SummaryGroupBox
        '
        Me.SummaryGroupBox.Location = New System.Drawing.Point(296, 37)
        Me.SummaryGroupBox.Name = "GroupBox7"
        Me.SummaryGroupBox.Size = New System.Drawing.Size(2, 288)
        Me.SummaryGroupBox.TabIndex = 107
        Me.SummaryGroupBox.TabStop = False
        Me.SummaryGroupBox.Text = "GroupBox7"
        '
        'ScopeGroupBox
        '
        Me.ScopeGroupBox.Location = New System.Drawing.Point(0, 38)
        Me.ScopeGroupBox.Name = "GroupBox4"
        Me.ScopeGroupBox.Size = New System.Drawing.Size(585, 2)
        Me.ScopeGroupBox.TabIndex = 106
        Me.ScopeGroupBox.TabStop = False
        Me.ScopeGroupBox.Text = "GroupBox4"
        '
        'tvwSharedFolder
        '
        Me.tvwSharedFolder.CheckBoxes = True
        Me.tvwSharedFolder.ImageIndex = 0
        Me.tvwSharedFolder.ImageList = Me.IconList
        Me.tvwSharedFolder.Location = New System.Drawing.Point(303, 75)
        Me.tvwSharedFolder.Name = "tvwSharedFolder"
        Me.tvwSharedFolder.SelectedImageIndex = 0
        Me.tvwSharedFolder.Size = New System.Drawing.Size(309, 245)
        Me.tvwSharedFolder.TabIndex = 67
        '
        'OptionsPanel
        '
        Me.OptionsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsPanel.Controls.Add(Me.AllSharesRadio)
        Me.OptionsPanel.Controls.Add(Me.SpecificSharesRadio)
        Me.OptionsPanel.Location = New System.Drawing.Point(303, 46)
        Me.OptionsPanel.Name = "pnlExpandShares"
        Me.OptionsPanel.Size = New System.Drawing.Size(305, 26)
        Me.OptionsPanel.TabIndex = 90
        '
        'AllSharesRadio
        '
        Me.AllSharesRadio.AutoSize = True
        Me.AllSharesRadio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AllSharesRadio.Location = New System.Drawing.Point(164, 5)
        Me.AllSharesRadio.Name = "rdoSelectShares"
        Me.AllSharesRadio.Size = New System.Drawing.Size(140, 18)
        Me.AllSharesRadio.TabIndex = 66
        Me.AllSharesRadio.TabStop = True
        Me.AllSharesRadio.Text = "S&elect specific shares"
        Me.AllSharesRadio.UseVisualStyleBackColor = True
        '
        'SpecificSharesRadio
        '
        Me.SpecificSharesRadio.AutoSize = True
        Me.SpecificSharesRadio.Checked = True
        Me.SpecificSharesRadio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SpecificSharesRadio.Location = New System.Drawing.Point(4, 5)
        Me.SpecificSharesRadio.Name = "rdoAllShares"
        Me.SpecificSharesRadio.Size = New System.Drawing.Size(159, 18)
        Me.SpecificSharesRadio.TabIndex = 65
        Me.SpecificSharesRadio.TabStop = True
        Me.SpecificSharesRadio.Text = "Select &all available shares"
        Me.SpecificSharesRadio.UseVisualStyleBackColor = True
        '
        'DomainPanel
        '
        Me.DomainPanel.BackColor = System.Drawing.SystemColors.Control
        Me.DomainPanel.Controls.Add(Me.DomainComboBox)
        Me.DomainPanel.Controls.Add(Me.DomainLabel)
        Me.DomainPanel.Controls.Add(Me.ServerComboBox)
        Me.DomainPanel.Controls.Add(Me.IncludeHiddenCheck)
        Me.DomainPanel.Controls.Add(Me.PathTextBox)
        Me.DomainPanel.Controls.Add(Me.PathLabel)
        Me.DomainPanel.Controls.Add(Me.StatusLabel)
        Me.DomainPanel.Controls.Add(Me.ResultTree)
        Me.DomainPanel.Controls.Add(Me.CloseButton)
        Me.DomainPanel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainPanel.Location = New System.Drawing.Point(3, 45)
        Me.DomainPanel.Name = "pnlCredentials"
        Me.DomainPanel.Size = New System.Drawing.Size(287, 275)
        Me.DomainPanel.TabIndex = 95
        '
        'DomainComboBox
        '
        Me.DomainComboBox.FormattingEnabled = True
        Me.DomainComboBox.Location = New System.Drawing.Point(89, 6)
        Me.DomainComboBox.Name = "cboServerName"
        Me.DomainComboBox.Size = New System.Drawing.Size(191, 22)
        Me.DomainComboBox.TabIndex = 90
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(8, 8)
        Me.DomainLabel.Name = "lblServerName"
        Me.DomainLabel.Size = New System.Drawing.Size(81, 14)
        Me.DomainLabel.TabIndex = 89
        Me.DomainLabel.Text = "Server Name:"
        '
        'ServerComboBox
        '
        Me.ServerComboBox.FormattingEnabled = True
        Me.ServerComboBox.Location = New System.Drawing.Point(89, 71)
        Me.ServerComboBox.Name = "cboUserName"
        Me.ServerComboBox.Size = New System.Drawing.Size(191, 22)
        Me.ServerComboBox.TabIndex = 84
        '
        'IncludeHiddenCheck
        '
        Me.IncludeHiddenCheck.AutoSize = True
        Me.IncludeHiddenCheck.Checked = True
        Me.IncludeHiddenCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludeHiddenCheck.Location = New System.Drawing.Point(36, 41)
        Me.IncludeHiddenCheck.Name = "chkCurrentUser"
        Me.IncludeHiddenCheck.Size = New System.Drawing.Size(167, 18)
        Me.IncludeHiddenCheck.TabIndex = 87
        Me.IncludeHiddenCheck.Text = "L&og on using current user"
        Me.IncludeHiddenCheck.UseVisualStyleBackColor = True
        '
        'PathTextBox
        '
        Me.PathTextBox.Location = New System.Drawing.Point(89, 103)
        Me.PathTextBox.Name = "txtPassword"
        Me.PathTextBox.Size = New System.Drawing.Size(191, 22)
        Me.PathTextBox.TabIndex = 86
        Me.PathTextBox.UseSystemPasswordChar = True
        '
        'PathLabel
        '
        Me.PathLabel.AutoSize = True
        Me.PathLabel.Location = New System.Drawing.Point(18, 107)
        Me.PathLabel.Name = "lblPassword"
        Me.PathLabel.Size = New System.Drawing.Size(62, 14)
        Me.PathLabel.TabIndex = 85
        Me.PathLabel.Text = "Password:"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 74)
        Me.StatusLabel.Name = "lblUserName"
        Me.StatusLabel.Size = New System.Drawing.Size(70, 14)
        Me.StatusLabel.TabIndex = 83
        Me.StatusLabel.Text = "User Name:"
        '
        'ResultTree
        '
        Me.ResultTree.CheckBoxes = True
        Me.ResultTree.Location = New System.Drawing.Point(420, 149)
        Me.ResultTree.Name = "treeShares"
        Me.ResultTree.Size = New System.Drawing.Size(10, 17)
        Me.ResultTree.TabIndex = 77
        Me.ResultTree.Visible = False
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(419, 103)
        Me.CloseButton.Name = "btnValidate"
        Me.CloseButton.Size = New System.Drawing.Size(10, 23)
        Me.CloseButton.TabIndex = 73
        Me.CloseButton.Text = "Validate Server"
        Me.CloseButton.UseVisualStyleBackColor = True
        Me.CloseButton.Visible = False
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPanel.Controls.Add(Me.FilterGroupBox)
        Me.ButtonPanel.Controls.Add(Me.ErrorLabel)
        Me.ButtonPanel.Controls.Add(Me.ShareGrid)
        Me.ButtonPanel.Controls.Add(Me.GridLabel)
        Me.ButtonPanel.Controls.Add(Me.HelpButton)
        Me.ButtonPanel.Controls.Add(Me.SearchLabel)
        Me.ButtonPanel.Controls.Add(Me.SearchTextBox)
        Me.ButtonPanel.Location = New System.Drawing.Point(3, 122)
        Me.ButtonPanel.Name = "PnlSharesFolderPath"
        Me.ButtonPanel.Size = New System.Drawing.Size(619, 330)
        Me.ButtonPanel.TabIndex = 109
        '
        'FilterGroupBox
        '
        Me.FilterGroupBox.Location = New System.Drawing.Point(0, 60)
        Me.FilterGroupBox.Name = "GroupBox3"
        Me.FilterGroupBox.Size = New System.Drawing.Size(613, 2)
        Me.FilterGroupBox.TabIndex = 105
        Me.FilterGroupBox.TabStop = False
        Me.FilterGroupBox.Text = "GroupBox3"
        '
        'ErrorLabel
        '
        Me.ErrorLabel.BackColor = System.Drawing.Color.Transparent
        Me.ErrorLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ErrorLabel.Location = New System.Drawing.Point(3, 9)
        Me.ErrorLabel.Name = "lblManualShares"
        Me.ErrorLabel.Size = New System.Drawing.Size(609, 48)
        Me.ErrorLabel.TabIndex = 0
        Me.ErrorLabel.Text = resources.GetString("lblManualShares.Text")
        '
        'ShareGrid
        '
        Me.ShareGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ShareGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ShareGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ShareGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.ShareGrid.Location = New System.Drawing.Point(6, 124)
        Me.ShareGrid.Name = "grdShares"
        Me.ShareGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ShareGrid.Size = New System.Drawing.Size(606, 196)
        Me.ShareGrid.TabIndex = 99
        '
        'GridLabel
        '
        Me.GridLabel.AutoSize = True
        Me.GridLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridLabel.Location = New System.Drawing.Point(148, 102)
        Me.GridLabel.Name = "lblExample"
        Me.GridLabel.Size = New System.Drawing.Size(141, 14)
        Me.GridLabel.TabIndex = 95
        Me.GridLabel.Text = "e.g., \\fileserver.example\Test folder"
        '
        'HelpButton
        '
        Me.HelpButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.HelpButton.Location = New System.Drawing.Point(519, 69)
        Me.HelpButton.Name = "cmdAdd"
        Me.HelpButton.Size = New System.Drawing.Size(59, 23)
        Me.HelpButton.TabIndex = 97
        Me.HelpButton.Text = "&Add"
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'SearchLabel
        '
        Me.SearchLabel.AutoSize = True
        Me.SearchLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchLabel.Location = New System.Drawing.Point(6, 75)
        Me.SearchLabel.Name = "lblEnterShare"
        Me.SearchLabel.Size = New System.Drawing.Size(145, 14)
        Me.SearchLabel.TabIndex = 96
        Me.SearchLabel.Text = "Enter Share/folder path: "
        '
        'SearchTextBox
        '
        Me.SearchTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.SearchTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.SearchTextBox.Location = New System.Drawing.Point(151, 71)
        Me.SearchTextBox.Name = "textFolderPath"
        Me.SearchTextBox.Size = New System.Drawing.Size(360, 21)
        Me.SearchTextBox.TabIndex = 94
        '
        'SearchPanel
        '
        Me.SearchPanel.Controls.Add(Me.ActionsGroupBox)
        Me.SearchPanel.Controls.Add(Me.CountLabel)
        Me.SearchPanel.Controls.Add(Me.FavoritesTree)
        Me.SearchPanel.Location = New System.Drawing.Point(3, 122)
        Me.SearchPanel.Name = "PnlScanProfiles"
        Me.SearchPanel.Size = New System.Drawing.Size(613, 315)
        Me.SearchPanel.TabIndex = 110
        '
        'ActionsGroupBox
        '
        Me.ActionsGroupBox.Location = New System.Drawing.Point(3, 74)
        Me.ActionsGroupBox.Name = "GroupBox5"
        Me.ActionsGroupBox.Size = New System.Drawing.Size(613, 2)
        Me.ActionsGroupBox.TabIndex = 107
        Me.ActionsGroupBox.TabStop = False
        Me.ActionsGroupBox.Text = "GroupBox5"
        '
        'CountLabel
        '
        Me.CountLabel.BackColor = System.Drawing.Color.Transparent
        Me.CountLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountLabel.Location = New System.Drawing.Point(3, 6)
        Me.CountLabel.Name = "lblScanProfiles"
        Me.CountLabel.Size = New System.Drawing.Size(605, 67)
        Me.CountLabel.TabIndex = 32
        Me.CountLabel.Text = resources.GetString("lblScanProfiles.Text")
        '
        'FavoritesTree
        '
        Me.FavoritesTree.Indent = 19
        Me.FavoritesTree.ItemHeight = 25
        Me.FavoritesTree.Location = New System.Drawing.Point(5, 78)
        Me.FavoritesTree.Name = "tvwScanProfiles"
        Me.FavoritesTree.Size = New System.Drawing.Size(603, 228)
        Me.FavoritesTree.TabIndex = 31
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.tbrTools)
        Me.FooterPanel.Controls.Add(Me.ScanButton)
        Me.FooterPanel.Controls.Add(Me.AdvancedGroupBox)
        Me.FooterPanel.Controls.Add(Me.TotalLabel)
        Me.FooterPanel.Controls.Add(Me.SaveButton)
        Me.FooterPanel.Controls.Add(Me.ResetButton)
        Me.FooterPanel.Controls.Add(Me.DetailsButton)
        Me.FooterPanel.Controls.Add(Me.ExportButton)
        Me.FooterPanel.Controls.Add(Me.LocalOnlyRadio)
        Me.FooterPanel.Controls.Add(Me.RemoteOnlyRadio)
        Me.FooterPanel.Controls.Add(Me.RecursiveCheck)
        Me.FooterPanel.Controls.Add(Me.ShowSystemCheck)
        Me.FooterPanel.Controls.Add(Me.ReadOnlyCheck)
        Me.FooterPanel.Controls.Add(Me.PermissionTree)
        Me.FooterPanel.Location = New System.Drawing.Point(3, 122)
        Me.FooterPanel.Name = "PnlSelectSharesfromDomain"
        Me.FooterPanel.Size = New System.Drawing.Size(619, 330)
        Me.FooterPanel.TabIndex = 113
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportToolButton})
        Me.tbrTools.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tbrTools.Location = New System.Drawing.Point(4, 109)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 167
        '
        'ReportToolButton
        '
        Me.ReportToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.ReportToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ReportToolButton.Name = "cmdRefresh"
        Me.ReportToolButton.Size = New System.Drawing.Size(50, 19)
        Me.ReportToolButton.Tag = "Refresh"
        Me.ReportToolButton.Text = "&Refresh"
        '
        'ScanButton
        '
        Me.ScanButton.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ScanButton.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.ScanButton.FlatAppearance.BorderSize = 0
        Me.ScanButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.ScanButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.ScanButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ScanButton.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.ScanButton.Image = CType(resources.GetObject("cmdRefresh1.Image"), System.Drawing.Image)
        Me.ScanButton.Location = New System.Drawing.Point(555, 82)
        Me.ScanButton.Name = "cmdRefresh1"
        Me.ScanButton.Size = New System.Drawing.Size(23, 23)
        Me.ScanButton.TabIndex = 107
        Me.ScanButton.UseVisualStyleBackColor = False
        Me.ScanButton.Visible = False
        '
        'AdvancedGroupBox
        '
        Me.AdvancedGroupBox.Location = New System.Drawing.Point(0, 62)
        Me.AdvancedGroupBox.Name = "GroupBox6"
        Me.AdvancedGroupBox.Size = New System.Drawing.Size(613, 2)
        Me.AdvancedGroupBox.TabIndex = 106
        Me.AdvancedGroupBox.TabStop = False
        Me.AdvancedGroupBox.Text = "GroupBox6"
        '
        'TotalLabel
        '
        Me.TotalLabel.BackColor = System.Drawing.Color.Transparent
        Me.TotalLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalLabel.Location = New System.Drawing.Point(3, 6)
        Me.TotalLabel.Name = "lblDomain"
        Me.TotalLabel.Size = New System.Drawing.Size(613, 51)
        Me.TotalLabel.TabIndex = 103
        Me.TotalLabel.Text = resources.GetString("lblDomain.Text")
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(585, 79)
        Me.SaveButton.Name = "btnRefreshDomain"
        Me.SaveButton.Size = New System.Drawing.Size(25, 25)
        Me.SaveButton.TabIndex = 102
        Me.SaveButton.UseVisualStyleBackColor = True
        Me.SaveButton.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResetButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ResetButton.Location = New System.Drawing.Point(445, 68)
        Me.ResetButton.Name = "btnAddDomain"
        Me.ResetButton.Size = New System.Drawing.Size(88, 23)
        Me.ResetButton.TabIndex = 38
        Me.ResetButton.Text = "Add Do&mains"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'DetailsButton
        '
        Me.DetailsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DetailsButton.ForeColor = System.Drawing.SystemColors.Control
        Me.DetailsButton.Image = CType(resources.GetObject("btnInfoAd.Image"), System.Drawing.Image)
        Me.DetailsButton.Location = New System.Drawing.Point(415, 66)
        Me.DetailsButton.Name = "btnInfoAd"
        Me.DetailsButton.Size = New System.Drawing.Size(19, 23)
        Me.DetailsButton.TabIndex = 37
        Me.DetailsButton.UseVisualStyleBackColor = True
        '
        'ExportButton
        '
        Me.ExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExportButton.ForeColor = System.Drawing.SystemColors.Control
        Me.ExportButton.Image = CType(resources.GetObject("btnInfoCB.Image"), System.Drawing.Image)
        Me.ExportButton.Location = New System.Drawing.Point(206, 66)
        Me.ExportButton.Name = "btnInfoCB"
        Me.ExportButton.Size = New System.Drawing.Size(19, 23)
        Me.ExportButton.TabIndex = 36
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'LocalOnlyRadio
        '
        Me.LocalOnlyRadio.AutoSize = True
        Me.LocalOnlyRadio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LocalOnlyRadio.Location = New System.Drawing.Point(231, 70)
        Me.LocalOnlyRadio.Name = "rdoAD"
        Me.LocalOnlyRadio.Size = New System.Drawing.Size(184, 18)
        Me.LocalOnlyRadio.TabIndex = 35
        Me.LocalOnlyRadio.Text = "Use &Active Directory Services"
        Me.LocalOnlyRadio.UseVisualStyleBackColor = True
        '
        'RemoteOnlyRadio
        '
        Me.RemoteOnlyRadio.AutoSize = True
        Me.RemoteOnlyRadio.Checked = True
        Me.RemoteOnlyRadio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoteOnlyRadio.Location = New System.Drawing.Point(12, 70)
        Me.RemoteOnlyRadio.Name = "rdonet"
        Me.RemoteOnlyRadio.Size = New System.Drawing.Size(194, 18)
        Me.RemoteOnlyRadio.TabIndex = 34
        Me.RemoteOnlyRadio.TabStop = True
        Me.RemoteOnlyRadio.Text = "Use Computer &Browser Service"
        Me.RemoteOnlyRadio.UseVisualStyleBackColor = True
        '
        'RecursiveCheck
        '
        Me.RecursiveCheck.AutoSize = True
        Me.RecursiveCheck.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RecursiveCheck.Location = New System.Drawing.Point(423, 96)
        Me.RecursiveCheck.Name = "chkWorkstations"
        Me.RecursiveCheck.Size = New System.Drawing.Size(97, 18)
        Me.RecursiveCheck.TabIndex = 33
        Me.RecursiveCheck.Text = "&Workstations"
        Me.RecursiveCheck.UseVisualStyleBackColor = True
        '
        'ShowSystemCheck
        '
        Me.ShowSystemCheck.AutoSize = True
        Me.ShowSystemCheck.Checked = True
        Me.ShowSystemCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowSystemCheck.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowSystemCheck.Location = New System.Drawing.Point(349, 96)
        Me.ShowSystemCheck.Name = "chkservers"
        Me.ShowSystemCheck.Size = New System.Drawing.Size(66, 18)
        Me.ShowSystemCheck.TabIndex = 32
        Me.ShowSystemCheck.Text = "&Servers"
        Me.ShowSystemCheck.UseVisualStyleBackColor = True
        '
        'ReadOnlyCheck
        '
        Me.ReadOnlyCheck.AutoSize = True
        Me.ReadOnlyCheck.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadOnlyCheck.Location = New System.Drawing.Point(219, 96)
        Me.ReadOnlyCheck.Name = "chkDC"
        Me.ReadOnlyCheck.Size = New System.Drawing.Size(127, 18)
        Me.ReadOnlyCheck.TabIndex = 31
        Me.ReadOnlyCheck.Text = "&Domain Controllers"
        Me.ReadOnlyCheck.UseVisualStyleBackColor = True
        '
        'PermissionTree
        '
        Me.PermissionTree.ItemHeight = 19
        Me.PermissionTree.Location = New System.Drawing.Point(7, 132)
        Me.PermissionTree.Name = "tvwsharesDomain"
        Me.PermissionTree.Size = New System.Drawing.Size(603, 194)
        Me.PermissionTree.TabIndex = 30
        '
        'ActionPanel
        '
        Me.ActionPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ActionPanel.Controls.Add(Me.StartButton)
        Me.ActionPanel.Controls.Add(Me.BackButton)
        Me.ActionPanel.Controls.Add(Me.NextButton)
        Me.ActionPanel.Controls.Add(Me.ApplyButton)
        Me.ActionPanel.Location = New System.Drawing.Point(2, 68)
        Me.ActionPanel.Name = "pnlAuditor"
        Me.ActionPanel.Size = New System.Drawing.Size(620, 51)
        Me.ActionPanel.TabIndex = 114
        '
        'StartButton
        '
        Me.StartButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.StartButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.StartButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.StartButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartButton.Location = New System.Drawing.Point(471, 3)
        Me.StartButton.Name = "btnScanProfileShares"
        Me.StartButton.Size = New System.Drawing.Size(109, 44)
        Me.StartButton.TabIndex = 3
        Me.StartButton.Text = "Scan &Profiles"
        Me.StartButton.UseVisualStyleBackColor = False
        '
        'BackButton
        '
        Me.BackButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BackButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.BackButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BackButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackButton.Location = New System.Drawing.Point(265, 3)
        Me.BackButton.Name = "btnNetworkShares"
        Me.BackButton.Size = New System.Drawing.Size(195, 44)
        Me.BackButton.TabIndex = 2
        Me.BackButton.Text = "Brows&e Network domains to select Servers and Shares"
        Me.BackButton.UseVisualStyleBackColor = False
        '
        'NextButton
        '
        Me.NextButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.NextButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.NextButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NextButton.Location = New System.Drawing.Point(5, 3)
        Me.NextButton.Name = "btnManualShares"
        Me.NextButton.Size = New System.Drawing.Size(120, 44)
        Me.NextButton.TabIndex = 0
        Me.NextButton.Text = "&Manually enter Share/ folder path"
        Me.NextButton.UseVisualStyleBackColor = False
        '
        'ApplyButton
        '
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ApplyButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ApplyButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplyButton.Location = New System.Drawing.Point(135, 3)
        Me.ApplyButton.Name = "btnSelectShares"
        Me.ApplyButton.Size = New System.Drawing.Size(120, 44)
        Me.ApplyButton.TabIndex = 1
        Me.ApplyButton.Text = "Se&lect shares from server"
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'ProgressPanel
        '
        Me.ProgressPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ProgressPanel.Controls.Add(Me.RetryButton)
        Me.ProgressPanel.Controls.Add(Me.PauseButton)
        Me.ProgressPanel.Controls.Add(Me.StopButton)
        Me.ProgressPanel.Location = New System.Drawing.Point(2, 68)
        Me.ProgressPanel.Name = "pnlManager"
        Me.ProgressPanel.Size = New System.Drawing.Size(620, 51)
        Me.ProgressPanel.TabIndex = 4
        Me.ProgressPanel.Visible = False
        '
        'RetryButton
        '
        Me.RetryButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.RetryButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.RetryButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RetryButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RetryButton.Location = New System.Drawing.Point(325, 3)
        Me.RetryButton.Name = "cmdScanProfiles"
        Me.RetryButton.Size = New System.Drawing.Size(110, 44)
        Me.RetryButton.TabIndex = 4
        Me.RetryButton.Text = "Scan &Profiles"
        Me.RetryButton.UseVisualStyleBackColor = False
        '
        'PauseButton
        '
        Me.PauseButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.PauseButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.PauseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PauseButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PauseButton.Location = New System.Drawing.Point(135, 3)
        Me.PauseButton.Name = "cmdNetworkShares"
        Me.PauseButton.Size = New System.Drawing.Size(178, 44)
        Me.PauseButton.TabIndex = 3
        Me.PauseButton.Text = "Brows&e Network domains to select Servers and Shares"
        Me.PauseButton.UseVisualStyleBackColor = False
        '
        'StopButton
        '
        Me.StopButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.StopButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.StopButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.StopButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StopButton.Location = New System.Drawing.Point(5, 3)
        Me.StopButton.Name = "cmdManualShares"
        Me.StopButton.Size = New System.Drawing.Size(120, 44)
        Me.StopButton.TabIndex = 2
        Me.StopButton.Text = "&Manually enter Share/ folder path"
        Me.StopButton.UseVisualStyleBackColor = False
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.White
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(2, 0)
        Me.TitleLabel.Name = "lblTopDescription"
        Me.TitleLabel.Size = New System.Drawing.Size(617, 57)
        Me.TitleLabel.TabIndex = 116
        Me.TitleLabel.Text = resources.GetString("lblTopDescription.Text")
        '
        'ToolIconList
        '
        Me.ToolIconList.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.ToolIconList.Images.SetKeyName(0, "Refresh")
        '
        'frmShareSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 484)
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.ProgressPanel)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.ActionPanel)
        Me.Controls.Add(Me.ShareListPanel)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.ConfirmButton)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.SharesGroupBox)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Shares and Folders"
        Me.ShareListPanel.ResumeLayout(False)
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.DomainPanel.ResumeLayout(False)
        Me.DomainPanel.PerformLayout()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ButtonPanel.PerformLayout()
        CType(Me.ShareGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SearchPanel.ResumeLayout(False)
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.ActionPanel.ResumeLayout(False)
        Me.ProgressPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
