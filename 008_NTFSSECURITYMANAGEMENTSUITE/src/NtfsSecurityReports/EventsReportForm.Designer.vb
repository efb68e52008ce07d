Imports System.ComponentModel

Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventsReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EventsReportForm))
        Me.EventViewerBanner = New System.Windows.Forms.ToolStrip()
        Me.PaneCloseButton = New System.Windows.Forms.ToolStripButton()
        Me.BannerLabel = New System.Windows.Forms.ToolStripLabel()
        Me.EventInfoText = New System.Windows.Forms.RichTextBox()
        Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.ComputerTextBox = New System.Windows.Forms.TextBox()
        Me.UserTextBox = New System.Windows.Forms.TextBox()
        Me.TypeTextBox = New System.Windows.Forms.TextBox()
        Me.EventIdTextBox = New System.Windows.Forms.TextBox()
        Me.CategoryTextBox = New System.Windows.Forms.TextBox()
        Me.SourceTextBox = New System.Windows.Forms.TextBox()
        Me.DateTimeTextBox = New System.Windows.Forms.TextBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.UserLabel = New System.Windows.Forms.Label()
        Me.ComputerLabel = New System.Windows.Forms.Label()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ReportSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.RightPane = New System.Windows.Forms.Panel()
        Me.ReportInfoPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportStatus = New System.Windows.Forms.Label()
        Me.lblReportTimeStamp = New System.Windows.Forms.Label()
        Me.ReportFilterStatusLabel = New System.Windows.Forms.Label()
        Me.ReportPanel = New System.Windows.Forms.Panel()
        Me.ReportSplitter = New System.Windows.Forms.Splitter()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.ReportNameBar = New System.Windows.Forms.Panel()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.fraFilter = New System.Windows.Forms.Panel()
        Me.AdvancedFilterPanel = New System.Windows.Forms.Panel()
        Me.AdvancedFilterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.tbrAdvFilter = New System.Windows.Forms.ToolStrip()
        Me.newfilter = New System.Windows.Forms.ToolStripButton()
        Me.FirstFilterSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editfilter = New System.Windows.Forms.ToolStripButton()
        Me.SecondFilterSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deletefilter = New System.Windows.Forms.ToolStripButton()
        Me.lblSavedFilters = New System.Windows.Forms.Label()
        Me.cboAdvancedFilters = New System.Windows.Forms.ComboBox()
        Me.cmdApplyAdvFilter = New System.Windows.Forms.Button()
        Me.cmdClearQuickFilter = New System.Windows.Forms.Button()
        Me.cmdApplyQuickFilter = New System.Windows.Forms.Button()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.lblQuickFilter = New System.Windows.Forms.Label()
        Me.EventIdLabel = New System.Windows.Forms.Label()
        Me.EventDetailsPanel = New System.Windows.Forms.Panel()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.CategoryLabel = New System.Windows.Forms.Label()
        Me.SourceLabel = New System.Windows.Forms.Label()
        Me.DateTimeLabel = New System.Windows.Forms.Label()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.FindSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.FindTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.ReportsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Export = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.FindDataButton = New System.Windows.Forms.ToolStripButton()
        Me.fraEventViewer = New System.Windows.Forms.Panel()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EventViewerBanner.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        CType(Me.ReportSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportSplitContainer.Panel1.SuspendLayout()
        Me.ReportSplitContainer.Panel2.SuspendLayout()
        Me.ReportSplitContainer.SuspendLayout()
        Me.RightPane.SuspendLayout()
        Me.ReportInfoPanel.SuspendLayout()
        Me.ReportPanel.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.ReportNameBar.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        Me.AdvancedFilterPanel.SuspendLayout()
        Me.AdvancedFilterLayout.SuspendLayout()
        Me.tbrAdvFilter.SuspendLayout()
        Me.EventDetailsPanel.SuspendLayout()
        Me.ReportsToolStrip.SuspendLayout()
        Me.fraEventViewer.SuspendLayout()
        Me.ContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'EventViewerBanner
        '
        Me.EventViewerBanner.AutoSize = False
        Me.EventViewerBanner.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.EventViewerBanner.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PaneCloseButton, Me.BannerLabel})
        Me.EventViewerBanner.Location = New System.Drawing.Point(0, 0)
        Me.EventViewerBanner.Name = "EventViewerBanner"
        Me.EventViewerBanner.Size = New System.Drawing.Size(910, 18)
        Me.EventViewerBanner.TabIndex = 9
        Me.EventViewerBanner.Text = "ToolStrip2"
        '
        'PaneCloseButton
        '
        Me.PaneCloseButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PaneCloseButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PaneCloseButton.Image = CType(resources.GetObject("cmdEventViewerPaneClose.Image"), System.Drawing.Image)
        Me.PaneCloseButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PaneCloseButton.Name = "cmdEventViewerPaneClose"
        Me.PaneCloseButton.Size = New System.Drawing.Size(23, 15)
        Me.PaneCloseButton.Text = "Close"
        '
        'BannerLabel
        '
        Me.BannerLabel.Name = "lblEvenrViwerPAneHEaser"
        Me.BannerLabel.Size = New System.Drawing.Size(129, 15)
        Me.BannerLabel.Text = "Event Viewer Reference"
        '
        'EventInfoText
        '
        Me.EventInfoText.BackColor = System.Drawing.SystemColors.Control
        Me.EventInfoText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventInfoText.Location = New System.Drawing.Point(0, 0)
        Me.EventInfoText.Name = "rtxtEVInfo"
        Me.EventInfoText.ReadOnly = True
        Me.EventInfoText.Size = New System.Drawing.Size(910, 138)
        Me.EventInfoText.TabIndex = 6
        Me.EventInfoText.Text = "No data available"
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionTextBox.Location = New System.Drawing.Point(93, 75)
        Me.DescriptionTextBox.Multiline = True
        Me.DescriptionTextBox.Name = "txtDescription"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionTextBox.Size = New System.Drawing.Size(767, 47)
        Me.DescriptionTextBox.TabIndex = 15
        '
        'ComputerTextBox
        '
        Me.ComputerTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ComputerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ComputerTextBox.Location = New System.Drawing.Point(93, 52)
        Me.ComputerTextBox.Name = "txtComputer"
        Me.ComputerTextBox.ReadOnly = True
        Me.ComputerTextBox.Size = New System.Drawing.Size(152, 13)
        Me.ComputerTextBox.TabIndex = 14
        '
        'UserTextBox
        '
        Me.UserTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.UserTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UserTextBox.Location = New System.Drawing.Point(514, 31)
        Me.UserTextBox.Name = "txtUser"
        Me.UserTextBox.ReadOnly = True
        Me.UserTextBox.Size = New System.Drawing.Size(100, 13)
        Me.UserTextBox.TabIndex = 13
        '
        'TypeTextBox
        '
        Me.TypeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.TypeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TypeTextBox.Location = New System.Drawing.Point(312, 30)
        Me.TypeTextBox.Name = "txtType"
        Me.TypeTextBox.ReadOnly = True
        Me.TypeTextBox.Size = New System.Drawing.Size(130, 13)
        Me.TypeTextBox.TabIndex = 12
        '
        'EventIdTextBox
        '
        Me.EventIdTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventIdTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EventIdTextBox.Location = New System.Drawing.Point(93, 30)
        Me.EventIdTextBox.Name = "txtEventID"
        Me.EventIdTextBox.ReadOnly = True
        Me.EventIdTextBox.Size = New System.Drawing.Size(152, 13)
        Me.EventIdTextBox.TabIndex = 11
        '
        'CategoryTextBox
        '
        Me.CategoryTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.CategoryTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CategoryTextBox.Location = New System.Drawing.Point(514, 4)
        Me.CategoryTextBox.Name = "txtCategory"
        Me.CategoryTextBox.ReadOnly = True
        Me.CategoryTextBox.Size = New System.Drawing.Size(100, 13)
        Me.CategoryTextBox.TabIndex = 10
        '
        'SourceTextBox
        '
        Me.SourceTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.SourceTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SourceTextBox.Location = New System.Drawing.Point(312, 1)
        Me.SourceTextBox.Name = "txtSource"
        Me.SourceTextBox.ReadOnly = True
        Me.SourceTextBox.Size = New System.Drawing.Size(130, 13)
        Me.SourceTextBox.TabIndex = 9
        '
        'DateTimeTextBox
        '
        Me.DateTimeTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.DateTimeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DateTimeTextBox.Location = New System.Drawing.Point(93, 1)
        Me.DateTimeTextBox.Name = "txtDateTime"
        Me.DateTimeTextBox.ReadOnly = True
        Me.DateTimeTextBox.Size = New System.Drawing.Size(152, 13)
        Me.DateTimeTextBox.TabIndex = 8
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(15, 75)
        Me.DescriptionLabel.Name = "Label10"
        Me.DescriptionLabel.Size = New System.Drawing.Size(77, 13)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = "Description :"
        '
        'UserLabel
        '
        Me.UserLabel.AutoSize = True
        Me.UserLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserLabel.Location = New System.Drawing.Point(448, 30)
        Me.UserLabel.Name = "Label8"
        Me.UserLabel.Size = New System.Drawing.Size(39, 13)
        Me.UserLabel.TabIndex = 5
        Me.UserLabel.Text = "User :"
        '
        'ComputerLabel
        '
        Me.ComputerLabel.AutoSize = True
        Me.ComputerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComputerLabel.Location = New System.Drawing.Point(15, 52)
        Me.ComputerLabel.Name = "Label9"
        Me.ComputerLabel.Size = New System.Drawing.Size(69, 13)
        Me.ComputerLabel.TabIndex = 6
        Me.ComputerLabel.Text = "Computer :"
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.ReportSplitContainer)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 28)
        Me.MainPanel.Name = "mainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(914, 364)
        Me.MainPanel.TabIndex = 47
        '
        'ReportSplitContainer
        '
        Me.ReportSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.ReportSplitContainer.IsSplitterFixed = True
        Me.ReportSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ReportSplitContainer.Name = "SplitContainer"
        Me.ReportSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ReportSplitContainer.Panel1
        '
        Me.ReportSplitContainer.Panel1.Controls.Add(Me.RightPane)
        '
        'ReportSplitContainer.Panel2
        '
        Me.ReportSplitContainer.Panel2.Controls.Add(Me.fraFilter)
        Me.ReportSplitContainer.Size = New System.Drawing.Size(914, 364)
        Me.ReportSplitContainer.SplitterDistance = 304
        Me.ReportSplitContainer.TabIndex = 42
        '
        'RightPane
        '
        Me.RightPane.Controls.Add(Me.ReportInfoPanel)
        Me.RightPane.Controls.Add(Me.ReportPanel)
        Me.RightPane.Controls.Add(Me.ReportNameBar)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(0, 0)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(914, 304)
        Me.RightPane.TabIndex = 46
        '
        'ReportInfoPanel
        '
        Me.ReportInfoPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ReportInfoPanel.ColumnCount = 3
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.ReportInfoPanel.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.ReportInfoPanel.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.ReportInfoPanel.Controls.Add(Me.ReportFilterStatusLabel, 2, 0)
        Me.ReportInfoPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportInfoPanel.Location = New System.Drawing.Point(0, 32)
        Me.ReportInfoPanel.Name = "fraReportInfoDisplayPanel"
        Me.ReportInfoPanel.RowCount = 1
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportInfoPanel.Size = New System.Drawing.Size(914, 19)
        Me.ReportInfoPanel.TabIndex = 6
        '
        'lblReportStatus
        '
        Me.lblReportStatus.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportStatus.Location = New System.Drawing.Point(324, 2)
        Me.lblReportStatus.Name = "lblReportStatus"
        Me.lblReportStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportStatus.Size = New System.Drawing.Size(265, 15)
        Me.lblReportStatus.TabIndex = 1
        Me.lblReportStatus.Text = "Status: "
        '
        'lblReportTimeStamp
        '
        Me.lblReportTimeStamp.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportTimeStamp.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportTimeStamp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportTimeStamp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportTimeStamp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportTimeStamp.Location = New System.Drawing.Point(5, 2)
        Me.lblReportTimeStamp.Name = "lblReportTimeStamp"
        Me.lblReportTimeStamp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportTimeStamp.Size = New System.Drawing.Size(311, 15)
        Me.lblReportTimeStamp.TabIndex = 0
        Me.lblReportTimeStamp.Text = "Generated on:"
        '
        'ReportFilterStatusLabel
        '
        Me.ReportFilterStatusLabel.AutoSize = True
        Me.ReportFilterStatusLabel.BackColor = System.Drawing.SystemColors.Info
        Me.ReportFilterStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportFilterStatusLabel.Location = New System.Drawing.Point(597, 2)
        Me.ReportFilterStatusLabel.Name = "lblReportFilterStatus"
        Me.ReportFilterStatusLabel.Size = New System.Drawing.Size(312, 15)
        Me.ReportFilterStatusLabel.TabIndex = 3
        Me.ReportFilterStatusLabel.Text = "Filter:"
        '
        'ReportPanel
        '
        Me.ReportPanel.Controls.Add(Me.ReportSplitter)
        Me.ReportPanel.Controls.Add(Me.grdReportData)
        Me.ReportPanel.Controls.Add(Me.tabReportTabs1)
        Me.ReportPanel.Controls.Add(Me.fraDescriptionPanel)
        Me.ReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportPanel.Location = New System.Drawing.Point(0, 32)
        Me.ReportPanel.Name = "fraReport"
        Me.ReportPanel.Size = New System.Drawing.Size(914, 272)
        Me.ReportPanel.TabIndex = 48
        '
        'ReportSplitter
        '
        Me.ReportSplitter.Location = New System.Drawing.Point(0, 0)
        Me.ReportSplitter.Name = "Splitter1"
        Me.ReportSplitter.Size = New System.Drawing.Size(1, 272)
        Me.ReportSplitter.TabIndex = 5
        Me.ReportSplitter.TabStop = False
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdReportData.Location = New System.Drawing.Point(3, 20)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdReportData.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdReportData.RowHeadersWidth = 13
        Me.grdReportData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdReportData.Size = New System.Drawing.Size(909, 252)
        Me.grdReportData.TabIndex = 2
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 20)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(911, 249)
        Me.tabReportTabs1.TabIndex = 0
        '
        'fraDescriptionPanel
        '
        Me.fraDescriptionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDescriptionPanel.BackColor = System.Drawing.SystemColors.Control
        Me.fraDescriptionPanel.Controls.Add(Me.lblDescription)
        Me.fraDescriptionPanel.Location = New System.Drawing.Point(5, 5)
        Me.fraDescriptionPanel.Name = "fraDescriptionPanel"
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(905, 261)
        Me.fraDescriptionPanel.TabIndex = 4
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(905, 261)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Select...' button and select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ReportNameBar
        '
        Me.ReportNameBar.Controls.Add(Me.ReportNameTextBox)
        Me.ReportNameBar.Controls.Add(Me.lblReportName)
        Me.ReportNameBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportNameBar.Location = New System.Drawing.Point(0, 0)
        Me.ReportNameBar.Name = "fraDescription"
        Me.ReportNameBar.Size = New System.Drawing.Size(914, 32)
        Me.ReportNameBar.TabIndex = 47
        '
        'ReportNameTextBox
        '
        Me.ReportNameTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportNameTextBox.Location = New System.Drawing.Point(95, 7)
        Me.ReportNameTextBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ReportNameTextBox.Name = "txtReportName"
        Me.ReportNameTextBox.ReadOnly = True
        Me.ReportNameTextBox.Size = New System.Drawing.Size(322, 20)
        Me.ReportNameTextBox.TabIndex = 18
        Me.ReportNameTextBox.Text = "Report Name"
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportName.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportName.Location = New System.Drawing.Point(6, 9)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportName.Size = New System.Drawing.Size(87, 15)
        Me.lblReportName.TabIndex = 17
        Me.lblReportName.Text = "Report Name: "
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'fraFilter
        '
        Me.fraFilter.AllowDrop = True
        Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
        Me.fraFilter.Controls.Add(Me.AdvancedFilterPanel)
        Me.fraFilter.Controls.Add(Me.cmdClearQuickFilter)
        Me.fraFilter.Controls.Add(Me.cmdApplyQuickFilter)
        Me.fraFilter.Controls.Add(Me.txtValue)
        Me.fraFilter.Controls.Add(Me.cboOperator)
        Me.fraFilter.Controls.Add(Me.cboField)
        Me.fraFilter.Controls.Add(Me.lblQuickFilter)
        Me.fraFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFilter.Location = New System.Drawing.Point(0, 0)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFilter.Size = New System.Drawing.Size(914, 56)
        Me.fraFilter.TabIndex = 33
        '
        'AdvancedFilterPanel
        '
        Me.AdvancedFilterPanel.Controls.Add(Me.AdvancedFilterLayout)
        Me.AdvancedFilterPanel.Controls.Add(Me.lblSavedFilters)
        Me.AdvancedFilterPanel.Controls.Add(Me.cboAdvancedFilters)
        Me.AdvancedFilterPanel.Controls.Add(Me.cmdApplyAdvFilter)
        Me.AdvancedFilterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AdvancedFilterPanel.Location = New System.Drawing.Point(0, 27)
        Me.AdvancedFilterPanel.Name = "fraAdvancedFilter"
        Me.AdvancedFilterPanel.Size = New System.Drawing.Size(914, 29)
        Me.AdvancedFilterPanel.TabIndex = 29
        '
        'AdvancedFilterLayout
        '
        Me.AdvancedFilterLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.AdvancedFilterLayout.ColumnCount = 1
        Me.AdvancedFilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AdvancedFilterLayout.Controls.Add(Me.tbrAdvFilter, 0, 0)
        Me.AdvancedFilterLayout.Location = New System.Drawing.Point(369, 0)
        Me.AdvancedFilterLayout.Name = "tlpAdvFilter"
        Me.AdvancedFilterLayout.RowCount = 1
        Me.AdvancedFilterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AdvancedFilterLayout.Size = New System.Drawing.Size(90, 28)
        Me.AdvancedFilterLayout.TabIndex = 19
        '
        'tbrAdvFilter
        '
        Me.tbrAdvFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrAdvFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newfilter, Me.FirstFilterSeparator, Me.editfilter, Me.SecondFilterSeparator, Me.deletefilter})
        Me.tbrAdvFilter.Location = New System.Drawing.Point(2, 2)
        Me.tbrAdvFilter.Name = "tbrAdvFilter"
        Me.tbrAdvFilter.Size = New System.Drawing.Size(86, 24)
        Me.tbrAdvFilter.TabIndex = 11
        Me.tbrAdvFilter.Tag = ""
        '
        'newfilter
        '
        Me.newfilter.AutoSize = False
        Me.newfilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.newfilter.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.newfilter.Name = "newfilter"
        Me.newfilter.Size = New System.Drawing.Size(24, 22)
        Me.newfilter.Tag = "filter"
        Me.newfilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.newfilter.ToolTipText = "New Filter"
        '
        'FirstFilterSeparator
        '
        Me.FirstFilterSeparator.Name = "ToolStripSeparator5"
        Me.FirstFilterSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'editfilter
        '
        Me.editfilter.AutoSize = False
        Me.editfilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.editfilter.Name = "editfilter"
        Me.editfilter.Size = New System.Drawing.Size(24, 22)
        Me.editfilter.Tag = "editfilter"
        Me.editfilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.editfilter.ToolTipText = "Edit Filter"
        '
        'SecondFilterSeparator
        '
        Me.SecondFilterSeparator.Name = "ToolStripSeparator7"
        Me.SecondFilterSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'deletefilter
        '
        Me.deletefilter.AutoSize = False
        Me.deletefilter.Name = "deletefilter"
        Me.deletefilter.Size = New System.Drawing.Size(24, 22)
        Me.deletefilter.Tag = "deletefilter"
        Me.deletefilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.deletefilter.ToolTipText = "Delete Filter"
        '
        'lblSavedFilters
        '
        Me.lblSavedFilters.BackColor = System.Drawing.SystemColors.Control
        Me.lblSavedFilters.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSavedFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSavedFilters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSavedFilters.Location = New System.Drawing.Point(6, 6)
        Me.lblSavedFilters.Name = "lblSavedFilters"
        Me.lblSavedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSavedFilters.Size = New System.Drawing.Size(89, 19)
        Me.lblSavedFilters.TabIndex = 18
        Me.lblSavedFilters.Text = "Advanced Filters:"
        '
        'cboAdvancedFilters
        '
        Me.cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window
        Me.cboAdvancedFilters.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboAdvancedFilters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAdvancedFilters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboAdvancedFilters.Location = New System.Drawing.Point(96, 4)
        Me.cboAdvancedFilters.Name = "cboAdvancedFilters"
        Me.cboAdvancedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboAdvancedFilters.Size = New System.Drawing.Size(235, 21)
        Me.cboAdvancedFilters.TabIndex = 8
        '
        'cmdApplyAdvFilter
        '
        Me.cmdApplyAdvFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyAdvFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyAdvFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyAdvFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyAdvFilter.Image = CType(resources.GetObject("cmdApplyAdvFilter.Image"), System.Drawing.Image)
        Me.cmdApplyAdvFilter.Location = New System.Drawing.Point(337, 4)
        Me.cmdApplyAdvFilter.Name = "cmdApplyAdvFilter"
        Me.cmdApplyAdvFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyAdvFilter.Size = New System.Drawing.Size(26, 23)
        Me.cmdApplyAdvFilter.TabIndex = 9
        Me.cmdApplyAdvFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdApplyAdvFilter.UseVisualStyleBackColor = False
        '
        'cmdClearQuickFilter
        '
        Me.cmdClearQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClearQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClearQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClearQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClearQuickFilter.Image = CType(resources.GetObject("cmdClearQuickFilter.Image"), System.Drawing.Image)
        Me.cmdClearQuickFilter.Location = New System.Drawing.Point(485, 4)
        Me.cmdClearQuickFilter.Name = "cmdClearQuickFilter"
        Me.cmdClearQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClearQuickFilter.Size = New System.Drawing.Size(26, 22)
        Me.cmdClearQuickFilter.TabIndex = 7
        Me.cmdClearQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdClearQuickFilter.UseVisualStyleBackColor = False
        '
        'cmdApplyQuickFilter
        '
        Me.cmdApplyQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyQuickFilter.Image = CType(resources.GetObject("cmdApplyQuickFilter.Image"), System.Drawing.Image)
        Me.cmdApplyQuickFilter.Location = New System.Drawing.Point(459, 4)
        Me.cmdApplyQuickFilter.Name = "cmdApplyQuickFilter"
        Me.cmdApplyQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyQuickFilter.Size = New System.Drawing.Size(26, 22)
        Me.cmdApplyQuickFilter.TabIndex = 6
        Me.cmdApplyQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdApplyQuickFilter.UseVisualStyleBackColor = False
        '
        'txtValue
        '
        Me.txtValue.AcceptsReturn = True
        Me.txtValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValue.Enabled = False
        Me.txtValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValue.Location = New System.Drawing.Point(337, 4)
        Me.txtValue.MaxLength = 0
        Me.txtValue.Name = "txtValue"
        Me.txtValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtValue.Size = New System.Drawing.Size(119, 20)
        Me.txtValue.TabIndex = 5
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(276, 4)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(55, 21)
        Me.cboOperator.TabIndex = 4
        '
        'cboField
        '
        Me.cboField.BackColor = System.Drawing.SystemColors.Window
        Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboField.Location = New System.Drawing.Point(96, 4)
        Me.cboField.Name = "cboField"
        Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboField.Size = New System.Drawing.Size(177, 21)
        Me.cboField.TabIndex = 3
        '
        'lblQuickFilter
        '
        Me.lblQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.lblQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblQuickFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblQuickFilter.Location = New System.Drawing.Point(15, 10)
        Me.lblQuickFilter.Name = "lblQuickFilter"
        Me.lblQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblQuickFilter.Size = New System.Drawing.Size(80, 15)
        Me.lblQuickFilter.TabIndex = 17
        Me.lblQuickFilter.Text = "Quick Filter:"
        Me.lblQuickFilter.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'EventIdLabel
        '
        Me.EventIdLabel.AutoSize = True
        Me.EventIdLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EventIdLabel.Location = New System.Drawing.Point(15, 31)
        Me.EventIdLabel.Name = "Label7"
        Me.EventIdLabel.Size = New System.Drawing.Size(61, 13)
        Me.EventIdLabel.TabIndex = 4
        Me.EventIdLabel.Text = "Event ID :"
        '
        'EventDetailsPanel
        '
        Me.EventDetailsPanel.Controls.Add(Me.EventInfoText)
        Me.EventDetailsPanel.Controls.Add(Me.DescriptionTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.ComputerTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.UserTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.TypeTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.EventIdTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.CategoryTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.SourceTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.DateTimeTextBox)
        Me.EventDetailsPanel.Controls.Add(Me.DescriptionLabel)
        Me.EventDetailsPanel.Controls.Add(Me.ComputerLabel)
        Me.EventDetailsPanel.Controls.Add(Me.UserLabel)
        Me.EventDetailsPanel.Controls.Add(Me.EventIdLabel)
        Me.EventDetailsPanel.Controls.Add(Me.TypeLabel)
        Me.EventDetailsPanel.Controls.Add(Me.CategoryLabel)
        Me.EventDetailsPanel.Controls.Add(Me.SourceLabel)
        Me.EventDetailsPanel.Controls.Add(Me.DateTimeLabel)
        Me.EventDetailsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventDetailsPanel.Location = New System.Drawing.Point(0, 18)
        Me.EventDetailsPanel.Name = "fraEventDetails"
        Me.EventDetailsPanel.Size = New System.Drawing.Size(910, 138)
        Me.EventDetailsPanel.TabIndex = 11
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TypeLabel.Location = New System.Drawing.Point(262, 30)
        Me.TypeLabel.Name = "Label6"
        Me.TypeLabel.Size = New System.Drawing.Size(41, 13)
        Me.TypeLabel.TabIndex = 3
        Me.TypeLabel.Text = "Type :"
        '
        'CategoryLabel
        '
        Me.CategoryLabel.AutoSize = True
        Me.CategoryLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CategoryLabel.Location = New System.Drawing.Point(448, 4)
        Me.CategoryLabel.Name = "Label5"
        Me.CategoryLabel.Size = New System.Drawing.Size(65, 13)
        Me.CategoryLabel.TabIndex = 2
        Me.CategoryLabel.Text = "Category :"
        '
        'SourceLabel
        '
        Me.SourceLabel.AutoSize = True
        Me.SourceLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SourceLabel.Location = New System.Drawing.Point(260, 1)
        Me.SourceLabel.Name = "Label4"
        Me.SourceLabel.Size = New System.Drawing.Size(52, 13)
        Me.SourceLabel.TabIndex = 1
        Me.SourceLabel.Text = "Source :"
        '
        'DateTimeLabel
        '
        Me.DateTimeLabel.AutoSize = True
        Me.DateTimeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimeLabel.Location = New System.Drawing.Point(15, 4)
        Me.DateTimeLabel.Name = "Label3"
        Me.DateTimeLabel.Size = New System.Drawing.Size(71, 13)
        Me.DateTimeLabel.TabIndex = 0
        Me.DateTimeLabel.Text = "Date Time :"
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "tbrFindLabel"
        Me.FindLabel.Size = New System.Drawing.Size(30, 25)
        Me.FindLabel.Text = "Find"
        '
        'FindSeparator
        '
        Me.FindSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindSeparator.Name = "ToolStripSeparator6"
        Me.FindSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'FindTextBox
        '
        Me.FindTextBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindTextBox.Name = "tbrFindValue"
        Me.FindTextBox.Size = New System.Drawing.Size(100, 28)
        '
        'ReportsToolStrip
        '
        Me.ReportsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Refreshdata, Me.ExportSeparator, Me.Export, Me.ToolStripSeparator4, Me.email, Me.FindDataButton, Me.FindTextBox, Me.FindLabel, Me.FindSeparator})
        Me.ReportsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportsToolStrip.Name = "tbrChangeReports"
        Me.ReportsToolStrip.Size = New System.Drawing.Size(914, 28)
        Me.ReportsToolStrip.TabIndex = 45
        Me.ReportsToolStrip.Text = "ToolStrip1"
        '
        'Refreshdata
        '
        Me.Refreshdata.BackColor = System.Drawing.SystemColors.Control
        Me.Refreshdata.ForeColor = System.Drawing.Color.Red
        Me.Refreshdata.Image = CType(resources.GetObject("Refreshdata.Image"), System.Drawing.Image)
        Me.Refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Refreshdata.Name = "Refreshdata"
        Me.Refreshdata.Size = New System.Drawing.Size(66, 25)
        Me.Refreshdata.Text = "&Refresh"
        Me.Refreshdata.ToolTipText = "Refresh"
        '
        'ExportSeparator
        '
        Me.ExportSeparator.Name = "ToolStripSeparator1"
        Me.ExportSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'Export
        '
        Me.Export.BackColor = System.Drawing.SystemColors.Control
        Me.Export.ForeColor = System.Drawing.Color.Red
        Me.Export.Image = CType(resources.GetObject("Export.Image"), System.Drawing.Image)
        Me.Export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(60, 25)
        Me.Export.Text = "E&xport"
        Me.Export.ToolTipText = "Export"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 28)
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.Image = CType(resources.GetObject("email.Image"), System.Drawing.Image)
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(65, 25)
        Me.email.Text = "E-&mail"
        Me.email.ToolTipText = "E-mail"
        '
        'FindDataButton
        '
        Me.FindDataButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindDataButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindDataButton.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindDataButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindDataButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindDataButton.Name = "FindData"
        Me.FindDataButton.Size = New System.Drawing.Size(25, 25)
        '
        'fraEventViewer
        '
        Me.fraEventViewer.AllowDrop = True
        Me.fraEventViewer.AutoScroll = True
        Me.fraEventViewer.BackColor = System.Drawing.SystemColors.Control
        Me.fraEventViewer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraEventViewer.Controls.Add(Me.EventDetailsPanel)
        Me.fraEventViewer.Controls.Add(Me.EventViewerBanner)
        Me.fraEventViewer.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraEventViewer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraEventViewer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraEventViewer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraEventViewer.Location = New System.Drawing.Point(0, 392)
        Me.fraEventViewer.Name = "fraEventViewer"
        Me.fraEventViewer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraEventViewer.Size = New System.Drawing.Size(914, 160)
        Me.fraEventViewer.TabIndex = 46
        '
        'ContextMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshMenuItem, Me.ExportMenuItem, Me.EmailMenuItem})
        Me.ContextMenu.Name = "mnuContext"
        Me.ContextMenu.Size = New System.Drawing.Size(114, 70)
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Image = CType(resources.GetObject("mnuRefresh.Image"), System.Drawing.Image)
        Me.RefreshMenuItem.Name = "mnuRefresh"
        Me.RefreshMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.RefreshMenuItem.Text = "&Refresh"
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.Image = CType(resources.GetObject("mnuExport.Image"), System.Drawing.Image)
        Me.ExportMenuItem.Name = "mnuExport"
        Me.ExportMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.ExportMenuItem.Text = "E&xport"
        '
        'EmailMenuItem
        '
        Me.EmailMenuItem.Image = CType(resources.GetObject("mnuEmail.Image"), System.Drawing.Image)
        Me.EmailMenuItem.Name = "mnuEmail"
        Me.EmailMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.EmailMenuItem.Text = "E-&mail"
        '
        'EventsReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(914, 552)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.ReportsToolStrip)
        Me.Controls.Add(Me.fraEventViewer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEventsReports"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmEventsReports"
        Me.EventViewerBanner.ResumeLayout(False)
        Me.EventViewerBanner.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.ReportSplitContainer.Panel1.ResumeLayout(False)
        Me.ReportSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ReportSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportSplitContainer.ResumeLayout(False)
        Me.RightPane.ResumeLayout(False)
        Me.ReportInfoPanel.ResumeLayout(False)
        Me.ReportInfoPanel.PerformLayout()
        Me.ReportPanel.ResumeLayout(False)
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.ReportNameBar.ResumeLayout(False)
        Me.ReportNameBar.PerformLayout()
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        Me.AdvancedFilterPanel.ResumeLayout(False)
        Me.AdvancedFilterLayout.ResumeLayout(False)
        Me.AdvancedFilterLayout.PerformLayout()
        Me.tbrAdvFilter.ResumeLayout(False)
        Me.tbrAdvFilter.PerformLayout()
        Me.EventDetailsPanel.ResumeLayout(False)
        Me.EventDetailsPanel.PerformLayout()
        Me.ReportsToolStrip.ResumeLayout(False)
        Me.ReportsToolStrip.PerformLayout()
        Me.fraEventViewer.ResumeLayout(False)
        Me.ContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EventViewerBanner As System.Windows.Forms.ToolStrip
    Friend WithEvents PaneCloseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BannerLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents EventInfoText As System.Windows.Forms.RichTextBox
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ComputerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TypeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EventIdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CategoryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SourceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DateTimeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents ComputerLabel As System.Windows.Forms.Label
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents EventIdLabel As System.Windows.Forms.Label
    Friend WithEvents EventDetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents CategoryLabel As System.Windows.Forms.Label
    Friend WithEvents SourceLabel As System.Windows.Forms.Label
    Friend WithEvents DateTimeLabel As System.Windows.Forms.Label
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FindSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ReportsToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindDataButton As System.Windows.Forms.ToolStripButton
    Public WithEvents fraEventViewer As System.Windows.Forms.Panel
    Friend WithEvents ReportSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents ReportInfoPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Friend WithEvents ReportFilterStatusLabel As System.Windows.Forms.Label
    Friend WithEvents ReportPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportSplitter As System.Windows.Forms.Splitter
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ReportNameBar As System.Windows.Forms.Panel
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Public WithEvents fraFilter As System.Windows.Forms.Panel
    Friend WithEvents AdvancedFilterPanel As System.Windows.Forms.Panel
    Friend WithEvents AdvancedFilterLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrAdvFilter As System.Windows.Forms.ToolStrip
    Public WithEvents newfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstFilterSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondFilterSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deletefilter As System.Windows.Forms.ToolStripButton
    Public WithEvents lblSavedFilters As System.Windows.Forms.Label
    Public WithEvents cboAdvancedFilters As System.Windows.Forms.ComboBox
    Public WithEvents cmdApplyAdvFilter As System.Windows.Forms.Button
    Public WithEvents cmdClearQuickFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyQuickFilter As System.Windows.Forms.Button
    Public WithEvents txtValue As System.Windows.Forms.TextBox
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cboField As System.Windows.Forms.ComboBox
    Public WithEvents lblQuickFilter As System.Windows.Forms.Label
    Friend WithEvents ContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmailMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
