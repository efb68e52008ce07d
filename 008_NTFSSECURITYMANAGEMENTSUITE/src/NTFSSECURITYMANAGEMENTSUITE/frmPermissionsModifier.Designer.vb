Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPermissionsModifier))
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.OuterSplitter = New System.Windows.Forms.SplitContainer
        Me.NavigationPanel = New System.Windows.Forms.Panel
        Me.FolderTree = New System.Windows.Forms.TreeView
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.MnuPopupRefresh = New System.Windows.Forms.ToolStripMenuItem
        Me.IconImages = New System.Windows.Forms.ImageList(Me._components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip
        Me.HelpToolButton = New System.Windows.Forms.ToolStripButton
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteToolButton = New System.Windows.Forms.ToolStripButton
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.ConfirmButton = New System.Windows.Forms.Button
        Me.OptionsPanel = New System.Windows.Forms.Panel
        Me.AddButton = New System.Windows.Forms.Button
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.BodyLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ContentSplitter = New System.Windows.Forms.SplitContainer
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.ListSplitter = New System.Windows.Forms.SplitContainer
        Me.SelectionGrid = New System.Windows.Forms.DataGridView
        Me.AccountTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FilterPanel = New System.Windows.Forms.Panel
        Me.SplitContainer7 = New System.Windows.Forms.SplitContainer
        Me.SecondaryGrid = New System.Windows.Forms.DataGridView
        Me.InheritedColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PathColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MaskColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OwnerColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SummaryPanel = New System.Windows.Forms.Panel
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.ButtonBarPanel = New System.Windows.Forms.Panel
        Me.PathLabel = New System.Windows.Forms.Label
        Me.ActionTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OwnerLabel = New System.Windows.Forms.Label
        Me.ApplyToAllCheckBox = New System.Windows.Forms.CheckBox
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.LineShapeContainer = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.SeparatorLine = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.FooterPanel = New System.Windows.Forms.Panel
        Me.ToolbarLayout = New System.Windows.Forms.TableLayoutPanel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.FolderPanel = New System.Windows.Forms.Panel
        Me.GridPanel = New System.Windows.Forms.Panel
        Me.DetailSplitter = New System.Windows.Forms.SplitContainer
        Me.RightsGrid = New System.Windows.Forms.DataGridView
        Me.RightsNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RightsIconColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.RightsImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.RightsTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UserTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.NoteLabel = New System.Windows.Forms.Label
        Me.FooterLayout = New System.Windows.Forms.TableLayoutPanel
        Me.cmboxRightsOption = New System.Windows.Forms.ComboBox
        Me.InheritanceCheckBox = New System.Windows.Forms.CheckBox
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.ListPanel = New System.Windows.Forms.Panel
        Me.TreeSplitter = New System.Windows.Forms.SplitContainer
        Me.PermissionsGrid = New System.Windows.Forms.DataGridView
        Me.TextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FifthImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.SixthImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.FirstTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SecondTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HeaderLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ActionPanel = New System.Windows.Forms.Panel
        Me.ActionButton = New System.Windows.Forms.Button
        Me.BrowseButton2 = New System.Windows.Forms.Button
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog
        Me.HelpTooltip = New System.Windows.Forms.ToolTip(Me._components)
        Me.AddDomains = New System.Windows.Forms.ToolStripButton
        Me.Refresh = New System.Windows.Forms.ToolStripButton
        Me.FirstImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.SecondImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.ThirdImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.FourthImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.DetailPanel = New System.Windows.Forms.Panel
        Me.fraActionPane = New System.Windows.Forms.Panel
        Me.fraStandardAction = New System.Windows.Forms.Panel
        Me.SettingsTabs = New System.Windows.Forms.TabControl
        Me.PermissionsTab = New System.Windows.Forms.TabPage
        Me.SearchTextBox = New System.Windows.Forms.TextBox
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.DomainCombo = New System.Windows.Forms.ComboBox
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.FilterTextBox = New System.Windows.Forms.TextBox
        Me.HelpLabel = New System.Windows.Forms.Label
        Me.InfoLabel2 = New System.Windows.Forms.Label
        Me.BrowseTab = New System.Windows.Forms.TabPage
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ScanToolButton = New System.Windows.Forms.ToolStripButton
        Me.CloseButton = New System.Windows.Forms.Button
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.EnterpriseTree = New System.Windows.Forms.TreeView
        Me.InheritCheckBox = New System.Windows.Forms.CheckBox
        Me.DenyCheckBox = New System.Windows.Forms.CheckBox
        Me.AllowCheckBox = New System.Windows.Forms.CheckBox
        Me.ApplyButton2 = New System.Windows.Forms.Button
        Me.HelpButton = New System.Windows.Forms.Button
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.UserAccountRadio = New System.Windows.Forms.RadioButton
        Me.GroupAccountRadio = New System.Windows.Forms.RadioButton
        Me.StatusPictureBox = New System.Windows.Forms.PictureBox
        Me.fraActionTitle = New System.Windows.Forms.Panel
        Me.HelpPictureBox = New System.Windows.Forms.PictureBox
        Me.lblActionTitle = New System.Windows.Forms.Label
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.ActionToolStrip = New System.Windows.Forms.ToolStrip
        Me.SaveToolButton = New System.Windows.Forms.ToolStripButton
        Me.ContentPanel.SuspendLayout()
        CType(Me.OuterSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OuterSplitter.Panel1.SuspendLayout()
        Me.OuterSplitter.Panel2.SuspendLayout()
        Me.OuterSplitter.SuspendLayout()
        Me.NavigationPanel.SuspendLayout()
        Me.PopupMenu.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        CType(Me.ContentSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContentSplitter.Panel1.SuspendLayout()
        Me.ContentSplitter.Panel2.SuspendLayout()
        Me.ContentSplitter.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.ListSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListSplitter.Panel1.SuspendLayout()
        Me.ListSplitter.Panel2.SuspendLayout()
        Me.ListSplitter.SuspendLayout()
        CType(Me.SelectionGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterPanel.SuspendLayout()
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer7.Panel1.SuspendLayout()
        Me.SplitContainer7.Panel2.SuspendLayout()
        Me.SplitContainer7.SuspendLayout()
        CType(Me.SecondaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SummaryPanel.SuspendLayout()
        Me.ButtonBarPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.FolderPanel.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        CType(Me.DetailSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DetailSplitter.Panel1.SuspendLayout()
        Me.DetailSplitter.Panel2.SuspendLayout()
        Me.DetailSplitter.SuspendLayout()
        CType(Me.RightsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonPanel.SuspendLayout()
        Me.ListPanel.SuspendLayout()
        CType(Me.TreeSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TreeSplitter.Panel1.SuspendLayout()
        Me.TreeSplitter.Panel2.SuspendLayout()
        Me.TreeSplitter.SuspendLayout()
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionPanel.SuspendLayout()
        Me.DetailPanel.SuspendLayout()
        Me.fraActionPane.SuspendLayout()
        Me.fraStandardAction.SuspendLayout()
        Me.SettingsTabs.SuspendLayout()
        Me.PermissionsTab.SuspendLayout()
        Me.BrowseTab.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        CType(Me.StatusPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraActionTitle.SuspendLayout()
        CType(Me.HelpPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContentPanel.Controls.Add(Me.OuterSplitter)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(324, 0)
        Me.ContentPanel.Name = "pnlModifier"
        Me.ContentPanel.Size = New System.Drawing.Size(688, 528)
        Me.ContentPanel.TabIndex = 4
        '
        'OuterSplitter
        '
        Me.OuterSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OuterSplitter.Location = New System.Drawing.Point(0, 0)
        Me.OuterSplitter.Name = "SplitContainer1"
        '
        'OuterSplitter.Panel1
        '
        Me.OuterSplitter.Panel1.Controls.Add(Me.NavigationPanel)
        '
        'OuterSplitter.Panel2
        '
        Me.OuterSplitter.Panel2.Controls.Add(Me.ContentSplitter)
        Me.OuterSplitter.Size = New System.Drawing.Size(686, 526)
        Me.OuterSplitter.SplitterDistance = 202
        Me.OuterSplitter.SplitterWidth = 1
        Me.OuterSplitter.TabIndex = 2
        '
        'NavigationPanel
        '
        Me.NavigationPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NavigationPanel.Controls.Add(Me.FolderTree)
        Me.NavigationPanel.Controls.Add(Me.tbrTools)
        Me.NavigationPanel.Controls.Add(Me.RemoveButton)
        Me.NavigationPanel.Controls.Add(Me.ConfirmButton)
        Me.NavigationPanel.Controls.Add(Me.OptionsPanel)
        Me.NavigationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NavigationPanel.Location = New System.Drawing.Point(0, 0)
        Me.NavigationPanel.Name = "PnlDirectory"
        Me.NavigationPanel.Size = New System.Drawing.Size(202, 526)
        Me.NavigationPanel.TabIndex = 3
        '
        'FolderTree
        '
        Me.FolderTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FolderTree.ContextMenuStrip = Me.PopupMenu
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.HideSelection = False
        Me.FolderTree.ImageIndex = 0
        Me.FolderTree.ImageList = Me.IconImages
        Me.FolderTree.Indent = 20
        Me.FolderTree.ItemHeight = 22
        Me.FolderTree.Location = New System.Drawing.Point(0, 53)
        Me.FolderTree.Name = "tvwEnterprise"
        Me.FolderTree.SelectedImageIndex = 0
        Me.FolderTree.Size = New System.Drawing.Size(200, 471)
        Me.FolderTree.TabIndex = 3
        '
        'PopupMenu
        '
        Me.PopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuPopupRefresh})
        Me.PopupMenu.Name = "mnuContectMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(114, 26)
        '
        'MnuPopupRefresh
        '
        Me.MnuPopupRefresh.Image = CType(resources.GetObject("MnuPopupRefresh.Image"), System.Drawing.Image)
        Me.MnuPopupRefresh.Name = "MnuPopupRefresh"
        Me.MnuPopupRefresh.Size = New System.Drawing.Size(113, 22)
        Me.MnuPopupRefresh.Text = "&Refresh"
        '
        'IconImages
        '
        Me.IconImages.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImages.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImages.Images.SetKeyName(0, "CheckNew.png")
        Me.IconImages.Images.SetKeyName(1, "Disable.png")
        Me.IconImages.Images.SetKeyName(2, "uncheckNew.png")
        Me.IconImages.Images.SetKeyName(3, "AddDomains")
        Me.IconImages.Images.SetKeyName(4, "Refresh")
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolButton, Me.ToolbarSeparator, Me.DeleteToolButton})
        Me.tbrTools.Location = New System.Drawing.Point(0, 28)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(200, EvalRestrictionvalue)
        Me.tbrTools.TabIndex = 166
        '
        'HelpToolButton
        '
        Me.HelpToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.HelpToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolButton.Name = "cmdAddDomains"
        Me.HelpToolButton.Size = New System.Drawing.Size(83, 22)
        Me.HelpToolButton.Tag = "AddDomains"
        Me.HelpToolButton.Text = "Add Domains"
        Me.HelpToolButton.Visible = False
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolStripSeparator1"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, EvalRestrictionvalue)
        Me.ToolbarSeparator.Visible = False
        '
        'DeleteToolButton
        '
        Me.DeleteToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.DeleteToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteToolButton.Name = "cmdRefresh"
        Me.DeleteToolButton.Size = New System.Drawing.Size(50, 22)
        Me.DeleteToolButton.Tag = "Refresh"
        Me.DeleteToolButton.Text = "Refresh"
        '
        'RemoveButton
        '
        Me.RemoveButton.Image = CType(resources.GetObject("btnRefreshDomain.Image"), System.Drawing.Image)
        Me.RemoveButton.Location = New System.Drawing.Point(169, 152)
        Me.RemoveButton.Name = "btnRefreshDomain"
        Me.RemoveButton.Size = New System.Drawing.Size(71, 24)
        Me.RemoveButton.TabIndex = 166
        Me.RemoveButton.Text = "Refresh"
        Me.RemoveButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'ConfirmButton
        '
        Me.ConfirmButton.Image = CType(resources.GetObject("cmdAddDomain.Image"), System.Drawing.Image)
        Me.ConfirmButton.Location = New System.Drawing.Point(120, 88)
        Me.ConfirmButton.Name = "cmdAddDomain"
        Me.ConfirmButton.Size = New System.Drawing.Size(106, EvalRestrictionvalue)
        Me.ConfirmButton.TabIndex = 0
        Me.ConfirmButton.Text = "Add Domains"
        Me.ConfirmButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ConfirmButton.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.AddButton)
        Me.OptionsPanel.Controls.Add(Me.TitleLabel)
        Me.OptionsPanel.Controls.Add(Me.BodyLayout)
        Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsPanel.Location = New System.Drawing.Point(0, 0)
        Me.OptionsPanel.Name = "Panel2"
        Me.OptionsPanel.Size = New System.Drawing.Size(200, 28)
        Me.OptionsPanel.TabIndex = 0
        '
        'AddButton
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(120, 2)
        Me.AddButton.Name = "btnGrantcall"
        Me.AddButton.Size = New System.Drawing.Size(106, 23)
        Me.AddButton.TabIndex = 186
        Me.AddButton.Tag = "Permission Manager"
        Me.AddButton.Text = "&Grant Permissions"
        Me.AddButton.UseVisualStyleBackColor = True
        Me.AddButton.Visible = False
        '
        'TitleLabel
        '
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TitleLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(0, 0)
        Me.TitleLabel.Name = "Label9"
        Me.TitleLabel.Size = New System.Drawing.Size(200, 27)
        Me.TitleLabel.TabIndex = 3
        Me.TitleLabel.Text = "Share\Folder path :"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BodyLayout
        '
        Me.BodyLayout.BackColor = System.Drawing.SystemColors.Window
        Me.BodyLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.BodyLayout.ColumnCount = 1
        Me.BodyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BodyLayout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BodyLayout.Location = New System.Drawing.Point(0, 27)
        Me.BodyLayout.Name = "TableLayoutPanel1"
        Me.BodyLayout.RowCount = 1
        Me.BodyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BodyLayout.Size = New System.Drawing.Size(200, 1)
        Me.BodyLayout.TabIndex = 165
        '
        'ContentSplitter
        '
        Me.ContentSplitter.BackColor = System.Drawing.SystemColors.Control
        Me.ContentSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentSplitter.Location = New System.Drawing.Point(0, 0)
        Me.ContentSplitter.Name = "SplitContainer2"
        '
        'ContentSplitter.Panel1
        '
        Me.ContentSplitter.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.ContentSplitter.Panel1.Controls.Add(Me.HeaderPanel)
        '
        'ContentSplitter.Panel2
        '
        Me.ContentSplitter.Panel2.Controls.Add(Me.FolderPanel)
        Me.ContentSplitter.Size = New System.Drawing.Size(483, 526)
        Me.ContentSplitter.SplitterDistance = 212
        Me.ContentSplitter.SplitterWidth = 1
        Me.ContentSplitter.TabIndex = 0
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.Control
        Me.HeaderPanel.Controls.Add(Me.ListSplitter)
        Me.HeaderPanel.Controls.Add(Me.FooterPanel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "PnlAllAccounts"
        Me.HeaderPanel.Size = New System.Drawing.Size(212, 526)
        Me.HeaderPanel.TabIndex = 6
        '
        'ListSplitter
        '
        Me.ListSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ListSplitter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListSplitter.IsSplitterFixed = True
        Me.ListSplitter.Location = New System.Drawing.Point(0, 28)
        Me.ListSplitter.Name = "SplitContainer6"
        Me.ListSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ListSplitter.Panel1
        '
        Me.ListSplitter.Panel1.AutoScroll = True
        Me.ListSplitter.Panel1.Controls.Add(Me.SelectionGrid)
        '
        'ListSplitter.Panel2
        '
        Me.ListSplitter.Panel2.AutoScroll = True
        Me.ListSplitter.Panel2.Controls.Add(Me.FilterPanel)
        Me.ListSplitter.Size = New System.Drawing.Size(212, 498)
        Me.ListSplitter.SplitterDistance = 181
        Me.ListSplitter.SplitterWidth = 1
        Me.ListSplitter.TabIndex = 3
        '
        'SelectionGrid
        '
        Me.SelectionGrid.AllowUserToAddRows = False
        Me.SelectionGrid.AllowUserToDeleteRows = False
        Me.SelectionGrid.AllowUserToResizeRows = False
        Me.SelectionGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SelectionGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.SelectionGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SelectionGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SelectionGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.SelectionGrid.ColumnHeadersHeight = 20
        Me.SelectionGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.SelectionGrid.ColumnHeadersVisible = False
        Me.SelectionGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AccountTextColumn, Me.DescriptionColumn})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectionGrid.DefaultCellStyle = DataGridViewCellStyle4
        Me.SelectionGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectionGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.SelectionGrid.EnableHeadersVisualStyles = False
        Me.SelectionGrid.GridColor = System.Drawing.SystemColors.Control
        Me.SelectionGrid.Location = New System.Drawing.Point(0, 0)
        Me.SelectionGrid.MultiSelect = False
        Me.SelectionGrid.Name = "grdBasicAccounts"
        Me.SelectionGrid.ReadOnly = True
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SelectionGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.SelectionGrid.RowHeadersVisible = False
        Me.SelectionGrid.RowHeadersWidth = 4
        Me.SelectionGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionGrid.RowsDefaultCellStyle = DataGridViewCellStyle9
        Me.SelectionGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SelectionGrid.ShowEditingIcon = False
        Me.SelectionGrid.Size = New System.Drawing.Size(212, 181)
        Me.SelectionGrid.TabIndex = 4
        '
        'AccountTextColumn
        '
        Me.AccountTextColumn.FillWeight = 326.2267!
        Me.AccountTextColumn.HeaderText = "Basic"
        Me.AccountTextColumn.Name = "Basic"
        Me.AccountTextColumn.ReadOnly = True
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.HeaderText = "IndexValue"
        Me.DescriptionColumn.Name = "IndexValue"
        Me.DescriptionColumn.ReadOnly = True
        Me.DescriptionColumn.Visible = False
        '
        'FilterPanel
        '
        Me.FilterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FilterPanel.Controls.Add(Me.SplitContainer7)
        Me.FilterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FilterPanel.Name = "PnlAdvancedAccounts"
        Me.FilterPanel.Size = New System.Drawing.Size(212, 316)
        Me.FilterPanel.TabIndex = 4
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
        Me.SplitContainer7.Panel1.Controls.Add(Me.SecondaryGrid)
        Me.SplitContainer7.Panel1.Controls.Add(Me.SummaryPanel)
        '
        'SplitContainer7.Panel2
        '
        Me.SplitContainer7.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer7.Panel2.Controls.Add(Me.ButtonBarPanel)
        Me.SplitContainer7.Size = New System.Drawing.Size(212, 316)
        Me.SplitContainer7.SplitterDistance = 247
        Me.SplitContainer7.SplitterWidth = 1
        Me.SplitContainer7.TabIndex = 6
        '
        'SecondaryGrid
        '
        Me.SecondaryGrid.AllowUserToAddRows = False
        Me.SecondaryGrid.AllowUserToDeleteRows = False
        Me.SecondaryGrid.AllowUserToResizeRows = False
        Me.SecondaryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SecondaryGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.SecondaryGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SecondaryGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.SecondaryGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondaryGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.SecondaryGrid.ColumnHeadersHeight = 24
        Me.SecondaryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.SecondaryGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.InheritedColumn, Me.TypeColumn, Me.PathColumn, Me.MaskColumn, Me.OwnerColumn})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SecondaryGrid.DefaultCellStyle = DataGridViewCellStyle10
        Me.SecondaryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecondaryGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.SecondaryGrid.GridColor = System.Drawing.SystemColors.Control
        Me.SecondaryGrid.Location = New System.Drawing.Point(0, 19)
        Me.SecondaryGrid.MultiSelect = False
        Me.SecondaryGrid.Name = "grdAdvancedAccounts"
        Me.SecondaryGrid.ReadOnly = True
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondaryGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.SecondaryGrid.RowHeadersVisible = False
        Me.SecondaryGrid.RowHeadersWidth = 4
        Me.SecondaryGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SecondaryGrid.RowsDefaultCellStyle = DataGridViewCellStyle11
        Me.SecondaryGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SecondaryGrid.Size = New System.Drawing.Size(212, 228)
        Me.SecondaryGrid.TabIndex = 5
        '
        'InheritedColumn
        '
        Me.InheritedColumn.FillWeight = 182.0304!
        Me.InheritedColumn.HeaderText = "Account Name"
        Me.InheritedColumn.Name = "AccountColumn"
        Me.InheritedColumn.ReadOnly = True
        '
        'TypeColumn
        '
        Me.TypeColumn.FillWeight = 99.42021!
        Me.TypeColumn.HeaderText = "ACE Type"
        Me.TypeColumn.Name = "ACEType"
        Me.TypeColumn.ReadOnly = True
        '
        'PathColumn
        '
        Me.PathColumn.FillWeight = 88.09247!
        Me.PathColumn.HeaderText = "Inherited"
        Me.PathColumn.Name = "InheritenceType"
        Me.PathColumn.ReadOnly = True
        '
        'MaskColumn
        '
        Me.MaskColumn.HeaderText = "IndexBasic"
        Me.MaskColumn.Name = "IndexBasic"
        Me.MaskColumn.ReadOnly = True
        Me.MaskColumn.Visible = False
        '
        'OwnerColumn
        '
        Me.OwnerColumn.HeaderText = "Sidval"
        Me.OwnerColumn.Name = "Sidvalue"
        Me.OwnerColumn.ReadOnly = True
        Me.OwnerColumn.Visible = False
        '
        'SummaryPanel
        '
        Me.SummaryPanel.BackColor = System.Drawing.SystemColors.Control
        Me.SummaryPanel.Controls.Add(Me.InfoLabel)
        Me.SummaryPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SummaryPanel.Location = New System.Drawing.Point(0, 0)
        Me.SummaryPanel.Name = "pnlAdvancedAccountlbl"
        Me.SummaryPanel.Size = New System.Drawing.Size(212, 19)
        Me.SummaryPanel.TabIndex = 4
        '
        'InfoLabel
        '
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Control
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Left
        Me.InfoLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(0, 0)
        Me.InfoLabel.Name = "Label2"
        Me.InfoLabel.Size = New System.Drawing.Size(199, 19)
        Me.InfoLabel.TabIndex = 3
        Me.InfoLabel.Text = "Accounts:(Advanced Permissions)"
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonBarPanel
        '
        Me.ButtonBarPanel.Controls.Add(Me.PathLabel)
        Me.ButtonBarPanel.Controls.Add(Me.ActionTableLayout)
        Me.ButtonBarPanel.Controls.Add(Me.OwnerLabel)
        Me.ButtonBarPanel.Controls.Add(Me.ApplyToAllCheckBox)
        Me.ButtonBarPanel.Controls.Add(Me.MainTableLayout)
        Me.ButtonBarPanel.Controls.Add(Me.LineShapeContainer)
        Me.ButtonBarPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonBarPanel.Location = New System.Drawing.Point(0, 0)
        Me.ButtonBarPanel.Name = "Panel1"
        Me.ButtonBarPanel.Size = New System.Drawing.Size(212, 68)
        Me.ButtonBarPanel.TabIndex = 4
        '
        'PathLabel
        '
        Me.PathLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PathLabel.AutoSize = True
        Me.PathLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PathLabel.Location = New System.Drawing.Point(26, 27)
        Me.PathLabel.Name = "Label1"
        Me.PathLabel.Size = New System.Drawing.Size(207, 26)
        Me.PathLabel.TabIndex = 189
        Me.PathLabel.Text = "Allow Inherited permissions from the parent" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " to propagate to t" & _
            "his object."
        '
        'ActionTableLayout
        '
        Me.ActionTableLayout.BackColor = System.Drawing.SystemColors.Window
        Me.ActionTableLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ActionTableLayout.ColumnCount = 1
        Me.ActionTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ActionTableLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ActionTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.ActionTableLayout.Name = "TableLayoutPanel5"
        Me.ActionTableLayout.RowCount = 2
        Me.ActionTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ActionTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ActionTableLayout.Size = New System.Drawing.Size(212, 1)
        Me.ActionTableLayout.TabIndex = 188
        '
        'OwnerLabel
        '
        Me.OwnerLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OwnerLabel.AutoSize = True
        Me.OwnerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OwnerLabel.Location = New System.Drawing.Point(6, 6)
        Me.OwnerLabel.Name = "lblOwnerName"
        Me.OwnerLabel.Size = New System.Drawing.Size(76, 13)
        Me.OwnerLabel.TabIndex = 186
        Me.OwnerLabel.Text = "Current owner:"
        '
        'ApplyToAllCheckBox
        '
        Me.ApplyToAllCheckBox.AutoSize = True
        Me.ApplyToAllCheckBox.AutoCheck = False
        Me.ApplyToAllCheckBox.Enabled = False
        Me.ApplyToAllCheckBox.Location = New System.Drawing.Point(9, 36)
        Me.ApplyToAllCheckBox.Name = "chkAllowinheritance"
        Me.ApplyToAllCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ApplyToAllCheckBox.TabIndex = 183
        Me.ApplyToAllCheckBox.UseVisualStyleBackColor = True
        '
        'MainTableLayout
        '
        Me.MainTableLayout.BackColor = System.Drawing.SystemColors.Window
        Me.MainTableLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MainTableLayout.Location = New System.Drawing.Point(0, 67)
        Me.MainTableLayout.Name = "TableLayoutPanel6"
        Me.MainTableLayout.RowCount = 2
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(212, 1)
        Me.MainTableLayout.TabIndex = 185
        '
        'LineShapeContainer
        '
        Me.LineShapeContainer.Location = New System.Drawing.Point(0, 0)
        Me.LineShapeContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.LineShapeContainer.Name = "ShapeContainer1"
        Me.LineShapeContainer.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.SeparatorLine})
        Me.LineShapeContainer.Size = New System.Drawing.Size(212, 68)
        Me.LineShapeContainer.TabIndex = 187
        Me.LineShapeContainer.TabStop = False
        '
        'SeparatorLine
        '
        Me.SeparatorLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLine.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.SeparatorLine.Name = "LineShape1"
        Me.SeparatorLine.X1 = 0
        Me.SeparatorLine.X2 = 212
        Me.SeparatorLine.Y1 = 22
        Me.SeparatorLine.Y2 = 21
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.ToolbarLayout)
        Me.FooterPanel.Controls.Add(Me.DescriptionLabel)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FooterPanel.Name = "Panel3"
        Me.FooterPanel.Size = New System.Drawing.Size(212, 28)
        Me.FooterPanel.TabIndex = 7
        '
        'ToolbarLayout
        '
        Me.ToolbarLayout.BackColor = System.Drawing.SystemColors.Window
        Me.ToolbarLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ToolbarLayout.ColumnCount = 1
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolbarLayout.Location = New System.Drawing.Point(0, 27)
        Me.ToolbarLayout.Name = "TableLayoutPanel2"
        Me.ToolbarLayout.RowCount = 1
        Me.ToolbarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.Size = New System.Drawing.Size(212, 1)
        Me.ToolbarLayout.TabIndex = 165
        Me.ToolbarLayout.Visible = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionLabel.Name = "Label4"
        Me.DescriptionLabel.Size = New System.Drawing.Size(212, 28)
        Me.DescriptionLabel.TabIndex = 3
        Me.DescriptionLabel.Text = "Accounts:(Basic Permissions)"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FolderPanel
        '
        Me.FolderPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FolderPanel.Controls.Add(Me.GridPanel)
        Me.FolderPanel.Controls.Add(Me.ListPanel)
        Me.FolderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FolderPanel.Location = New System.Drawing.Point(0, 0)
        Me.FolderPanel.Name = "PnlAllpermissions"
        Me.FolderPanel.Size = New System.Drawing.Size(270, 526)
        Me.FolderPanel.TabIndex = 134
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.DetailSplitter)
        Me.GridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridPanel.Location = New System.Drawing.Point(0, 0)
        Me.GridPanel.Name = "PnlAdvancedPermission"
        Me.GridPanel.Size = New System.Drawing.Size(268, 524)
        Me.GridPanel.TabIndex = 133
        '
        'DetailSplitter
        '
        Me.DetailSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.DetailSplitter.IsSplitterFixed = True
        Me.DetailSplitter.Location = New System.Drawing.Point(0, 0)
        Me.DetailSplitter.Name = "SplitContainer3"
        Me.DetailSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'DetailSplitter.Panel1
        '
        Me.DetailSplitter.Panel1.Controls.Add(Me.RightsGrid)
        '
        'DetailSplitter.Panel2
        '
        Me.DetailSplitter.Panel2.Controls.Add(Me.ButtonPanel)
        Me.DetailSplitter.Size = New System.Drawing.Size(268, 524)
        Me.DetailSplitter.SplitterDistance = 436
        Me.DetailSplitter.TabIndex = 3
        '
        'RightsGrid
        '
        Me.RightsGrid.AllowUserToAddRows = False
        Me.RightsGrid.AllowUserToDeleteRows = False
        Me.RightsGrid.AllowUserToOrderColumns = True
        Me.RightsGrid.AllowUserToResizeRows = False
        Me.RightsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.RightsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.RightsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RightsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.RightsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RightsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.RightsGrid.ColumnHeadersHeight = 28
        Me.RightsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RightsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RightsNameColumn, Me.RightsIconColumn, Me.RightsImageColumn, Me.RightsTextColumn, Me.UserTextColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RightsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.RightsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightsGrid.GridColor = System.Drawing.SystemColors.Control
        Me.RightsGrid.Location = New System.Drawing.Point(0, 0)
        Me.RightsGrid.Name = "grdAdvancedpermissions"
        Me.RightsGrid.ReadOnly = True
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RightsGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.RightsGrid.RowHeadersVisible = False
        Me.RightsGrid.RowHeadersWidth = 4
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightsGrid.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.RightsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.RightsGrid.Size = New System.Drawing.Size(268, 436)
        Me.RightsGrid.TabIndex = 2
        '
        'RightsNameColumn
        '
        Me.RightsNameColumn.FillWeight = 152.2843!
        Me.RightsNameColumn.HeaderText = "Permissions"
        Me.RightsNameColumn.Name = "PermissionText"
        Me.RightsNameColumn.ReadOnly = True
        Me.RightsNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'RightsIconColumn
        '
        Me.RightsIconColumn.FillWeight = 45.98249!
        Me.RightsIconColumn.HeaderText = "Allow"
        Me.RightsIconColumn.Image = CType(resources.GetObject("Allow.Image"), System.Drawing.Image)
        Me.RightsIconColumn.Name = "Allow"
        Me.RightsIconColumn.ReadOnly = True
        Me.RightsIconColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RightsImageColumn
        '
        Me.RightsImageColumn.FillWeight = 51.73324!
        Me.RightsImageColumn.HeaderText = "Deny"
        Me.RightsImageColumn.Image = CType(resources.GetObject("Deny.Image"), System.Drawing.Image)
        Me.RightsImageColumn.Name = "Deny"
        Me.RightsImageColumn.ReadOnly = True
        Me.RightsImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'RightsTextColumn
        '
        Me.RightsTextColumn.HeaderText = "AllowTag"
        Me.RightsTextColumn.Name = "AllowTag"
        Me.RightsTextColumn.ReadOnly = True
        Me.RightsTextColumn.Visible = False
        '
        'UserTextColumn
        '
        Me.UserTextColumn.HeaderText = "DenyTag"
        Me.UserTextColumn.Name = "DenyTag"
        Me.UserTextColumn.ReadOnly = True
        Me.UserTextColumn.Visible = False
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPanel.Controls.Add(Me.NoteLabel)
        Me.ButtonPanel.Controls.Add(Me.FooterLayout)
        Me.ButtonPanel.Controls.Add(Me.cmboxRightsOption)
        Me.ButtonPanel.Controls.Add(Me.InheritanceCheckBox)
        Me.ButtonPanel.Controls.Add(Me.StatusLabel)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 0)
        Me.ButtonPanel.Name = "PnlExtraPermission"
        Me.ButtonPanel.Size = New System.Drawing.Size(268, 84)
        Me.ButtonPanel.TabIndex = 2
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(31, 37)
        Me.NoteLabel.Name = "Label3"
        Me.NoteLabel.Size = New System.Drawing.Size(206, 26)
        Me.NoteLabel.TabIndex = 180
        Me.NoteLabel.Text = "Apply these permissions to objects and/or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "containers within this container on" & _
            "ly."
        '
        'FooterLayout
        '
        Me.FooterLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.FooterLayout.ColumnCount = 1
        Me.FooterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterLayout.Location = New System.Drawing.Point(0, 0)
        Me.FooterLayout.Name = "TableLayoutPanel4"
        Me.FooterLayout.RowCount = 1
        Me.FooterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FooterLayout.Size = New System.Drawing.Size(268, 1)
        Me.FooterLayout.TabIndex = 179
        '
        'cmboxRightsOption
        '
        Me.cmboxRightsOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboxRightsOption.Enabled = False
        Me.cmboxRightsOption.FormattingEnabled = True
        Me.cmboxRightsOption.Items.AddRange(New Object() {"This folder only", "This folder, subfolders and files", "This folder and subfolders", "This folder and files", "Subfolders and files only", "Subfolders only", "Files only"})
        Me.cmboxRightsOption.Location = New System.Drawing.Point(76, 8)
        Me.cmboxRightsOption.Name = "cmboxRightsOption"
        Me.cmboxRightsOption.Size = New System.Drawing.Size(164, 21)
        Me.cmboxRightsOption.TabIndex = 133
        '
        'InheritanceCheckBox
        '
        Me.InheritanceCheckBox.AutoSize = True
        Me.InheritanceCheckBox.AutoCheck = False
        Me.InheritanceCheckBox.Enabled = False
        Me.InheritanceCheckBox.Location = New System.Drawing.Point(15, 45)
        Me.InheritanceCheckBox.Name = "chkImmediateDir"
        Me.InheritanceCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.InheritanceCheckBox.TabIndex = 135
        Me.InheritanceCheckBox.UseVisualStyleBackColor = True
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(11, 11)
        Me.StatusLabel.Name = "Label8"
        Me.StatusLabel.Size = New System.Drawing.Size(60, 13)
        Me.StatusLabel.TabIndex = 134
        Me.StatusLabel.Text = "Apply onto:"
        '
        'ListPanel
        '
        Me.ListPanel.Controls.Add(Me.TreeSplitter)
        Me.ListPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListPanel.Location = New System.Drawing.Point(0, 0)
        Me.ListPanel.Name = "PnlBasicpermissions"
        Me.ListPanel.Size = New System.Drawing.Size(268, 524)
        Me.ListPanel.TabIndex = 2
        Me.ListPanel.Visible = False
        '
        'TreeSplitter
        '
        Me.TreeSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TreeSplitter.IsSplitterFixed = True
        Me.TreeSplitter.Location = New System.Drawing.Point(0, 0)
        Me.TreeSplitter.Name = "SplitContainer8"
        Me.TreeSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'TreeSplitter.Panel1
        '
        Me.TreeSplitter.Panel1.Controls.Add(Me.PermissionsGrid)
        '
        'TreeSplitter.Panel2
        '
        Me.TreeSplitter.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.TreeSplitter.Panel2.Controls.Add(Me.HeaderLayout)
        Me.TreeSplitter.Panel2.Controls.Add(Me.ActionPanel)
        Me.TreeSplitter.Size = New System.Drawing.Size(268, 524)
        Me.TreeSplitter.SplitterDistance = 162
        Me.TreeSplitter.TabIndex = 2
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
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PermissionsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.PermissionsGrid.ColumnHeadersHeight = 28
        Me.PermissionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.PermissionsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TextColumn, Me.FifthImageColumn, Me.SixthImageColumn, Me.FirstTextColumn, Me.SecondTextColumn})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PermissionsGrid.DefaultCellStyle = DataGridViewCellStyle14
        Me.PermissionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionsGrid.Location = New System.Drawing.Point(0, 0)
        Me.PermissionsGrid.Name = "grdBasicpermission"
        Me.PermissionsGrid.ReadOnly = True
        Me.PermissionsGrid.RowHeadersVisible = False
        Me.PermissionsGrid.RowHeadersWidth = 4
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionsGrid.RowsDefaultCellStyle = DataGridViewCellStyle15
        Me.PermissionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.PermissionsGrid.Size = New System.Drawing.Size(268, 162)
        Me.PermissionsGrid.TabIndex = 2
        '
        'TextColumn
        '
        Me.TextColumn.FillWeight = 151.1001!
        Me.TextColumn.HeaderText = "Permissions"
        Me.TextColumn.Name = "Basicpermissiontext"
        Me.TextColumn.ReadOnly = True
        Me.TextColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TextColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FifthImageColumn
        '
        Me.FifthImageColumn.FillWeight = 54.48361!
        Me.FifthImageColumn.HeaderText = "Allow"
        Me.FifthImageColumn.Image = CType(resources.GetObject("BasicAllow.Image"), System.Drawing.Image)
        Me.FifthImageColumn.Name = "BasicAllow"
        Me.FifthImageColumn.ReadOnly = True
        Me.FifthImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'SixthImageColumn
        '
        Me.SixthImageColumn.FillWeight = 44.41624!
        Me.SixthImageColumn.HeaderText = "Deny"
        Me.SixthImageColumn.Image = CType(resources.GetObject("BasicDeny.Image"), System.Drawing.Image)
        Me.SixthImageColumn.Name = "BasicDeny"
        Me.SixthImageColumn.ReadOnly = True
        Me.SixthImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'FirstTextColumn
        '
        Me.FirstTextColumn.HeaderText = "BasicAllowTag"
        Me.FirstTextColumn.Name = "BasicAllowTag"
        Me.FirstTextColumn.ReadOnly = True
        Me.FirstTextColumn.Visible = False
        '
        'SecondTextColumn
        '
        Me.SecondTextColumn.HeaderText = "BasicDenyTag"
        Me.SecondTextColumn.Name = "BasicDenyTag"
        Me.SecondTextColumn.ReadOnly = True
        Me.SecondTextColumn.Visible = False
        '
        'HeaderLayout
        '
        Me.HeaderLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.HeaderLayout.ColumnCount = 1
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLayout.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLayout.Name = "TableLayoutPanel3"
        Me.HeaderLayout.RowCount = 1
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayout.Size = New System.Drawing.Size(268, 1)
        Me.HeaderLayout.TabIndex = 166
        '
        'ActionPanel
        '
        Me.ActionPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ActionPanel.Controls.Add(Me.ActionButton)
        Me.ActionPanel.Controls.Add(Me.BrowseButton2)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActionPanel.Location = New System.Drawing.Point(0, 0)
        Me.ActionPanel.Name = "PnlBasiccontrol"
        Me.ActionPanel.Size = New System.Drawing.Size(268, 358)
        Me.ActionPanel.TabIndex = 2
        '
        'ActionButton
        '
        Me.ActionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActionButton.Location = New System.Drawing.Point(83, 11)
        Me.ActionButton.Name = "btnUpdateBasic"
        Me.ActionButton.Size = New System.Drawing.Size(75, 23)
        Me.ActionButton.TabIndex = 0
        Me.ActionButton.Text = "A&pply"
        Me.ActionButton.UseVisualStyleBackColor = True
        Me.ActionButton.Visible = False
        '
        'BrowseButton2
        '
        Me.BrowseButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseButton2.Location = New System.Drawing.Point(193, 11)
        Me.BrowseButton2.Name = "btnBasicCancel"
        Me.BrowseButton2.Size = New System.Drawing.Size(75, 23)
        Me.BrowseButton2.TabIndex = 1
        Me.BrowseButton2.Text = "&Cancel"
        Me.BrowseButton2.UseVisualStyleBackColor = True
        Me.BrowseButton2.Visible = False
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
        'FirstImageColumn
        '
        Me.FirstImageColumn.FillWeight = 75.0!
        Me.FirstImageColumn.HeaderText = "Allow"
        Me.FirstImageColumn.Image = CType(resources.GetObject("DataGridViewImageColumn1.Image"), System.Drawing.Image)
        Me.FirstImageColumn.Name = "DataGridViewImageColumn1"
        Me.FirstImageColumn.ReadOnly = True
        Me.FirstImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FirstImageColumn.Width = 95
        '
        'SecondImageColumn
        '
        Me.SecondImageColumn.FillWeight = 75.0!
        Me.SecondImageColumn.HeaderText = "Deny"
        Me.SecondImageColumn.Image = CType(resources.GetObject("DataGridViewImageColumn2.Image"), System.Drawing.Image)
        Me.SecondImageColumn.Name = "DataGridViewImageColumn2"
        Me.SecondImageColumn.ReadOnly = True
        Me.SecondImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondImageColumn.Width = 95
        '
        'ThirdImageColumn
        '
        Me.ThirdImageColumn.FillWeight = 75.0!
        Me.ThirdImageColumn.HeaderText = "Allow"
        Me.ThirdImageColumn.Image = CType(resources.GetObject("DataGridViewImageColumn3.Image"), System.Drawing.Image)
        Me.ThirdImageColumn.Name = "DataGridViewImageColumn3"
        Me.ThirdImageColumn.ReadOnly = True
        Me.ThirdImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ThirdImageColumn.Width = 95
        '
        'FourthImageColumn
        '
        Me.FourthImageColumn.FillWeight = 75.0!
        Me.FourthImageColumn.HeaderText = "Deny"
        Me.FourthImageColumn.Image = CType(resources.GetObject("DataGridViewImageColumn4.Image"), System.Drawing.Image)
        Me.FourthImageColumn.Name = "DataGridViewImageColumn4"
        Me.FourthImageColumn.ReadOnly = True
        Me.FourthImageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FourthImageColumn.Width = 95
        '
        'DetailPanel
        '
        Me.DetailPanel.Controls.Add(Me.fraActionPane)
        Me.DetailPanel.Controls.Add(Me.ActionToolStrip)
        Me.DetailPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.DetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.DetailPanel.Name = "pnlAddServer"
        Me.DetailPanel.Size = New System.Drawing.Size(324, 528)
        Me.DetailPanel.TabIndex = 23
        '
        'fraActionPane
        '
        Me.fraActionPane.BackColor = System.Drawing.SystemColors.Window
        Me.fraActionPane.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraActionPane.Controls.Add(Me.fraStandardAction)
        Me.fraActionPane.Controls.Add(Me.StatusPictureBox)
        Me.fraActionPane.Controls.Add(Me.fraActionTitle)
        Me.fraActionPane.Controls.Add(Me.LogoPictureBox)
        Me.fraActionPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraActionPane.Location = New System.Drawing.Point(24, 0)
        Me.fraActionPane.Name = "fraActionPane"
        Me.fraActionPane.Size = New System.Drawing.Size(300, 528)
        Me.fraActionPane.TabIndex = 21
        '
        'fraStandardAction
        '
        Me.fraStandardAction.BackColor = System.Drawing.SystemColors.Control
        Me.fraStandardAction.Controls.Add(Me.SettingsTabs)
        Me.fraStandardAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraStandardAction.Location = New System.Drawing.Point(0, 21)
        Me.fraStandardAction.Name = "fraStandardAction"
        Me.fraStandardAction.Size = New System.Drawing.Size(296, 371)
        Me.fraStandardAction.TabIndex = 13
        '
        'SettingsTabs
        '
        Me.SettingsTabs.Controls.Add(Me.PermissionsTab)
        Me.SettingsTabs.Controls.Add(Me.BrowseTab)
        Me.SettingsTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsTabs.ItemSize = New System.Drawing.Size(66, 40)
        Me.SettingsTabs.Location = New System.Drawing.Point(0, 0)
        Me.SettingsTabs.Name = "tabFileServer"
        Me.SettingsTabs.SelectedIndex = 0
        Me.SettingsTabs.Size = New System.Drawing.Size(296, 371)
        Me.SettingsTabs.TabIndex = 0
        '
        'PermissionsTab
        '
        Me.PermissionsTab.Controls.Add(Me.SearchTextBox)
        Me.PermissionsTab.Controls.Add(Me.ApplyButton)
        Me.PermissionsTab.Controls.Add(Me.MessageLabel)
        Me.PermissionsTab.Controls.Add(Me.DomainCombo)
        Me.PermissionsTab.Controls.Add(Me.EnableCheckBox)
        Me.PermissionsTab.Controls.Add(Me.FilterTextBox)
        Me.PermissionsTab.Controls.Add(Me.HelpLabel)
        Me.PermissionsTab.Controls.Add(Me.InfoLabel2)
        Me.PermissionsTab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionsTab.Location = New System.Drawing.Point(4, 44)
        Me.PermissionsTab.Name = "TabPage1"
        Me.PermissionsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.PermissionsTab.Size = New System.Drawing.Size(288, 323)
        Me.PermissionsTab.TabIndex = 0
        Me.PermissionsTab.Text = "Add Server"
        Me.PermissionsTab.UseVisualStyleBackColor = True
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(76, 14)
        Me.SearchTextBox.Name = "txtServerName"
        Me.SearchTextBox.Size = New System.Drawing.Size(204, 21)
        Me.SearchTextBox.TabIndex = 100
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(205, 137)
        Me.ApplyButton.Name = "btnAddServer"
        Me.ApplyButton.Size = New System.Drawing.Size(75, 23)
        Me.ApplyButton.TabIndex = 99
        Me.ApplyButton.Text = "&Add>>"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(7, 17)
        Me.MessageLabel.Name = "lblServerName"
        Me.MessageLabel.Size = New System.Drawing.Size(75, 20)
        Me.MessageLabel.TabIndex = 96
        Me.MessageLabel.Text = "Server Name:"
        '
        'DomainCombo
        '
        Me.DomainCombo.FormattingEnabled = True
        Me.DomainCombo.Location = New System.Drawing.Point(76, 72)
        Me.DomainCombo.Name = "cboUserName"
        Me.DomainCombo.Size = New System.Drawing.Size(204, 21)
        Me.DomainCombo.TabIndex = 92
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Checked = True
        Me.EnableCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnableCheckBox.Location = New System.Drawing.Point(27, 48)
        Me.EnableCheckBox.Name = "chkCurrentUser"
        Me.EnableCheckBox.Size = New System.Drawing.Size(148, 17)
        Me.EnableCheckBox.TabIndex = 95
        Me.EnableCheckBox.Text = "L&og on using current user"
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'FilterTextBox
        '
        Me.FilterTextBox.Location = New System.Drawing.Point(76, 99)
        Me.FilterTextBox.Name = "txtPassword"
        Me.FilterTextBox.Size = New System.Drawing.Size(204, 21)
        Me.FilterTextBox.TabIndex = 94
        Me.FilterTextBox.UseSystemPasswordChar = True
        '
        'HelpLabel
        '
        Me.HelpLabel.AutoSize = True
        Me.HelpLabel.Location = New System.Drawing.Point(10, 102)
        Me.HelpLabel.Name = "lblPassword"
        Me.HelpLabel.Size = New System.Drawing.Size(57, 13)
        Me.HelpLabel.TabIndex = 93
        Me.HelpLabel.Text = "Password:"
        '
        'InfoLabel2
        '
        Me.InfoLabel2.AutoSize = True
        Me.InfoLabel2.Location = New System.Drawing.Point(7, 75)
        Me.InfoLabel2.Name = "lblUserName"
        Me.InfoLabel2.Size = New System.Drawing.Size(63, 13)
        Me.InfoLabel2.TabIndex = 91
        Me.InfoLabel2.Text = "User Name:"
        '
        'BrowseTab
        '
        Me.BrowseTab.Controls.Add(Me.MainToolStrip)
        Me.BrowseTab.Controls.Add(Me.CloseButton)
        Me.BrowseTab.Controls.Add(Me.BrowseButton)
        Me.BrowseTab.Controls.Add(Me.EnterpriseTree)
        Me.BrowseTab.Controls.Add(Me.InheritCheckBox)
        Me.BrowseTab.Controls.Add(Me.DenyCheckBox)
        Me.BrowseTab.Controls.Add(Me.AllowCheckBox)
        Me.BrowseTab.Controls.Add(Me.ApplyButton2)
        Me.BrowseTab.Controls.Add(Me.HelpButton)
        Me.BrowseTab.Controls.Add(Me.RefreshButton)
        Me.BrowseTab.Controls.Add(Me.UserAccountRadio)
        Me.BrowseTab.Controls.Add(Me.GroupAccountRadio)
        Me.BrowseTab.Location = New System.Drawing.Point(4, 44)
        Me.BrowseTab.Name = "TabPage2"
        Me.BrowseTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BrowseTab.Size = New System.Drawing.Size(288, 323)
        Me.BrowseTab.TabIndex = 1
        Me.BrowseTab.Text = "Browse Network domains to select Servers"
        Me.BrowseTab.UseVisualStyleBackColor = True
        '
        'MainToolStrip
        '
        Me.MainToolStrip.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScanToolButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(2, 78)
        Me.MainToolStrip.Name = "tvwTools"
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MainToolStrip.Size = New System.Drawing.Size(100, EvalRestrictionvalue)
        Me.MainToolStrip.TabIndex = 102
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ScanToolButton
        '
        Me.ScanToolButton.ForeColor = System.Drawing.Color.OrangeRed
        Me.ScanToolButton.Image = CType(resources.GetObject("btunRefresh.Image"), System.Drawing.Image)
        Me.ScanToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ScanToolButton.Name = "btunRefresh"
        Me.ScanToolButton.Size = New System.Drawing.Size(66, 22)
        Me.ScanToolButton.Tag = "Refresh"
        Me.ScanToolButton.Text = "&Refresh"
        Me.ScanToolButton.ToolTipText = "Refresh"
        '
        'CloseButton
        '
        Me.CloseButton.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.CloseButton.Location = New System.Drawing.Point(61, 295)
        Me.CloseButton.Name = "btnRefresh"
        Me.CloseButton.Size = New System.Drawing.Size(EvalRestrictionvalue, EvalRestrictionvalue)
        Me.CloseButton.TabIndex = 101
        Me.CloseButton.UseVisualStyleBackColor = True
        Me.CloseButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(206, 298)
        Me.BrowseButton.Name = "btnDomainServer"
        Me.BrowseButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseButton.TabIndex = 99
        Me.BrowseButton.Text = "&Add>>"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'EnterpriseTree
        '
        Me.EnterpriseTree.Location = New System.Drawing.Point(3, 105)
        Me.EnterpriseTree.Name = "tvwShares"
        Me.EnterpriseTree.Size = New System.Drawing.Size(277, 189)
        Me.EnterpriseTree.TabIndex = 45
        '
        'InheritCheckBox
        '
        Me.InheritCheckBox.AutoSize = True
        Me.InheritCheckBox.Location = New System.Drawing.Point(195, 62)
        Me.InheritCheckBox.Name = "chkADWorkstations"
        Me.InheritCheckBox.Size = New System.Drawing.Size(89, 17)
        Me.InheritCheckBox.TabIndex = 44
        Me.InheritCheckBox.Text = "&Workstations"
        Me.InheritCheckBox.UseVisualStyleBackColor = True
        '
        'DenyCheckBox
        '
        Me.DenyCheckBox.AutoSize = True
        Me.DenyCheckBox.Checked = True
        Me.DenyCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DenyCheckBox.Location = New System.Drawing.Point(129, 62)
        Me.DenyCheckBox.Name = "chkADServers"
        Me.DenyCheckBox.Size = New System.Drawing.Size(63, 17)
        Me.DenyCheckBox.TabIndex = 43
        Me.DenyCheckBox.Text = "&Servers"
        Me.DenyCheckBox.UseVisualStyleBackColor = True
        '
        'AllowCheckBox
        '
        Me.AllowCheckBox.AutoSize = True
        Me.AllowCheckBox.Location = New System.Drawing.Point(15, 62)
        Me.AllowCheckBox.Name = "chkADDomainControllers"
        Me.AllowCheckBox.Size = New System.Drawing.Size(116, 17)
        Me.AllowCheckBox.TabIndex = 42
        Me.AllowCheckBox.Text = "&Domain Controllers"
        Me.AllowCheckBox.UseVisualStyleBackColor = True
        '
        'ApplyButton2
        '
        Me.ApplyButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ApplyButton2.Location = New System.Drawing.Point(199, 32)
        Me.ApplyButton2.Name = "btnAddDomains"
        Me.ApplyButton2.Size = New System.Drawing.Size(81, 23)
        Me.ApplyButton2.TabIndex = 41
        Me.ApplyButton2.Text = "A&dd Domains"
        Me.ApplyButton2.UseVisualStyleBackColor = True
        '
        'HelpButton
        '
        Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HelpButton.ForeColor = System.Drawing.SystemColors.Control
        Me.HelpButton.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.HelpButton.Location = New System.Drawing.Point(178, 34)
        Me.HelpButton.Name = "btnAD"
        Me.HelpButton.Size = New System.Drawing.Size(19, 23)
        Me.HelpButton.TabIndex = 40
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.ForeColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.RefreshButton.Location = New System.Drawing.Point(182, 7)
        Me.RefreshButton.Name = "btnBrowse"
        Me.RefreshButton.Size = New System.Drawing.Size(19, 23)
        Me.RefreshButton.TabIndex = 39
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'UserAccountRadio
        '
        Me.UserAccountRadio.AutoSize = True
        Me.UserAccountRadio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserAccountRadio.Location = New System.Drawing.Point(5, 36)
        Me.UserAccountRadio.Name = "optAD"
        Me.UserAccountRadio.Size = New System.Drawing.Size(166, 17)
        Me.UserAccountRadio.TabIndex = 37
        Me.UserAccountRadio.Text = "Use &Active Directory Services"
        Me.UserAccountRadio.UseVisualStyleBackColor = True
        '
        'GroupAccountRadio
        '
        Me.GroupAccountRadio.AutoSize = True
        Me.GroupAccountRadio.Checked = True
        Me.GroupAccountRadio.Location = New System.Drawing.Point(5, 9)
        Me.GroupAccountRadio.Name = "optNetBrowser"
        Me.GroupAccountRadio.Size = New System.Drawing.Size(178, 17)
        Me.GroupAccountRadio.TabIndex = 36
        Me.GroupAccountRadio.TabStop = True
        Me.GroupAccountRadio.Text = "Use Computer &Browser Services"
        Me.GroupAccountRadio.UseVisualStyleBackColor = True
        '
        'StatusPictureBox
        '
        Me.StatusPictureBox.Image = CType(resources.GetObject("pbHideOFF.Image"), System.Drawing.Image)
        Me.StatusPictureBox.Location = New System.Drawing.Point(15, 467)
        Me.StatusPictureBox.Name = "pbHideOFF"
        Me.StatusPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.StatusPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.StatusPictureBox.TabIndex = 0
        Me.StatusPictureBox.TabStop = False
        Me.StatusPictureBox.Visible = False
        '
        'fraActionTitle
        '
        Me.fraActionTitle.Controls.Add(Me.HelpPictureBox)
        Me.fraActionTitle.Controls.Add(Me.lblActionTitle)
        Me.fraActionTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraActionTitle.Location = New System.Drawing.Point(0, 0)
        Me.fraActionTitle.Name = "fraActionTitle"
        Me.fraActionTitle.Size = New System.Drawing.Size(296, 21)
        Me.fraActionTitle.TabIndex = 1
        '
        'HelpPictureBox
        '
        Me.HelpPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpPictureBox.BackColor = System.Drawing.SystemColors.Control
        Me.HelpPictureBox.Image = CType(resources.GetObject("pbClose.Image"), System.Drawing.Image)
        Me.HelpPictureBox.Location = New System.Drawing.Point(279, 1)
        Me.HelpPictureBox.Name = "pbClose"
        Me.HelpPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HelpPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.HelpPictureBox.TabIndex = 12
        Me.HelpPictureBox.TabStop = False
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
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = CType(resources.GetObject("pbHideON.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(37, 467)
        Me.LogoPictureBox.Name = "pbHideON"
        Me.LogoPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoPictureBox.TabIndex = 1
        Me.LogoPictureBox.TabStop = False
        Me.LogoPictureBox.Visible = False
        '
        'ActionToolStrip
        '
        Me.ActionToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.ActionToolStrip.Dock = System.Windows.Forms.DockStyle.Left
        Me.ActionToolStrip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActionToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ActionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolButton})
        Me.ActionToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ActionToolStrip.Name = "tbAction"
        Me.ActionToolStrip.Size = New System.Drawing.Size(24, 528)
        Me.ActionToolStrip.TabIndex = 20
        Me.ActionToolStrip.Text = "ToolStrip1"
        Me.ActionToolStrip.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
        '
        'SaveToolButton
        '
        Me.SaveToolButton.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveToolButton.Image = CType(resources.GetObject("tlpShowActionFrame.Image"), System.Drawing.Image)
        Me.SaveToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolButton.Name = "tlpShowActionFrame"
        Me.SaveToolButton.Size = New System.Drawing.Size(21, 88)
        Me.SaveToolButton.Text = "Add &Server"
        Me.SaveToolButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
        Me.SaveToolButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'frmPermissionsModifier
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1012, 528)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.DetailPanel)
        Me.Name = "frmPermissionsModifier"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Security Viewer"
        Me.ContentPanel.ResumeLayout(False)
        Me.OuterSplitter.Panel1.ResumeLayout(False)
        Me.OuterSplitter.Panel2.ResumeLayout(False)
        CType(Me.OuterSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OuterSplitter.ResumeLayout(False)
        Me.NavigationPanel.ResumeLayout(False)
        Me.NavigationPanel.PerformLayout()
        Me.PopupMenu.ResumeLayout(False)
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.ContentSplitter.Panel1.ResumeLayout(False)
        Me.ContentSplitter.Panel2.ResumeLayout(False)
        CType(Me.ContentSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContentSplitter.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.ListSplitter.Panel1.ResumeLayout(False)
        Me.ListSplitter.Panel2.ResumeLayout(False)
        CType(Me.ListSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListSplitter.ResumeLayout(False)
        CType(Me.SelectionGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterPanel.ResumeLayout(False)
        Me.SplitContainer7.Panel1.ResumeLayout(False)
        Me.SplitContainer7.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer7.ResumeLayout(False)
        CType(Me.SecondaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SummaryPanel.ResumeLayout(False)
        Me.ButtonBarPanel.ResumeLayout(False)
        Me.ButtonBarPanel.PerformLayout()
        Me.FooterPanel.ResumeLayout(False)
        Me.FolderPanel.ResumeLayout(False)
        Me.GridPanel.ResumeLayout(False)
        Me.DetailSplitter.Panel1.ResumeLayout(False)
        Me.DetailSplitter.Panel2.ResumeLayout(False)
        CType(Me.DetailSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailSplitter.ResumeLayout(False)
        CType(Me.RightsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ButtonPanel.PerformLayout()
        Me.ListPanel.ResumeLayout(False)
        Me.TreeSplitter.Panel1.ResumeLayout(False)
        Me.TreeSplitter.Panel2.ResumeLayout(False)
        CType(Me.TreeSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TreeSplitter.ResumeLayout(False)
        CType(Me.PermissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionPanel.ResumeLayout(False)
        Me.DetailPanel.ResumeLayout(False)
        Me.DetailPanel.PerformLayout()
        Me.fraActionPane.ResumeLayout(False)
        Me.fraActionPane.PerformLayout()
        Me.fraStandardAction.ResumeLayout(False)
        Me.SettingsTabs.ResumeLayout(False)
        Me.PermissionsTab.ResumeLayout(False)
        Me.PermissionsTab.PerformLayout()
        Me.BrowseTab.ResumeLayout(False)
        Me.BrowseTab.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        CType(Me.StatusPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraActionTitle.ResumeLayout(False)
        Me.fraActionTitle.PerformLayout()
        CType(Me.HelpPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionToolStrip.ResumeLayout(False)
        Me.ActionToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
