Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModifyPermissions))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.OuterSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.LeftPanel = New System.Windows.Forms.Panel()
        Me.FolderTree = New System.Windows.Forms.TreeView()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.ToolbarButtonTwo = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolbarButtonThree = New System.Windows.Forms.ToolStripButton()
        Me.EighthActionButton = New System.Windows.Forms.Button()
        Me.FifthActionButton = New System.Windows.Forms.Button()
        Me.ActionPanel = New System.Windows.Forms.Panel()
        Me.SeventhActionButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ThirdLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.InnerSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.InfoPanel = New System.Windows.Forms.Panel()
        Me.DetailSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.UsersGrid = New System.Windows.Forms.DataGridView()
        Me.TextColumnSix = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColumnSeven = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ListPanel = New System.Windows.Forms.Panel()
        Me.TwelfthActionButton = New System.Windows.Forms.Button()
        Me.EleventhActionButton = New System.Windows.Forms.Button()
        Me.ListLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SixthActionButton = New System.Windows.Forms.Button()
        Me.FilterLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.UsersPanel = New System.Windows.Forms.Panel()
        Me.SplitContainer7 = New System.Windows.Forms.SplitContainer()
        Me.GroupsGrid = New System.Windows.Forms.DataGridView()
        Me.TextColumnEight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColumnNine = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.InheritanceTypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IndexColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SidColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupsPanel = New System.Windows.Forms.Panel()
        Me.GroupsLabel = New System.Windows.Forms.Label()
        Me.FilterPanel = New System.Windows.Forms.Panel()
        Me.RightsLabel = New System.Windows.Forms.Label()
        Me.ThirteenthActionButton = New System.Windows.Forms.Button()
        Me.NinthActionButton = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TenthActionButton = New System.Windows.Forms.Button()
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox()
        Me.FooterLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ShapeHost = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.SeparatorLine = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.DetailPanel = New System.Windows.Forms.Panel()
        Me.DetailLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.DetailLabel = New System.Windows.Forms.Label()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.GridSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.DomainsGrid = New System.Windows.Forms.DataGridView()
        Me.DomainColumnOne = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImageColumnSeven = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImageColumnEight = New System.Windows.Forms.DataGridViewImageColumn()
        Me.TextColumnFour = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColumnFive = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.SecondLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.cmboxRightsOption = New System.Windows.Forms.ComboBox()
        Me.FirstActionButton = New System.Windows.Forms.Button()
        Me.SecondActionButton = New System.Windows.Forms.Button()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.TreeSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.PermissionsGrid = New System.Windows.Forms.DataGridView()
        Me.TextColumnOne = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImageColumnFive = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImageColumnSix = New System.Windows.Forms.DataGridViewImageColumn()
        Me.TextColumnTwo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextColumnThree = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolPanel = New System.Windows.Forms.Panel()
        Me.FourthActionButton = New System.Windows.Forms.Button()
        Me.ThirdActionButton = New System.Windows.Forms.Button()
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.AddDomains = New System.Windows.Forms.ToolStripButton()
        Me.Refresh = New System.Windows.Forms.ToolStripButton()
        Me.ImageColumnOne = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImageColumnTwo = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImageColumnThree = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImageColumnFour = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ActionToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ShowActionFrameButton = New System.Windows.Forms.ToolStripButton()
        Me.AddServerPanel = New System.Windows.Forms.Panel()
        Me.fraActionPane = New System.Windows.Forms.Panel()
        Me.fraStandardAction = New System.Windows.Forms.Panel()
        Me.FileServerTabs = New System.Windows.Forms.TabControl()
        Me.ManualServerTab = New System.Windows.Forms.TabPage()
        Me.ServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.AddServerButton = New System.Windows.Forms.Button()
        Me.ServerNameLabel = New System.Windows.Forms.Label()
        Me.UserNameComboBox = New System.Windows.Forms.ComboBox()
        Me.CurrentUserCheckBox = New System.Windows.Forms.CheckBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.BrowseTab = New System.Windows.Forms.TabPage()
        Me.ToolsTreeStrip = New System.Windows.Forms.ToolStrip()
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.DomainServerButton = New System.Windows.Forms.Button()
        Me.SharesTreeView = New System.Windows.Forms.TreeView()
        Me.AdWorkstationsCheckBox = New System.Windows.Forms.CheckBox()
        Me.AdServersCheckBox = New System.Windows.Forms.CheckBox()
        Me.AdDomainControllersCheckBox = New System.Windows.Forms.CheckBox()
        Me.AddDomainsButton = New System.Windows.Forms.Button()
        Me.AdButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AdOptionButton = New System.Windows.Forms.RadioButton()
        Me.NetBrowserOptionButton = New System.Windows.Forms.RadioButton()
        Me.HideOffPictureBox = New System.Windows.Forms.PictureBox()
        Me.fraActionTitle = New System.Windows.Forms.Panel()
        Me.ClosePictureBox = New System.Windows.Forms.PictureBox()
        Me.lblActionTitle = New System.Windows.Forms.Label()
        Me.HideOnPictureBox = New System.Windows.Forms.PictureBox()
        Me.MainPanel.SuspendLayout()
        CType(Me.OuterSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OuterSplitContainer.Panel1.SuspendLayout()
        Me.OuterSplitContainer.Panel2.SuspendLayout()
        Me.OuterSplitContainer.SuspendLayout()
        Me.LeftPanel.SuspendLayout()
        Me.ContextMenu.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
        CType(Me.InnerSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InnerSplitContainer.Panel1.SuspendLayout()
        Me.InnerSplitContainer.Panel2.SuspendLayout()
        Me.InnerSplitContainer.SuspendLayout()
        Me.InfoPanel.SuspendLayout()
        CType(Me.DetailSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DetailSplitContainer.Panel1.SuspendLayout()
        Me.DetailSplitContainer.Panel2.SuspendLayout()
        Me.DetailSplitContainer.SuspendLayout()
        CType(Me.UsersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListPanel.SuspendLayout()
        Me.UsersPanel.SuspendLayout()
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer7.Panel1.SuspendLayout()
        Me.SplitContainer7.Panel2.SuspendLayout()
        Me.SplitContainer7.SuspendLayout()
        CType(Me.GroupsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupsPanel.SuspendLayout()
        Me.FilterPanel.SuspendLayout()
        Me.DetailPanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        CType(Me.GridSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridSplitContainer.Panel1.SuspendLayout()
        Me.GridSplitContainer.Panel2.SuspendLayout()
        Me.GridSplitContainer.SuspendLayout()
        CType(Me.DomainsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.TreeSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TreeSplitContainer.Panel1.SuspendLayout()
        Me.TreeSplitContainer.Panel2.SuspendLayout()
        Me.TreeSplitContainer.SuspendLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolPanel.SuspendLayout()
        Me.ActionToolStrip.SuspendLayout()
        Me.AddServerPanel.SuspendLayout()
        Me.fraActionPane.SuspendLayout()
        Me.fraStandardAction.SuspendLayout()
        Me.FileServerTabs.SuspendLayout()
        Me.ManualServerTab.SuspendLayout()
        Me.BrowseTab.SuspendLayout()
        Me.ToolsTreeStrip.SuspendLayout()
        CType(Me.HideOffPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraActionTitle.SuspendLayout()
        CType(Me.ClosePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HideOnPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainPanel.Controls.Add(Me.OuterSplitContainer)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(324, 0)
        Me.MainPanel.Name = "pnlModifier"
        Me.MainPanel.Size = New System.Drawing.Size(688, 531)
        Me.MainPanel.TabIndex = 4
        '
        'OuterSplitContainer
        '
        Me.OuterSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplitContainer.Name = "SplitContainer1"
        '
        'OuterSplitContainer.Panel1
        '
        Me.OuterSplitContainer.Panel1.Controls.Add(Me.LeftPanel)
        '
        'OuterSplitContainer.Panel2
        '
        Me.OuterSplitContainer.Panel2.Controls.Add(Me.InnerSplitContainer)
        Me.OuterSplitContainer.Size = New System.Drawing.Size(686, 529)
        Me.OuterSplitContainer.SplitterDistance = 188
        Me.OuterSplitContainer.SplitterWidth = 1
        Me.OuterSplitContainer.TabIndex = 2
        '
        'LeftPanel
        '
        Me.LeftPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LeftPanel.Controls.Add(Me.FolderTree)
        Me.LeftPanel.Controls.Add(Me.tbrTools)
        Me.LeftPanel.Controls.Add(Me.EighthActionButton)
        Me.LeftPanel.Controls.Add(Me.FifthActionButton)
        Me.LeftPanel.Controls.Add(Me.ActionPanel)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.LeftPanel.Name = "PnlDirectory"
        Me.LeftPanel.Size = New System.Drawing.Size(188, 529)
        Me.LeftPanel.TabIndex = 3
        '
        'FolderTree
        '
        Me.FolderTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FolderTree.ContextMenuStrip = Me.ContextMenu
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.HideSelection = False
        Me.FolderTree.ImageIndex = 0
        Me.FolderTree.ImageList = Me.IconImageList
        Me.FolderTree.Indent = 20
        Me.FolderTree.ItemHeight = 22
        Me.FolderTree.Location = New System.Drawing.Point(0, 53)
        Me.FolderTree.Name = "tvwEnterprise"
        Me.FolderTree.SelectedImageIndex = 0
        Me.FolderTree.Size = New System.Drawing.Size(186, 474)
        Me.FolderTree.TabIndex = 3
        '
        'ContextMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh})
        Me.ContextMenu.Name = "mnuContectMenu"
        Me.ContextMenu.Size = New System.Drawing.Size(114, 26)
        '
        'MnuPopupRefresh
        '
        Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
        Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
        Me.MnuPopupRefresh.Size = New System.Drawing.Size(113, 22)
        Me.MnuPopupRefresh.Text = "&Refresh"
        '
        'IconImageList
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "CheckNew.png")
        Me.IconImageList.Images.SetKeyName(1, "Disable.png")
        Me.IconImageList.Images.SetKeyName(2, "uncheckNew.png")
        Me.IconImageList.Images.SetKeyName(3, "AddDomains")
        Me.IconImageList.Images.SetKeyName(4, "Refresh")
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarButtonTwo, Me.ToolbarSeparator, Me.ToolbarButtonThree})
        Me.tbrTools.Location = New System.Drawing.Point(0, 28)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(186, EvalRestrictionvalue)
        Me.tbrTools.TabIndex = 166
        '
        'ToolbarButtonTwo
        '
        Me.ToolbarButtonTwo.ForeColor = System.Drawing.Color.OrangeRed
        Me.ToolbarButtonTwo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolbarButtonTwo.Name = "cmdAddDomains"
        Me.ToolbarButtonTwo.Size = New System.Drawing.Size(83, 22)
        Me.ToolbarButtonTwo.Tag = "AddDomains"
        Me.ToolbarButtonTwo.Text = "Add Domains"
        Me.ToolbarButtonTwo.Visible = False
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolStripSeparator1"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, EvalRestrictionvalue)
        Me.ToolbarSeparator.Visible = False
        '
        'ToolbarButtonThree
        '
        Me.ToolbarButtonThree.ForeColor = System.Drawing.Color.OrangeRed
        Me.ToolbarButtonThree.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolbarButtonThree.Name = "cmdRefresh"
        Me.ToolbarButtonThree.Size = New System.Drawing.Size(50, 22)
        Me.ToolbarButtonThree.Tag = "Refresh"
        Me.ToolbarButtonThree.Text = "Refresh"
        '
        'EighthActionButton
        '
        Me.EighthActionButton.Image = CType(resources.GetObject("btnRefreshDomain.Image"), System.Drawing.Image)
        Me.EighthActionButton.Location = New System.Drawing.Point(169, 152)
        Me.EighthActionButton.Name = "btnRefreshDomain"
        Me.EighthActionButton.Size = New System.Drawing.Size(71, 24)
        Me.EighthActionButton.TabIndex = 166
        Me.EighthActionButton.Text = "Refresh"
        Me.EighthActionButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.EighthActionButton.UseVisualStyleBackColor = True
        '
        'FifthActionButton
        '
        Me.FifthActionButton.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.FifthActionButton.Location = New System.Drawing.Point(120, 88)
        Me.FifthActionButton.Name = "cmdAddDomain"
        Me.FifthActionButton.Size = New System.Drawing.Size(106, EvalRestrictionvalue)
        Me.FifthActionButton.TabIndex = 0
        Me.FifthActionButton.Text = "Add Domains"
        Me.FifthActionButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FifthActionButton.UseVisualStyleBackColor = True
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.SeventhActionButton)
        Me.ActionPanel.Controls.Add(Me.InfoLabel)
        Me.ActionPanel.Controls.Add(Me.ThirdLayoutPanel)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ActionPanel.Location = New System.Drawing.Point(0, 0)
        Me.ActionPanel.Name = "Panel2"
        Me.ActionPanel.Size = New System.Drawing.Size(186, 28)
        Me.ActionPanel.TabIndex = 0
        '
        'SeventhActionButton
        '
        Me.SeventhActionButton.Enabled = False
        Me.SeventhActionButton.Location = New System.Drawing.Point(120, 2)
        Me.SeventhActionButton.Name = "btnGrantcall"
        Me.SeventhActionButton.Size = New System.Drawing.Size(106, 23)
        Me.SeventhActionButton.TabIndex = 186
        Me.SeventhActionButton.Tag = "Permission Manager"
        Me.SeventhActionButton.Text = "&Grant Permissions"
        Me.SeventhActionButton.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(0, 0)
        Me.InfoLabel.Name = "Label9"
        Me.InfoLabel.Size = New System.Drawing.Size(186, 27)
        Me.InfoLabel.TabIndex = 3
        Me.InfoLabel.Text = "Share\Folder path :"
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ThirdLayoutPanel
        '
        Me.ThirdLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.ThirdLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ThirdLayoutPanel.ColumnCount = 1
        Me.ThirdLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ThirdLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ThirdLayoutPanel.Location = New System.Drawing.Point(0, 27)
        Me.ThirdLayoutPanel.Name = "TableLayoutPanel1"
        Me.ThirdLayoutPanel.RowCount = 1
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ThirdLayoutPanel.Size = New System.Drawing.Size(186, 1)
        Me.ThirdLayoutPanel.TabIndex = 165
        '
        'InnerSplitContainer
        '
        Me.InnerSplitContainer.BackColor = System.Drawing.SystemColors.Control
        Me.InnerSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.InnerSplitContainer.Name = "SplitContainer2"
        '
        'InnerSplitContainer.Panel1
        '
        Me.InnerSplitContainer.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.InnerSplitContainer.Panel1.Controls.Add(Me.InfoPanel)
        '
        'InnerSplitContainer.Panel2
        '
        Me.InnerSplitContainer.Panel2.Controls.Add(Me.ContentPanel)
        Me.InnerSplitContainer.Size = New System.Drawing.Size(497, 529)
        Me.InnerSplitContainer.SplitterDistance = 229
        Me.InnerSplitContainer.SplitterWidth = 1
        Me.InnerSplitContainer.TabIndex = 0
        '
        'InfoPanel
        '
        Me.InfoPanel.BackColor = System.Drawing.SystemColors.Control
        Me.InfoPanel.Controls.Add(Me.DetailSplitContainer)
        Me.InfoPanel.Controls.Add(Me.DetailPanel)
        Me.InfoPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoPanel.Location = New System.Drawing.Point(0, 0)
        Me.InfoPanel.Name = "PnlAllAccounts"
        Me.InfoPanel.Size = New System.Drawing.Size(229, 529)
        Me.InfoPanel.TabIndex = 6
        '
        'DetailSplitContainer
        '
        Me.DetailSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.DetailSplitContainer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailSplitContainer.Location = New System.Drawing.Point(0, 28)
        Me.DetailSplitContainer.Name = "SplitContainer6"
        Me.DetailSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'DetailSplitContainer.Panel1
        '
        Me.DetailSplitContainer.Panel1.AutoScroll = True
        Me.DetailSplitContainer.Panel1.Controls.Add(Me.UsersGrid)
        Me.DetailSplitContainer.Panel1.Controls.Add(Me.ListPanel)
        '
        'DetailSplitContainer.Panel2
        '
        Me.DetailSplitContainer.Panel2.AutoScroll = True
        Me.DetailSplitContainer.Panel2.Controls.Add(Me.UsersPanel)
        Me.DetailSplitContainer.Size = New System.Drawing.Size(229, 501)
        Me.DetailSplitContainer.SplitterDistance = 177
        Me.DetailSplitContainer.SplitterWidth = 1
        Me.DetailSplitContainer.TabIndex = 3
        '
        'UsersGrid
        '
        Me.UsersGrid.AllowUserToAddRows = False
        Me.UsersGrid.AllowUserToDeleteRows = False
        Me.UsersGrid.AllowUserToResizeRows = False
        Me.UsersGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.UsersGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.UsersGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UsersGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UsersGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.UsersGrid.ColumnHeadersHeight = 20
        Me.UsersGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.UsersGrid.ColumnHeadersVisible = False
        Me.UsersGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TextColumnSix, Me.TextColumnSeven})
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.UsersGrid.DefaultCellStyle = DataGridViewCellStyle8
        Me.UsersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsersGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.UsersGrid.EnableHeadersVisualStyles = False
        Me.UsersGrid.GridColor = System.Drawing.SystemColors.Control
        Me.UsersGrid.Location = New System.Drawing.Point(0, 0)
        Me.UsersGrid.MultiSelect = False
        Me.UsersGrid.Name = "grdBasicAccounts"
        Me.UsersGrid.ReadOnly = True
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UsersGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.UsersGrid.RowHeadersVisible = False
        Me.UsersGrid.RowHeadersWidth = 4
        Me.UsersGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UsersGrid.RowsDefaultCellStyle = DataGridViewCellStyle10
        Me.UsersGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.UsersGrid.ShowEditingIcon = False
        Me.UsersGrid.Size = New System.Drawing.Size(229, 146)
        Me.UsersGrid.TabIndex = 4
        '
        'TextColumnSix
        '
        Me.TextColumnSix.FillWeight = 326.2267!
        Me.TextColumnSix.HeaderText = "Basic"
        Me.TextColumnSix.Name = "Basic"
        Me.TextColumnSix.ReadOnly = True
        '
        'TextColumnSeven
        '
        Me.TextColumnSeven.HeaderText = "IndexValue"
        Me.TextColumnSeven.Name = "IndexValue"
        Me.TextColumnSeven.ReadOnly = True
        Me.TextColumnSeven.Visible = False
        '
        'ListPanel
        '
        Me.ListPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ListPanel.Controls.Add(Me.TwelfthActionButton)
        Me.ListPanel.Controls.Add(Me.EleventhActionButton)
        Me.ListPanel.Controls.Add(Me.ListLayoutPanel)
        Me.ListPanel.Controls.Add(Me.SixthActionButton)
        Me.ListPanel.Controls.Add(Me.FilterLayoutPanel)
        Me.ListPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ListPanel.Location = New System.Drawing.Point(0, 146)
        Me.ListPanel.Name = "pnlBasicAccoption"
        Me.ListPanel.Size = New System.Drawing.Size(229, 31)
        Me.ListPanel.TabIndex = 11
        '
        'TwelfthActionButton
        '
        Me.TwelfthActionButton.Enabled = False
        Me.TwelfthActionButton.Location = New System.Drawing.Point(83, 4)
        Me.TwelfthActionButton.Name = "btnReplace"
        Me.TwelfthActionButton.Size = New System.Drawing.Size(75, 23)
        Me.TwelfthActionButton.TabIndex = 188
        Me.TwelfthActionButton.Text = "R&eplace"
        Me.TwelfthActionButton.UseVisualStyleBackColor = True
        '
        'EleventhActionButton
        '
        Me.EleventhActionButton.Enabled = False
        Me.EleventhActionButton.Location = New System.Drawing.Point(19, 4)
        Me.EleventhActionButton.Name = "btnAddBasicAccount"
        Me.EleventhActionButton.Size = New System.Drawing.Size(56, 23)
        Me.EleventhActionButton.TabIndex = 187
        Me.EleventhActionButton.Tag = "Permission Manager"
        Me.EleventhActionButton.Text = "&Add"
        Me.EleventhActionButton.UseVisualStyleBackColor = True
        '
        'ListLayoutPanel
        '
        Me.ListLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.ListLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ListLayoutPanel.ColumnCount = 1
        Me.ListLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ListLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ListLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.ListLayoutPanel.Name = "TableLayoutPanel7"
        Me.ListLayoutPanel.RowCount = 2
        Me.ListLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ListLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ListLayoutPanel.Size = New System.Drawing.Size(229, 1)
        Me.ListLayoutPanel.TabIndex = 184
        Me.ListLayoutPanel.Visible = False
        '
        'SixthActionButton
        '
        Me.SixthActionButton.Enabled = False
        Me.SixthActionButton.Location = New System.Drawing.Point(164, 4)
        Me.SixthActionButton.Name = "btnRemoveAccount"
        Me.SixthActionButton.Size = New System.Drawing.Size(68, 23)
        Me.SixthActionButton.TabIndex = 182
        Me.SixthActionButton.Text = "&Remove"
        Me.SixthActionButton.UseVisualStyleBackColor = True
        '
        'FilterLayoutPanel
        '
        Me.FilterLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.FilterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FilterLayoutPanel.ColumnCount = 1
        Me.FilterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FilterLayoutPanel.Location = New System.Drawing.Point(0, 30)
        Me.FilterLayoutPanel.Name = "TableLayoutPanel8"
        Me.FilterLayoutPanel.RowCount = 2
        Me.FilterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FilterLayoutPanel.Size = New System.Drawing.Size(229, 1)
        Me.FilterLayoutPanel.TabIndex = 185
        '
        'UsersPanel
        '
        Me.UsersPanel.BackColor = System.Drawing.SystemColors.Control
        Me.UsersPanel.Controls.Add(Me.SplitContainer7)
        Me.UsersPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsersPanel.Location = New System.Drawing.Point(0, 0)
        Me.UsersPanel.Name = "PnlAdvancedAccounts"
        Me.UsersPanel.Size = New System.Drawing.Size(229, 323)
        Me.UsersPanel.TabIndex = 4
        '
        'SplitContainer7
        '
        Me.SplitContainer7.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer7.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer7.IsSplitterFixed = True
        Me.SplitContainer7.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer7.Name = "SplitContainer7"
        Me.SplitContainer7.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer7.Panel1
        '
        Me.SplitContainer7.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Panel1.Controls.Add(Me.GroupsGrid)
        Me.SplitContainer7.Panel1.Controls.Add(Me.GroupsPanel)
        '
        'SplitContainer7.Panel2
        '
        Me.SplitContainer7.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Panel2.Controls.Add(Me.FilterPanel)
        Me.SplitContainer7.Size = New System.Drawing.Size(229, 323)
        Me.SplitContainer7.SplitterDistance = 231
        Me.SplitContainer7.SplitterWidth = 1
        Me.SplitContainer7.TabIndex = 6
        '
        'GroupsGrid
        '
        Me.GroupsGrid.AllowUserToAddRows = False
        Me.GroupsGrid.AllowUserToDeleteRows = False
        Me.GroupsGrid.AllowUserToResizeRows = False
        Me.GroupsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GroupsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.GroupsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.GroupsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.GroupsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GroupsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.GroupsGrid.ColumnHeadersHeight = 24
        Me.GroupsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.GroupsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TextColumnEight, Me.TextColumnNine, Me.InheritanceTypeColumn, Me.IndexColumn, Me.SidColumn})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GroupsGrid.DefaultCellStyle = DataGridViewCellStyle12
        Me.GroupsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.GroupsGrid.GridColor = System.Drawing.SystemColors.Control
        Me.GroupsGrid.Location = New System.Drawing.Point(0, 19)
        Me.GroupsGrid.MultiSelect = False
        Me.GroupsGrid.Name = "grdAdvancedAccounts"
        Me.GroupsGrid.ReadOnly = True
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GroupsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.GroupsGrid.RowHeadersVisible = False
        Me.GroupsGrid.RowHeadersWidth = 4
        Me.GroupsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupsGrid.RowsDefaultCellStyle = DataGridViewCellStyle14
        Me.GroupsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GroupsGrid.Size = New System.Drawing.Size(229, 212)
        Me.GroupsGrid.TabIndex = 5
        '
        'TextColumnEight
        '
        Me.TextColumnEight.FillWeight = 175.1277!
        Me.TextColumnEight.HeaderText = "Account Name"
        Me.TextColumnEight.Name = "AccountColumn"
        Me.TextColumnEight.ReadOnly = True
        '
        'TextColumnNine
        '
        Me.TextColumnNine.FillWeight = 99.42023!
        Me.TextColumnNine.HeaderText = "ACE Type"
        Me.TextColumnNine.Name = "ACEType"
        Me.TextColumnNine.ReadOnly = True
        '
        'InheritanceTypeColumn
        '
        Me.InheritanceTypeColumn.FillWeight = 94.99518!
        Me.InheritanceTypeColumn.HeaderText = "Inherited"
        Me.InheritanceTypeColumn.Name = "InheritenceType"
        Me.InheritanceTypeColumn.ReadOnly = True
        '
        'IndexColumn
        '
        Me.IndexColumn.HeaderText = "IndexBasic"
        Me.IndexColumn.Name = "IndexBasic"
        Me.IndexColumn.ReadOnly = True
        Me.IndexColumn.Visible = False
        '
        'SidColumn
        '
        Me.SidColumn.HeaderText = "Sidval"
        Me.SidColumn.Name = "Sidvalue"
        Me.SidColumn.ReadOnly = True
        Me.SidColumn.Visible = False
        '
        'GroupsPanel
        '
        Me.GroupsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.GroupsPanel.Controls.Add(Me.GroupsLabel)
        Me.GroupsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupsPanel.Location = New System.Drawing.Point(0, 0)
        Me.GroupsPanel.Name = "pnlAdvancedAccountlbl"
        Me.GroupsPanel.Size = New System.Drawing.Size(229, 19)
        Me.GroupsPanel.TabIndex = 4
        '
        'GroupsLabel
        '
        Me.GroupsLabel.BackColor = System.Drawing.SystemColors.Control
        Me.GroupsLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupsLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupsLabel.Location = New System.Drawing.Point(0, 0)
        Me.GroupsLabel.Name = "Label2"
        Me.GroupsLabel.Size = New System.Drawing.Size(199, 19)
        Me.GroupsLabel.TabIndex = 3
        Me.GroupsLabel.Text = "Accounts:(Advanced Permissions)"
        Me.GroupsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FilterPanel
        '
        Me.FilterPanel.Controls.Add(Me.RightsLabel)
        Me.FilterPanel.Controls.Add(Me.ThirteenthActionButton)
        Me.FilterPanel.Controls.Add(Me.NinthActionButton)
        Me.FilterPanel.Controls.Add(Me.ButtonLayoutPanel)
        Me.FilterPanel.Controls.Add(Me.TenthActionButton)
        Me.FilterPanel.Controls.Add(Me.InheritCheckBox)
        Me.FilterPanel.Controls.Add(Me.FooterLayoutPanel)
        Me.FilterPanel.Controls.Add(Me.ShapeHost)
        Me.FilterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FilterPanel.Name = "Panel1"
        Me.FilterPanel.Size = New System.Drawing.Size(229, 91)
        Me.FilterPanel.TabIndex = 4
        '
        'RightsLabel
        '
        Me.RightsLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RightsLabel.AutoSize = True
        Me.RightsLabel.Enabled = False
        Me.RightsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightsLabel.Location = New System.Drawing.Point(5, 6)
        Me.RightsLabel.Name = "lblOwnerName"
        Me.RightsLabel.Size = New System.Drawing.Size(76, 13)
        Me.RightsLabel.TabIndex = 0
        Me.RightsLabel.Text = "Current owner:"
        '
        'ThirteenthActionButton
        '
        Me.ThirteenthActionButton.Enabled = False
        Me.ThirteenthActionButton.Location = New System.Drawing.Point(83, 62)
        Me.ThirteenthActionButton.Name = "btnReplaceAdvance"
        Me.ThirteenthActionButton.Size = New System.Drawing.Size(75, 23)
        Me.ThirteenthActionButton.TabIndex = 187
        Me.ThirteenthActionButton.Text = "Rep&lace"
        Me.ThirteenthActionButton.UseVisualStyleBackColor = True
        '
        'NinthActionButton
        '
        Me.NinthActionButton.Enabled = False
        Me.NinthActionButton.Location = New System.Drawing.Point(19, 62)
        Me.NinthActionButton.Name = "btnaddAdvanceAccount"
        Me.NinthActionButton.Size = New System.Drawing.Size(56, 23)
        Me.NinthActionButton.TabIndex = 186
        Me.NinthActionButton.Tag = "Permission Manager"
        Me.NinthActionButton.Text = "A&dd"
        Me.NinthActionButton.UseVisualStyleBackColor = True
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel5"
        Me.ButtonLayoutPanel.RowCount = 2
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(229, 1)
        Me.ButtonLayoutPanel.TabIndex = 184
        '
        'TenthActionButton
        '
        Me.TenthActionButton.Enabled = False
        Me.TenthActionButton.Location = New System.Drawing.Point(164, 62)
        Me.TenthActionButton.Name = "btnRemoveAdvanceAccount"
        Me.TenthActionButton.Size = New System.Drawing.Size(68, 23)
        Me.TenthActionButton.TabIndex = 182
        Me.TenthActionButton.Text = "Re&move"
        Me.TenthActionButton.UseVisualStyleBackColor = True
        '
        'InheritCheckBox
        '
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Enabled = False
        Me.InheritCheckBox.Location = New System.Drawing.Point(5, 31)
        Me.InheritCheckBox.Name = "chkAllowinheritance"
        Me.InheritCheckBox.Size = New System.Drawing.Size(229, 30)
        Me.InheritCheckBox.TabIndex = 183
        Me.InheritCheckBox.Text = "Allow Inherited permissions from the parent " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to propagate to this o" & _
            "bject."
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        '
        'FooterLayoutPanel
        '
        Me.FooterLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.FooterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterLayoutPanel.ColumnCount = 1
        Me.FooterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterLayoutPanel.Location = New System.Drawing.Point(0, 90)
        Me.FooterLayoutPanel.Name = "TableLayoutPanel6"
        Me.FooterLayoutPanel.RowCount = 2
        Me.FooterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FooterLayoutPanel.Size = New System.Drawing.Size(229, 1)
        Me.FooterLayoutPanel.TabIndex = 185
        '
        'ShapeHost
        '
        Me.ShapeHost.Location = New System.Drawing.Point(0, 0)
        Me.ShapeHost.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeHost.Name = "ShapeContainer1"
        Me.ShapeHost.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.SeparatorLine})
        Me.ShapeHost.Size = New System.Drawing.Size(229, 91)
        Me.ShapeHost.TabIndex = 188
        Me.ShapeHost.TabStop = False
        '
        'SeparatorLine
        '
        Me.SeparatorLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLine.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.SeparatorLine.Name = "LineShape1"
        Me.SeparatorLine.X1 = -3
        Me.SeparatorLine.X2 = 230
        Me.SeparatorLine.Y1 = EvalRestrictionvalue
        Me.SeparatorLine.Y2 = EvalRestrictionvalue
        '
        'DetailPanel
        '
        Me.DetailPanel.Controls.Add(Me.DetailLayoutPanel)
        Me.DetailPanel.Controls.Add(Me.DetailLabel)
        Me.DetailPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.DetailPanel.Name = "Panel3"
        Me.DetailPanel.Size = New System.Drawing.Size(229, 28)
        Me.DetailPanel.TabIndex = 7
        '
        'DetailLayoutPanel
        '
        Me.DetailLayoutPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DetailLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.DetailLayoutPanel.ColumnCount = 1
        Me.DetailLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DetailLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DetailLayoutPanel.Location = New System.Drawing.Point(0, 27)
        Me.DetailLayoutPanel.Name = "TableLayoutPanel2"
        Me.DetailLayoutPanel.RowCount = 1
        Me.DetailLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DetailLayoutPanel.Size = New System.Drawing.Size(229, 1)
        Me.DetailLayoutPanel.TabIndex = 165
        Me.DetailLayoutPanel.Visible = False
        '
        'DetailLabel
        '
        Me.DetailLabel.BackColor = System.Drawing.SystemColors.Control
        Me.DetailLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DetailLabel.Location = New System.Drawing.Point(0, 0)
        Me.DetailLabel.Name = "Label4"
        Me.DetailLabel.Size = New System.Drawing.Size(229, 28)
        Me.DetailLabel.TabIndex = 3
        Me.DetailLabel.Text = "Accounts:(Basic Permissions)"
        Me.DetailLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ContentPanel
        '
        Me.ContentPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContentPanel.Controls.Add(Me.GridPanel)
        Me.ContentPanel.Controls.Add(Me.HeaderPanel)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "PnlAllpermissions"
        Me.ContentPanel.Size = New System.Drawing.Size(267, 529)
        Me.ContentPanel.TabIndex = 134
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.GridSplitContainer)
        Me.GridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridPanel.Location = New System.Drawing.Point(0, 0)
        Me.GridPanel.Name = "PnlAdvancedPermission"
        Me.GridPanel.Size = New System.Drawing.Size(265, 527)
        Me.GridPanel.TabIndex = 133
        '
        'GridSplitContainer
        '
        Me.GridSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.GridSplitContainer.IsSplitterFixed = True
        Me.GridSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.GridSplitContainer.Name = "SplitContainer3"
        Me.GridSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'GridSplitContainer.Panel1
        '
        Me.GridSplitContainer.Panel1.Controls.Add(Me.DomainsGrid)
        '
        'GridSplitContainer.Panel2
        '
        Me.GridSplitContainer.Panel2.Controls.Add(Me.OptionsPanel)
        Me.GridSplitContainer.Size = New System.Drawing.Size(265, 527)
        Me.GridSplitContainer.SplitterDistance = 409
        Me.GridSplitContainer.TabIndex = 3
        '
        'DomainsGrid
        '
        Me.DomainsGrid.AllowUserToAddRows = False
        Me.DomainsGrid.AllowUserToDeleteRows = False
        Me.DomainsGrid.AllowUserToOrderColumns = True
        Me.DomainsGrid.AllowUserToResizeRows = False
        Me.DomainsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DomainsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DomainsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DomainsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DomainsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DomainsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DomainsGrid.ColumnHeadersHeight = 28
        Me.DomainsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DomainsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainColumnOne, Me.ImageColumnSeven, Me.ImageColumnEight, Me.TextColumnFour, Me.TextColumnFive})
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DomainsGrid.DefaultCellStyle = DataGridViewCellStyle16
        Me.DomainsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DomainsGrid.GridColor = System.Drawing.SystemColors.Control
        Me.DomainsGrid.Location = New System.Drawing.Point(0, 0)
        Me.DomainsGrid.Name = "grdAdvancedpermissions"
        Me.DomainsGrid.ReadOnly = True
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DomainsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.DomainsGrid.RowHeadersVisible = False
        Me.DomainsGrid.RowHeadersWidth = 4
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainsGrid.RowsDefaultCellStyle = DataGridViewCellStyle18
        Me.DomainsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DomainsGrid.Size = New System.Drawing.Size(265, 409)
        Me.DomainsGrid.TabIndex = 2
        '
        'DomainColumnOne
        '
        Me.DomainColumnOne.FillWeight = 152.2843!
        Me.DomainColumnOne.HeaderText = "Permissions"
        Me.DomainColumnOne.Name = "PermissionText"
        Me.DomainColumnOne.ReadOnly = True
        Me.DomainColumnOne.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ImageColumnSeven
        '
        Me.ImageColumnSeven.FillWeight = 45.98249!
        Me.ImageColumnSeven.HeaderText = "Allow"
        Me.ImageColumnSeven.Image = CType(resources.GetObject("Allow.Image"), System.Drawing.Image)
        Me.ImageColumnSeven.Name = "Allow"
        Me.ImageColumnSeven.ReadOnly = True
        Me.ImageColumnSeven.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'ImageColumnEight
        '
        Me.ImageColumnEight.FillWeight = 51.73324!
        Me.ImageColumnEight.HeaderText = "Deny"
        Me.ImageColumnEight.Image = CType(resources.GetObject("Deny.Image"), System.Drawing.Image)
        Me.ImageColumnEight.Name = "Deny"
        Me.ImageColumnEight.ReadOnly = True
        Me.ImageColumnEight.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'TextColumnFour
        '
        Me.TextColumnFour.HeaderText = "AllowTag"
        Me.TextColumnFour.Name = "AllowTag"
        Me.TextColumnFour.ReadOnly = True
        Me.TextColumnFour.Visible = False
        '
        'TextColumnFive
        '
        Me.TextColumnFive.HeaderText = "DenyTag"
        Me.TextColumnFive.Name = "DenyTag"
        Me.TextColumnFive.ReadOnly = True
        Me.TextColumnFive.Visible = False
        '
        'OptionsPanel
        '
        Me.OptionsPanel.AutoSize = True
        Me.OptionsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsPanel.Controls.Add(Me.SecondLayoutPanel)
        Me.OptionsPanel.Controls.Add(Me.cmboxRightsOption)
        Me.OptionsPanel.Controls.Add(Me.FirstActionButton)
        Me.OptionsPanel.Controls.Add(Me.SecondActionButton)
        Me.OptionsPanel.Controls.Add(Me.EnableCheckBox)
        Me.OptionsPanel.Controls.Add(Me.StatusLabel)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 0)
        Me.OptionsPanel.Name = "PnlExtraPermission"
        Me.OptionsPanel.Size = New System.Drawing.Size(265, 114)
        Me.OptionsPanel.TabIndex = 2
        '
        'SecondLayoutPanel
        '
        Me.SecondLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.SecondLayoutPanel.ColumnCount = 1
        Me.SecondLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SecondLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SecondLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.SecondLayoutPanel.Name = "TableLayoutPanel4"
        Me.SecondLayoutPanel.RowCount = 1
        Me.SecondLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SecondLayoutPanel.Size = New System.Drawing.Size(265, 1)
        Me.SecondLayoutPanel.TabIndex = 179
        '
        'cmboxRightsOption
        '
        Me.cmboxRightsOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboxRightsOption.FormattingEnabled = True
        Me.cmboxRightsOption.Items.AddRange(New Object() {"--Select Apply onto option--", "This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.cmboxRightsOption.Location = New System.Drawing.Point(69, 8)
        Me.cmboxRightsOption.Name = "cmboxRightsOption"
        Me.cmboxRightsOption.Size = New System.Drawing.Size(188, 21)
        Me.cmboxRightsOption.TabIndex = 133
        '
        'FirstActionButton
        '
        Me.FirstActionButton.Location = New System.Drawing.Point(151, 61)
        Me.FirstActionButton.Name = "btnCancel"
        Me.FirstActionButton.Size = New System.Drawing.Size(75, 23)
        Me.FirstActionButton.TabIndex = 178
        Me.FirstActionButton.Text = "&Cancel"
        Me.FirstActionButton.UseVisualStyleBackColor = True
        '
        'SecondActionButton
        '
        Me.SecondActionButton.Location = New System.Drawing.Point(62, 61)
        Me.SecondActionButton.Name = "btnUpdate"
        Me.SecondActionButton.Size = New System.Drawing.Size(75, 23)
        Me.SecondActionButton.TabIndex = 177
        Me.SecondActionButton.Text = "A&pply"
        Me.SecondActionButton.UseVisualStyleBackColor = True
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(16, 31)
        Me.EnableCheckBox.Name = "chkImmediateDir"
        Me.EnableCheckBox.Size = New System.Drawing.Size(225, 30)
        Me.EnableCheckBox.TabIndex = 135
        Me.EnableCheckBox.Text = "Apply these permissions to objects and/or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "containers within this " & _
            "container only."
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(4, 11)
        Me.StatusLabel.Name = "lblApplyonto"
        Me.StatusLabel.Size = New System.Drawing.Size(60, 13)
        Me.StatusLabel.TabIndex = 134
        Me.StatusLabel.Text = "Apply onto:"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.TreeSplitContainer)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "PnlBasicpermissions"
        Me.HeaderPanel.Size = New System.Drawing.Size(265, 527)
        Me.HeaderPanel.TabIndex = 2
        Me.HeaderPanel.Visible = False
        '
        'TreeSplitContainer
        '
        Me.TreeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TreeSplitContainer.IsSplitterFixed = True
        Me.TreeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.TreeSplitContainer.Name = "SplitContainer8"
        Me.TreeSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'TreeSplitContainer.Panel1
        '
        Me.TreeSplitContainer.Panel1.Controls.Add(Me.PermissionsGrid)
        '
        'TreeSplitContainer.Panel2
        '
        Me.TreeSplitContainer.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.TreeSplitContainer.Panel2.Controls.Add(Me.MainLayoutPanel)
        Me.TreeSplitContainer.Panel2.Controls.Add(Me.ToolPanel)
        Me.TreeSplitContainer.Size = New System.Drawing.Size(265, 527)
        Me.TreeSplitContainer.SplitterDistance = 162
        Me.TreeSplitContainer.SplitterWidth = 1
        Me.TreeSplitContainer.TabIndex = 2
        '
        'PermissionsGrid
        '
        Me.PermissionsGrid.AllowUserToAddRows = False
        Me.PermissionsGrid.AllowUserToOrderColumns = True
        Me.PermissionsGrid.AllowUserToResizeColumns = False
        Me.PermissionsGrid.AllowUserToResizeRows = False
        Me.PermissionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PermissionsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.PermissionsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PermissionsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.PermissionsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PermissionsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle19
        Me.PermissionsGrid.ColumnHeadersHeight = 28
        Me.PermissionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.PermissionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TextColumnOne, Me.ImageColumnFive, Me.ImageColumnSix, Me.TextColumnTwo, Me.TextColumnThree})
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle20.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle20.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PermissionsGrid.DefaultCellStyle = DataGridViewCellStyle20
        Me.PermissionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionsGrid.Location = New System.Drawing.Point(0, 0)
        Me.PermissionsGrid.Name = "grdBasicpermission"
        Me.PermissionsGrid.ReadOnly = True
        Me.PermissionsGrid.RowHeadersVisible = False
        Me.PermissionsGrid.RowHeadersWidth = 4
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionsGrid.RowsDefaultCellStyle = DataGridViewCellStyle21
        Me.PermissionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.PermissionsGrid.Size = New System.Drawing.Size(265, 162)
        Me.PermissionsGrid.TabIndex = 2
        '
        'TextColumnOne
        '
        Me.TextColumnOne.FillWeight = 151.1001!
        Me.TextColumnOne.HeaderText = "Permissions"
        Me.TextColumnOne.Name = "Basicpermissiontext"
        Me.TextColumnOne.ReadOnly = True
        Me.TextColumnOne.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TextColumnOne.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ImageColumnFive
        '
        Me.ImageColumnFive.FillWeight = 54.48361!
        Me.ImageColumnFive.HeaderText = "Allow"
        Me.ImageColumnFive.Image = CType(resources.GetObject("BasicAllow.Image"), System.Drawing.Image)
        Me.ImageColumnFive.Name = "BasicAllow"
        Me.ImageColumnFive.ReadOnly = True
        Me.ImageColumnFive.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'ImageColumnSix
        '
        Me.ImageColumnSix.FillWeight = 44.41624!
        Me.ImageColumnSix.HeaderText = "Deny"
        Me.ImageColumnSix.Image = CType(resources.GetObject("BasicDeny.Image"), System.Drawing.Image)
        Me.ImageColumnSix.Name = "BasicDeny"
        Me.ImageColumnSix.ReadOnly = True
        Me.ImageColumnSix.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'TextColumnTwo
        '
        Me.TextColumnTwo.HeaderText = "BasicAllowTag"
        Me.TextColumnTwo.Name = "BasicAllowTag"
        Me.TextColumnTwo.ReadOnly = True
        Me.TextColumnTwo.Visible = False
        '
        'TextColumnThree
        '
        Me.TextColumnThree.HeaderText = "BasicDenyTag"
        Me.TextColumnThree.Name = "BasicDenyTag"
        Me.TextColumnThree.ReadOnly = True
        Me.TextColumnThree.Visible = False
        '
        'MainLayoutPanel
        '
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 1
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainLayoutPanel.Name = "TableLayoutPanel3"
        Me.MainLayoutPanel.RowCount = 1
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(265, 1)
        Me.MainLayoutPanel.TabIndex = 166
        '
        'ToolPanel
        '
        Me.ToolPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ToolPanel.Controls.Add(Me.FourthActionButton)
        Me.ToolPanel.Controls.Add(Me.ThirdActionButton)
        Me.ToolPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolPanel.Location = New System.Drawing.Point(0, 0)
        Me.ToolPanel.Name = "PnlBasiccontrol"
        Me.ToolPanel.Size = New System.Drawing.Size(265, 364)
        Me.ToolPanel.TabIndex = 2
        '
        'FourthActionButton
        '
        Me.FourthActionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FourthActionButton.Location = New System.Drawing.Point(83, 11)
        Me.FourthActionButton.Name = "btnUpdateBasic"
        Me.FourthActionButton.Size = New System.Drawing.Size(75, 23)
        Me.FourthActionButton.TabIndex = 0
        Me.FourthActionButton.Text = "A&pply"
        Me.FourthActionButton.UseVisualStyleBackColor = True
        '
        'ThirdActionButton
        '
        Me.ThirdActionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ThirdActionButton.Location = New System.Drawing.Point(193, 11)
        Me.ThirdActionButton.Name = "btnBasicCancel"
        Me.ThirdActionButton.Size = New System.Drawing.Size(75, 23)
        Me.ThirdActionButton.TabIndex = 1
        Me.ThirdActionButton.Text = "&Cancel"
        Me.ThirdActionButton.UseVisualStyleBackColor = True
        '
        'AddDomains
        '
        Me.AddDomains.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AddDomains.ForeColor = System.Drawing.Color.Red
        Me.AddDomains.Name = "AddDomains"
        Me.AddDomains.Size = New System.Drawing.Size(83, 22)
        Me.AddDomains.Tag = ""
        Me.AddDomains.Text = "Add Domains"
        Me.AddDomains.Visible = False
        '
        'Refresh
        '
        Me.Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Refresh.ForeColor = System.Drawing.Color.Red
        Me.Refresh.Name = "Refresh"
        Me.Refresh.Size = New System.Drawing.Size(50, 22)
        Me.Refresh.Tag = "filter"
        Me.Refresh.Text = "Refresh"
        Me.Refresh.Visible = False
        '
        'ImageColumnOne
        '
        Me.ImageColumnOne.FillWeight = 75.0!
        Me.ImageColumnOne.HeaderText = "Allow"
        Me.ImageColumnOne.Image = CType(resources.GetObject("DataGridViewImageColumn1.Image"), System.Drawing.Image)
        Me.ImageColumnOne.Name = "DataGridViewImageColumn1"
        Me.ImageColumnOne.ReadOnly = True
        Me.ImageColumnOne.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ImageColumnOne.Width = 95
        '
        'ImageColumnTwo
        '
        Me.ImageColumnTwo.FillWeight = 75.0!
        Me.ImageColumnTwo.HeaderText = "Deny"
        Me.ImageColumnTwo.Image = CType(resources.GetObject("DataGridViewImageColumn2.Image"), System.Drawing.Image)
        Me.ImageColumnTwo.Name = "DataGridViewImageColumn2"
        Me.ImageColumnTwo.ReadOnly = True
        Me.ImageColumnTwo.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ImageColumnTwo.Width = 95
        '
        'ImageColumnThree
        '
        Me.ImageColumnThree.FillWeight = 75.0!
        Me.ImageColumnThree.HeaderText = "Allow"
        Me.ImageColumnThree.Image = CType(resources.GetObject("DataGridViewImageColumn3.Image"), System.Drawing.Image)
        Me.ImageColumnThree.Name = "DataGridViewImageColumn3"
        Me.ImageColumnThree.ReadOnly = True
        Me.ImageColumnThree.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ImageColumnThree.Width = 95
        '
        'ImageColumnFour
        '
        Me.ImageColumnFour.FillWeight = 75.0!
        Me.ImageColumnFour.HeaderText = "Deny"
        Me.ImageColumnFour.Image = CType(resources.GetObject("DataGridViewImageColumn4.Image"), System.Drawing.Image)
        Me.ImageColumnFour.Name = "DataGridViewImageColumn4"
        Me.ImageColumnFour.ReadOnly = True
        Me.ImageColumnFour.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ImageColumnFour.Width = 95
        '
        'ActionToolStrip
        '
        Me.ActionToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.ActionToolStrip.Dock = System.Windows.Forms.DockStyle.Left
        Me.ActionToolStrip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActionToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ActionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowActionFrameButton})
        Me.ActionToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ActionToolStrip.Name = "tbAction"
        Me.ActionToolStrip.Size = New System.Drawing.Size(24, 531)
        Me.ActionToolStrip.TabIndex = 20
        Me.ActionToolStrip.Text = "ToolStrip1"
        Me.ActionToolStrip.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
        '
        'ShowActionFrameButton
        '
        Me.ShowActionFrameButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowActionFrameButton.Image = CType(resources.GetObject("tlpShowActionFrame.Image"), System.Drawing.Image)
        Me.ShowActionFrameButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowActionFrameButton.Name = "tlpShowActionFrame"
        Me.ShowActionFrameButton.Size = New System.Drawing.Size(21, 88)
        Me.ShowActionFrameButton.Text = "Add &Server"
        Me.ShowActionFrameButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
        Me.ShowActionFrameButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'AddServerPanel
        '
        Me.AddServerPanel.Controls.Add(Me.fraActionPane)
        Me.AddServerPanel.Controls.Add(Me.ActionToolStrip)
        Me.AddServerPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.AddServerPanel.Location = New System.Drawing.Point(0, 0)
        Me.AddServerPanel.Name = "pnlAddServer"
        Me.AddServerPanel.Size = New System.Drawing.Size(324, 531)
        Me.AddServerPanel.TabIndex = 24
        '
        'fraActionPane
        '
        Me.fraActionPane.BackColor = System.Drawing.SystemColors.Window
        Me.fraActionPane.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraActionPane.Controls.Add(Me.fraStandardAction)
        Me.fraActionPane.Controls.Add(Me.HideOffPictureBox)
        Me.fraActionPane.Controls.Add(Me.fraActionTitle)
        Me.fraActionPane.Controls.Add(Me.HideOnPictureBox)
        Me.fraActionPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraActionPane.Location = New System.Drawing.Point(24, 0)
        Me.fraActionPane.Name = "fraActionPane"
        Me.fraActionPane.Size = New System.Drawing.Size(300, 531)
        Me.fraActionPane.TabIndex = 22
        '
        'fraStandardAction
        '
        Me.fraStandardAction.BackColor = System.Drawing.SystemColors.Control
        Me.fraStandardAction.Controls.Add(Me.FileServerTabs)
        Me.fraStandardAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraStandardAction.Location = New System.Drawing.Point(0, 21)
        Me.fraStandardAction.Name = "fraStandardAction"
        Me.fraStandardAction.Size = New System.Drawing.Size(296, 371)
        Me.fraStandardAction.TabIndex = 13
        '
        'FileServerTabs
        '
        Me.FileServerTabs.Controls.Add(Me.ManualServerTab)
        Me.FileServerTabs.Controls.Add(Me.BrowseTab)
        Me.FileServerTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileServerTabs.ItemSize = New System.Drawing.Size(66, 40)
        Me.FileServerTabs.Location = New System.Drawing.Point(0, 0)
        Me.FileServerTabs.Name = "tabFileServer"
        Me.FileServerTabs.SelectedIndex = 0
        Me.FileServerTabs.Size = New System.Drawing.Size(296, 371)
        Me.FileServerTabs.TabIndex = 0
        '
        'ManualServerTab
        '
        Me.ManualServerTab.Controls.Add(Me.ServerNameTextBox)
        Me.ManualServerTab.Controls.Add(Me.AddServerButton)
        Me.ManualServerTab.Controls.Add(Me.ServerNameLabel)
        Me.ManualServerTab.Controls.Add(Me.UserNameComboBox)
        Me.ManualServerTab.Controls.Add(Me.CurrentUserCheckBox)
        Me.ManualServerTab.Controls.Add(Me.PasswordTextBox)
        Me.ManualServerTab.Controls.Add(Me.PasswordLabel)
        Me.ManualServerTab.Controls.Add(Me.UserNameLabel)
        Me.ManualServerTab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ManualServerTab.Location = New System.Drawing.Point(4, 44)
        Me.ManualServerTab.Name = "TabPage1"
        Me.ManualServerTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ManualServerTab.Size = New System.Drawing.Size(288, 323)
        Me.ManualServerTab.TabIndex = 0
        Me.ManualServerTab.Text = "Add Server"
        Me.ManualServerTab.UseVisualStyleBackColor = True
        '
        'ServerNameTextBox
        '
        Me.ServerNameTextBox.Location = New System.Drawing.Point(76, 14)
        Me.ServerNameTextBox.Name = "txtServerName"
        Me.ServerNameTextBox.Size = New System.Drawing.Size(204, 21)
        Me.ServerNameTextBox.TabIndex = 100
        '
        'AddServerButton
        '
        Me.AddServerButton.Location = New System.Drawing.Point(205, 137)
        Me.AddServerButton.Name = "btnAddServer"
        Me.AddServerButton.Size = New System.Drawing.Size(75, 23)
        Me.AddServerButton.TabIndex = 99
        Me.AddServerButton.Text = "&Add>>"
        Me.AddServerButton.UseVisualStyleBackColor = True
        '
        'ServerNameLabel
        '
        Me.ServerNameLabel.Location = New System.Drawing.Point(7, 17)
        Me.ServerNameLabel.Name = "lblServerName"
        Me.ServerNameLabel.Size = New System.Drawing.Size(75, 20)
        Me.ServerNameLabel.TabIndex = 96
        Me.ServerNameLabel.Text = "Server Name:"
        '
        'UserNameComboBox
        '
        Me.UserNameComboBox.FormattingEnabled = True
        Me.UserNameComboBox.Location = New System.Drawing.Point(76, 72)
        Me.UserNameComboBox.Name = "cboUserName"
        Me.UserNameComboBox.Size = New System.Drawing.Size(204, 21)
        Me.UserNameComboBox.TabIndex = 92
        '
        'CurrentUserCheckBox
        '
        Me.CurrentUserCheckBox.AutoSize = True
        Me.CurrentUserCheckBox.Checked = True
        Me.CurrentUserCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CurrentUserCheckBox.Location = New System.Drawing.Point(27, 48)
        Me.CurrentUserCheckBox.Name = "chkCurrentUser"
        Me.CurrentUserCheckBox.Size = New System.Drawing.Size(148, 17)
        Me.CurrentUserCheckBox.TabIndex = 95
        Me.CurrentUserCheckBox.Text = "L&og on using current user"
        Me.CurrentUserCheckBox.UseVisualStyleBackColor = True
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(76, 99)
        Me.PasswordTextBox.Name = "txtPassword"
        Me.PasswordTextBox.Size = New System.Drawing.Size(204, 21)
        Me.PasswordTextBox.TabIndex = 94
        Me.PasswordTextBox.UseSystemPasswordChar = True
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(10, 102)
        Me.PasswordLabel.Name = "lblPassword"
        Me.PasswordLabel.Size = New System.Drawing.Size(57, 13)
        Me.PasswordLabel.TabIndex = 93
        Me.PasswordLabel.Text = "Password:"
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(7, 75)
        Me.UserNameLabel.Name = "lblUserName"
        Me.UserNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.UserNameLabel.TabIndex = 91
        Me.UserNameLabel.Text = "User Name:"
        '
        'BrowseTab
        '
        Me.BrowseTab.Controls.Add(Me.ToolsTreeStrip)
        Me.BrowseTab.Controls.Add(Me.DomainServerButton)
        Me.BrowseTab.Controls.Add(Me.SharesTreeView)
        Me.BrowseTab.Controls.Add(Me.AdWorkstationsCheckBox)
        Me.BrowseTab.Controls.Add(Me.AdServersCheckBox)
        Me.BrowseTab.Controls.Add(Me.AdDomainControllersCheckBox)
        Me.BrowseTab.Controls.Add(Me.AddDomainsButton)
        Me.BrowseTab.Controls.Add(Me.AdButton)
        Me.BrowseTab.Controls.Add(Me.BrowseButton)
        Me.BrowseTab.Controls.Add(Me.AdOptionButton)
        Me.BrowseTab.Controls.Add(Me.NetBrowserOptionButton)
        Me.BrowseTab.Location = New System.Drawing.Point(4, 44)
        Me.BrowseTab.Name = "TabPage2"
        Me.BrowseTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BrowseTab.Size = New System.Drawing.Size(288, 323)
        Me.BrowseTab.TabIndex = 1
        Me.BrowseTab.Text = "Browse Network domains to select Servers"
        Me.BrowseTab.UseVisualStyleBackColor = True
        '
        'ToolsTreeStrip
        '
        Me.ToolsTreeStrip.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ToolsTreeStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolsTreeStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolsTreeStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshButton})
        Me.ToolsTreeStrip.Location = New System.Drawing.Point(2, 78)
        Me.ToolsTreeStrip.Name = "tvwTools"
        Me.ToolsTreeStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolsTreeStrip.Size = New System.Drawing.Size(69, EvalRestrictionvalue)
        Me.ToolsTreeStrip.TabIndex = 102
        Me.ToolsTreeStrip.Text = "ToolStrip1"
        '
        'RefreshButton
        '
        Me.RefreshButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.RefreshButton.Image = CType(resources.GetObject("btunRefresh.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshButton.Name = "btunRefresh"
        Me.RefreshButton.Size = New System.Drawing.Size(66, 22)
        Me.RefreshButton.Tag = "Refresh"
        Me.RefreshButton.Text = "&Refresh"
        Me.RefreshButton.ToolTipText = "Refresh"
        '
        'DomainServerButton
        '
        Me.DomainServerButton.Location = New System.Drawing.Point(206, 298)
        Me.DomainServerButton.Name = "btnDomainServer"
        Me.DomainServerButton.Size = New System.Drawing.Size(75, 23)
        Me.DomainServerButton.TabIndex = 99
        Me.DomainServerButton.Text = "&Add>>"
        Me.DomainServerButton.UseVisualStyleBackColor = True
        '
        'SharesTreeView
        '
        Me.SharesTreeView.Location = New System.Drawing.Point(3, 105)
        Me.SharesTreeView.Name = "tvwShares"
        Me.SharesTreeView.Size = New System.Drawing.Size(277, 189)
        Me.SharesTreeView.TabIndex = 45
        '
        'AdWorkstationsCheckBox
        '
        Me.AdWorkstationsCheckBox.AutoSize = True
        Me.AdWorkstationsCheckBox.Location = New System.Drawing.Point(195, 62)
        Me.AdWorkstationsCheckBox.Name = "chkADWorkstations"
        Me.AdWorkstationsCheckBox.Size = New System.Drawing.Size(89, 17)
        Me.AdWorkstationsCheckBox.TabIndex = 44
        Me.AdWorkstationsCheckBox.Text = "&Workstations"
        Me.AdWorkstationsCheckBox.UseVisualStyleBackColor = True
        '
        'AdServersCheckBox
        '
        Me.AdServersCheckBox.AutoSize = True
        Me.AdServersCheckBox.Checked = True
        Me.AdServersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AdServersCheckBox.Location = New System.Drawing.Point(129, 62)
        Me.AdServersCheckBox.Name = "chkADServers"
        Me.AdServersCheckBox.Size = New System.Drawing.Size(63, 17)
        Me.AdServersCheckBox.TabIndex = 43
        Me.AdServersCheckBox.Text = "&Servers"
        Me.AdServersCheckBox.UseVisualStyleBackColor = True
        '
        'AdDomainControllersCheckBox
        '
        Me.AdDomainControllersCheckBox.AutoSize = True
        Me.AdDomainControllersCheckBox.Location = New System.Drawing.Point(15, 62)
        Me.AdDomainControllersCheckBox.Name = "chkADDomainControllers"
        Me.AdDomainControllersCheckBox.Size = New System.Drawing.Size(116, 17)
        Me.AdDomainControllersCheckBox.TabIndex = 42
        Me.AdDomainControllersCheckBox.Text = "&Domain Controllers"
        Me.AdDomainControllersCheckBox.UseVisualStyleBackColor = True
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddDomainsButton.Location = New System.Drawing.Point(199, 32)
        Me.AddDomainsButton.Name = "btnAddDomains"
        Me.AddDomainsButton.Size = New System.Drawing.Size(81, 23)
        Me.AddDomainsButton.TabIndex = 41
        Me.AddDomainsButton.Text = "A&dd Domains"
        Me.AddDomainsButton.UseVisualStyleBackColor = True
        '
        'AdButton
        '
        Me.AdButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AdButton.ForeColor = System.Drawing.SystemColors.Control
        Me.AdButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.AdButton.Location = New System.Drawing.Point(178, 33)
        Me.AdButton.Name = "btnAD"
        Me.AdButton.Size = New System.Drawing.Size(19, 23)
        Me.AdButton.TabIndex = 40
        Me.AdButton.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.ForeColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.BrowseButton.Location = New System.Drawing.Point(181, 6)
        Me.BrowseButton.Name = "btnBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(19, 23)
        Me.BrowseButton.TabIndex = 39
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'AdOptionButton
        '
        Me.AdOptionButton.AutoSize = True
        Me.AdOptionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdOptionButton.Location = New System.Drawing.Point(5, 36)
        Me.AdOptionButton.Name = "optAD"
        Me.AdOptionButton.Size = New System.Drawing.Size(166, 17)
        Me.AdOptionButton.TabIndex = 37
        Me.AdOptionButton.Text = "Use &Active Directory Services"
        Me.AdOptionButton.UseVisualStyleBackColor = True
        '
        'NetBrowserOptionButton
        '
        Me.NetBrowserOptionButton.AutoSize = True
        Me.NetBrowserOptionButton.Checked = True
        Me.NetBrowserOptionButton.Location = New System.Drawing.Point(5, 9)
        Me.NetBrowserOptionButton.Name = "optNetBrowser"
        Me.NetBrowserOptionButton.Size = New System.Drawing.Size(178, 17)
        Me.NetBrowserOptionButton.TabIndex = 36
        Me.NetBrowserOptionButton.TabStop = True
        Me.NetBrowserOptionButton.Text = "Use Computer &Browser Services"
        Me.NetBrowserOptionButton.UseVisualStyleBackColor = True
        '
        'HideOffPictureBox
        '
        Me.HideOffPictureBox.Image = CType(resources.GetObject("pbHideOFF.Image"), System.Drawing.Image)
        Me.HideOffPictureBox.Location = New System.Drawing.Point(15, 467)
        Me.HideOffPictureBox.Name = "pbHideOFF"
        Me.HideOffPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HideOffPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.HideOffPictureBox.TabIndex = 0
        Me.HideOffPictureBox.TabStop = False
        Me.HideOffPictureBox.Visible = False
        '
        'fraActionTitle
        '
        Me.fraActionTitle.Controls.Add(Me.ClosePictureBox)
        Me.fraActionTitle.Controls.Add(Me.lblActionTitle)
        Me.fraActionTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraActionTitle.Location = New System.Drawing.Point(0, 0)
        Me.fraActionTitle.Name = "fraActionTitle"
        Me.fraActionTitle.Size = New System.Drawing.Size(296, 21)
        Me.fraActionTitle.TabIndex = 1
        '
        'ClosePictureBox
        '
        Me.ClosePictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClosePictureBox.BackColor = System.Drawing.SystemColors.Control
        Me.ClosePictureBox.Image = CType(resources.GetObject("pbClose.Image"), System.Drawing.Image)
        Me.ClosePictureBox.Location = New System.Drawing.Point(279, 1)
        Me.ClosePictureBox.Name = "pbClose"
        Me.ClosePictureBox.Size = New System.Drawing.Size(16, 16)
        Me.ClosePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ClosePictureBox.TabIndex = 12
        Me.ClosePictureBox.TabStop = False
        '
        'lblActionTitle
        '
        Me.lblActionTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblActionTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblActionTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActionTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblActionTitle.Name = "lblActionTitle"
        Me.lblActionTitle.Size = New System.Drawing.Size(296, 20)
        Me.lblActionTitle.TabIndex = 0
        Me.lblActionTitle.Text = "Configure Server(s)"
        '
        'HideOnPictureBox
        '
        Me.HideOnPictureBox.Image = CType(resources.GetObject("pbHideON.Image"), System.Drawing.Image)
        Me.HideOnPictureBox.Location = New System.Drawing.Point(37, 467)
        Me.HideOnPictureBox.Name = "pbHideON"
        Me.HideOnPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HideOnPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.HideOnPictureBox.TabIndex = 1
        Me.HideOnPictureBox.TabStop = False
        Me.HideOnPictureBox.Visible = False
        '
        'frmModifyPermissions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1012, 531)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.AddServerPanel)
        Me.Name = "frmModifyPermissions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Permissions Modifier"
        Me.MainPanel.ResumeLayout(False)
        Me.OuterSplitContainer.Panel1.ResumeLayout(False)
        Me.OuterSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.OuterSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OuterSplitContainer.ResumeLayout(False)
        Me.LeftPanel.ResumeLayout(False)
        Me.LeftPanel.PerformLayout()
        Me.ContextMenu.ResumeLayout(False)
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.ActionPanel.ResumeLayout(False)
        Me.InnerSplitContainer.Panel1.ResumeLayout(False)
        Me.InnerSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.InnerSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InnerSplitContainer.ResumeLayout(False)
        Me.InfoPanel.ResumeLayout(False)
        Me.DetailSplitContainer.Panel1.ResumeLayout(False)
        Me.DetailSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.DetailSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailSplitContainer.ResumeLayout(False)
        CType(Me.UsersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListPanel.ResumeLayout(False)
        Me.UsersPanel.ResumeLayout(False)
        Me.SplitContainer7.Panel1.ResumeLayout(False)
        Me.SplitContainer7.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer7.ResumeLayout(False)
        CType(Me.GroupsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupsPanel.ResumeLayout(False)
        Me.FilterPanel.ResumeLayout(False)
        Me.FilterPanel.PerformLayout()
        Me.DetailPanel.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        Me.GridPanel.ResumeLayout(False)
        Me.GridSplitContainer.Panel1.ResumeLayout(False)
        Me.GridSplitContainer.Panel2.ResumeLayout(False)
        Me.GridSplitContainer.Panel2.PerformLayout()
        CType(Me.GridSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridSplitContainer.ResumeLayout(False)
        CType(Me.DomainsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.HeaderPanel.ResumeLayout(False)
        Me.TreeSplitContainer.Panel1.ResumeLayout(False)
        Me.TreeSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.TreeSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TreeSplitContainer.ResumeLayout(False)
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolPanel.ResumeLayout(False)
        Me.ActionToolStrip.ResumeLayout(False)
        Me.ActionToolStrip.PerformLayout()
        Me.AddServerPanel.ResumeLayout(False)
        Me.AddServerPanel.PerformLayout()
        Me.fraActionPane.ResumeLayout(False)
        Me.fraActionPane.PerformLayout()
        Me.fraStandardAction.ResumeLayout(False)
        Me.FileServerTabs.ResumeLayout(False)
        Me.ManualServerTab.ResumeLayout(False)
        Me.ManualServerTab.PerformLayout()
        Me.BrowseTab.ResumeLayout(False)
        Me.BrowseTab.PerformLayout()
        Me.ToolsTreeStrip.ResumeLayout(False)
        Me.ToolsTreeStrip.PerformLayout()
        CType(Me.HideOffPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraActionTitle.ResumeLayout(False)
        Me.fraActionTitle.PerformLayout()
        CType(Me.ClosePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideOnPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
