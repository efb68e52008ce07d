Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchEventsReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchEventsReports))
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.FindSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SourceBox = New System.Windows.Forms.TextBox()
        Me.FindTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FindButton = New System.Windows.Forms.ToolStripButton()
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.ShowEventFieldsButton = New System.Windows.Forms.ToolStripButton()
        Me.DateTimeBox = New System.Windows.Forms.TextBox()
        Me.EventDetailsPanel = New System.Windows.Forms.Panel()
        Me.EventInfoBox = New System.Windows.Forms.RichTextBox()
        Me.DescriptionBox = New System.Windows.Forms.TextBox()
        Me.ComputerBox = New System.Windows.Forms.TextBox()
        Me.UserBox = New System.Windows.Forms.TextBox()
        Me.TypeBox = New System.Windows.Forms.TextBox()
        Me.EventIdBox = New System.Windows.Forms.TextBox()
        Me.CategoryBox = New System.Windows.Forms.TextBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ComputerLabel = New System.Windows.Forms.Label()
        Me.UserLabel = New System.Windows.Forms.Label()
        Me.EventIdLabel = New System.Windows.Forms.Label()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.CategoryLabel = New System.Windows.Forms.Label()
        Me.SourceLabel = New System.Windows.Forms.Label()
        Me.DateTimeLabel = New System.Windows.Forms.Label()
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Export = New System.Windows.Forms.ToolStripButton()
        Me.PaneHeaderLabel = New System.Windows.Forms.ToolStripLabel()
        Me.BannerStrip = New System.Windows.Forms.ToolStrip()
        Me.ClosePaneButton = New System.Windows.Forms.ToolStripButton()
        Me.RightPanel = New System.Windows.Forms.Panel()
        Me.ReportPanel = New System.Windows.Forms.Panel()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.NewSearchButton = New System.Windows.Forms.Button()
        Me.SearchTemplateNameBox = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.BottomSplitter = New System.Windows.Forms.Splitter()
        Me.ChangeReportsStrip = New System.Windows.Forms.ToolStrip()
        Me.fraEventViewer = New System.Windows.Forms.Panel()
        Me.ReportInfoPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportStatus = New System.Windows.Forms.Label()
        Me.lblReportTimeStamp = New System.Windows.Forms.Label()
        Me.GridContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EventDetailsPanel.SuspendLayout()
        Me.BannerStrip.SuspendLayout()
        Me.RightPanel.SuspendLayout()
        Me.ReportPanel.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.ChangeReportsStrip.SuspendLayout()
        Me.fraEventViewer.SuspendLayout()
        Me.ReportInfoPanel.SuspendLayout()
        Me.GridContextMenu.SuspendLayout()
        Me.SuspendLayout()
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
        Me.grdReportData.Location = New System.Drawing.Point(3, 24)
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
        Me.grdReportData.Size = New System.Drawing.Size(879, 295)
        Me.grdReportData.TabIndex = 2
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
        'SourceBox
        '
        Me.SourceBox.BackColor = System.Drawing.SystemColors.Control
        Me.SourceBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SourceBox.Location = New System.Drawing.Point(312, 1)
        Me.SourceBox.Name = "txtSource"
        Me.SourceBox.ReadOnly = True
        Me.SourceBox.Size = New System.Drawing.Size(130, 13)
        Me.SourceBox.TabIndex = 9
        '
        'FindTextBox
        '
        Me.FindTextBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindTextBox.Name = "tbrFindValue"
        Me.FindTextBox.Size = New System.Drawing.Size(100, 28)
        '
        'FindButton
        '
        Me.FindButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindButton.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindButton.Name = "FindData"
        Me.FindButton.Size = New System.Drawing.Size(25, 25)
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
        'ShowEventFieldsButton
        '
        Me.ShowEventFieldsButton.CheckOnClick = True
        Me.ShowEventFieldsButton.Enabled = False
        Me.ShowEventFieldsButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowEventFieldsButton.ForeColor = System.Drawing.Color.Maroon
        Me.ShowEventFieldsButton.Image = CType(resources.GetObject("ShowEVFieldsButton.Image"), System.Drawing.Image)
        Me.ShowEventFieldsButton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShowEventFieldsButton.Name = "ShowEVFieldsButton"
        Me.ShowEventFieldsButton.Size = New System.Drawing.Size(166, 25)
        Me.ShowEventFieldsButton.Text = "Show Event Viewer fields"
        Me.ShowEventFieldsButton.Visible = False
        '
        'DateTimeBox
        '
        Me.DateTimeBox.BackColor = System.Drawing.SystemColors.Control
        Me.DateTimeBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DateTimeBox.Location = New System.Drawing.Point(93, 1)
        Me.DateTimeBox.Name = "txtDateTime"
        Me.DateTimeBox.ReadOnly = True
        Me.DateTimeBox.Size = New System.Drawing.Size(152, 13)
        Me.DateTimeBox.TabIndex = 8
        '
        'EventDetailsPanel
        '
        Me.EventDetailsPanel.Controls.Add(Me.EventInfoBox)
        Me.EventDetailsPanel.Controls.Add(Me.DescriptionBox)
        Me.EventDetailsPanel.Controls.Add(Me.ComputerBox)
        Me.EventDetailsPanel.Controls.Add(Me.UserBox)
        Me.EventDetailsPanel.Controls.Add(Me.TypeBox)
        Me.EventDetailsPanel.Controls.Add(Me.EventIdBox)
        Me.EventDetailsPanel.Controls.Add(Me.CategoryBox)
        Me.EventDetailsPanel.Controls.Add(Me.SourceBox)
        Me.EventDetailsPanel.Controls.Add(Me.DateTimeBox)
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
        Me.EventDetailsPanel.Size = New System.Drawing.Size(880, 138)
        Me.EventDetailsPanel.TabIndex = 11
        '
        'EventInfoBox
        '
        Me.EventInfoBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventInfoBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventInfoBox.Location = New System.Drawing.Point(0, 0)
        Me.EventInfoBox.Name = "rtxtEVInfo"
        Me.EventInfoBox.ReadOnly = True
        Me.EventInfoBox.Size = New System.Drawing.Size(880, 138)
        Me.EventInfoBox.TabIndex = 16
        Me.EventInfoBox.Text = "No data available"
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionBox.Location = New System.Drawing.Point(93, 75)
        Me.DescriptionBox.Multiline = True
        Me.DescriptionBox.Name = "txtDescription"
        Me.DescriptionBox.ReadOnly = True
        Me.DescriptionBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionBox.Size = New System.Drawing.Size(738, 47)
        Me.DescriptionBox.TabIndex = 15
        '
        'ComputerBox
        '
        Me.ComputerBox.BackColor = System.Drawing.SystemColors.Control
        Me.ComputerBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ComputerBox.Location = New System.Drawing.Point(93, 52)
        Me.ComputerBox.Name = "txtComputer"
        Me.ComputerBox.ReadOnly = True
        Me.ComputerBox.Size = New System.Drawing.Size(152, 13)
        Me.ComputerBox.TabIndex = 14
        '
        'UserBox
        '
        Me.UserBox.BackColor = System.Drawing.SystemColors.Control
        Me.UserBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.UserBox.Location = New System.Drawing.Point(514, 31)
        Me.UserBox.Name = "txtUser"
        Me.UserBox.ReadOnly = True
        Me.UserBox.Size = New System.Drawing.Size(100, 13)
        Me.UserBox.TabIndex = 13
        '
        'TypeBox
        '
        Me.TypeBox.BackColor = System.Drawing.SystemColors.Control
        Me.TypeBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TypeBox.Location = New System.Drawing.Point(312, 30)
        Me.TypeBox.Name = "txtType"
        Me.TypeBox.ReadOnly = True
        Me.TypeBox.Size = New System.Drawing.Size(130, 13)
        Me.TypeBox.TabIndex = 12
        '
        'EventIdBox
        '
        Me.EventIdBox.BackColor = System.Drawing.SystemColors.Control
        Me.EventIdBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EventIdBox.Location = New System.Drawing.Point(93, 30)
        Me.EventIdBox.Name = "txtEventID"
        Me.EventIdBox.ReadOnly = True
        Me.EventIdBox.Size = New System.Drawing.Size(152, 13)
        Me.EventIdBox.TabIndex = 11
        '
        'CategoryBox
        '
        Me.CategoryBox.BackColor = System.Drawing.SystemColors.Control
        Me.CategoryBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CategoryBox.Location = New System.Drawing.Point(514, 4)
        Me.CategoryBox.Name = "txtCategory"
        Me.CategoryBox.ReadOnly = True
        Me.CategoryBox.Size = New System.Drawing.Size(100, 13)
        Me.CategoryBox.TabIndex = 10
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
        'PaneHeaderLabel
        '
        Me.PaneHeaderLabel.Name = "lblEvenrViwerPAneHEaser"
        Me.PaneHeaderLabel.Size = New System.Drawing.Size(129, 15)
        Me.PaneHeaderLabel.Text = "Event Viewer Reference"
        '
        'BannerStrip
        '
        Me.BannerStrip.AutoSize = False
        Me.BannerStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.BannerStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClosePaneButton, Me.PaneHeaderLabel})
        Me.BannerStrip.Location = New System.Drawing.Point(0, 0)
        Me.BannerStrip.Name = "EventViewerBanner"
        Me.BannerStrip.Size = New System.Drawing.Size(880, 18)
        Me.BannerStrip.TabIndex = 9
        Me.BannerStrip.Text = "ToolStrip2"
        '
        'ClosePaneButton
        '
        Me.ClosePaneButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ClosePaneButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ClosePaneButton.Image = CType(resources.GetObject("cmdEventViewerPaneClose.Image"), System.Drawing.Image)
        Me.ClosePaneButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ClosePaneButton.Name = "cmdEventViewerPaneClose"
        Me.ClosePaneButton.Size = New System.Drawing.Size(23, 15)
        Me.ClosePaneButton.Text = "Close"
        '
        'RightPanel
        '
        Me.RightPanel.Controls.Add(Me.ReportPanel)
        Me.RightPanel.Controls.Add(Me.DescriptionPanel)
        Me.RightPanel.Controls.Add(Me.BottomSplitter)
        Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPanel.Location = New System.Drawing.Point(0, 28)
        Me.RightPanel.Name = "RightPane"
        Me.RightPanel.Size = New System.Drawing.Size(884, 354)
        Me.RightPanel.TabIndex = 47
        '
        'ReportPanel
        '
        Me.ReportPanel.Controls.Add(Me.grdReportData)
        Me.ReportPanel.Controls.Add(Me.tabReportTabs1)
        Me.ReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportPanel.Location = New System.Drawing.Point(0, 32)
        Me.ReportPanel.Name = "Panel2"
        Me.ReportPanel.Size = New System.Drawing.Size(884, 319)
        Me.ReportPanel.TabIndex = 48
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 1)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(881, 315)
        Me.tabReportTabs1.TabIndex = 0
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.NewSearchButton)
        Me.DescriptionPanel.Controls.Add(Me.SearchTemplateNameBox)
        Me.DescriptionPanel.Controls.Add(Me.lblReportName)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "fraDescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(884, 32)
        Me.DescriptionPanel.TabIndex = 47
        '
        'NewSearchButton
        '
        Me.NewSearchButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NewSearchButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.NewSearchButton.Location = New System.Drawing.Point(485, 5)
        Me.NewSearchButton.Name = "btnNewSearch"
        Me.NewSearchButton.Size = New System.Drawing.Size(25, 22)
        Me.NewSearchButton.TabIndex = 19
        Me.NewSearchButton.Text = "..."
        Me.NewSearchButton.UseVisualStyleBackColor = True
        '
        'SearchTemplateNameBox
        '
        Me.SearchTemplateNameBox.BackColor = System.Drawing.SystemColors.Control
        Me.SearchTemplateNameBox.Location = New System.Drawing.Point(152, 6)
        Me.SearchTemplateNameBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchTemplateNameBox.Name = "txtSearchTemplateName"
        Me.SearchTemplateNameBox.ReadOnly = True
        Me.SearchTemplateNameBox.Size = New System.Drawing.Size(328, 20)
        Me.SearchTemplateNameBox.TabIndex = 18
        Me.SearchTemplateNameBox.Text = "Report Name"
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportName.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportName.Location = New System.Drawing.Point(5, 9)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportName.Size = New System.Drawing.Size(145, 15)
        Me.lblReportName.TabIndex = 17
        Me.lblReportName.Text = "Search Template Name: "
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BottomSplitter
        '
        Me.BottomSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomSplitter.Location = New System.Drawing.Point(0, 351)
        Me.BottomSplitter.Name = "Splitter2"
        Me.BottomSplitter.Size = New System.Drawing.Size(884, 3)
        Me.BottomSplitter.TabIndex = 41
        Me.BottomSplitter.TabStop = False
        '
        'ChangeReportsStrip
        '
        Me.ChangeReportsStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ChangeReportsStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Refreshdata, Me.ExportSeparator, Me.Export, Me.ToolStripSeparator4, Me.email, Me.FindButton, Me.FindTextBox, Me.FindLabel, Me.FindSeparator, Me.ShowEventFieldsButton})
        Me.ChangeReportsStrip.Location = New System.Drawing.Point(0, 0)
        Me.ChangeReportsStrip.Name = "tbrChangeReports"
        Me.ChangeReportsStrip.Size = New System.Drawing.Size(884, 28)
        Me.ChangeReportsStrip.TabIndex = 45
        Me.ChangeReportsStrip.Text = "ToolStrip1"
        '
        'fraEventViewer
        '
        Me.fraEventViewer.AllowDrop = True
        Me.fraEventViewer.AutoScroll = True
        Me.fraEventViewer.BackColor = System.Drawing.SystemColors.Control
        Me.fraEventViewer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fraEventViewer.Controls.Add(Me.EventDetailsPanel)
        Me.fraEventViewer.Controls.Add(Me.BannerStrip)
        Me.fraEventViewer.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraEventViewer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraEventViewer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraEventViewer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraEventViewer.Location = New System.Drawing.Point(0, 382)
        Me.fraEventViewer.Name = "fraEventViewer"
        Me.fraEventViewer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraEventViewer.Size = New System.Drawing.Size(884, 160)
        Me.fraEventViewer.TabIndex = 46
        '
        'ReportInfoPanel
        '
        Me.ReportInfoPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportInfoPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ReportInfoPanel.ColumnCount = 2
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ReportInfoPanel.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.ReportInfoPanel.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.ReportInfoPanel.Location = New System.Drawing.Point(3, 61)
        Me.ReportInfoPanel.Name = "fraReportInfoDisplayPanel"
        Me.ReportInfoPanel.RowCount = 1
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportInfoPanel.Size = New System.Drawing.Size(881, 22)
        Me.ReportInfoPanel.TabIndex = 48
        '
        'lblReportStatus
        '
        Me.lblReportStatus.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportStatus.Location = New System.Drawing.Point(444, 2)
        Me.lblReportStatus.Name = "lblReportStatus"
        Me.lblReportStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportStatus.Size = New System.Drawing.Size(432, 18)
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
        Me.lblReportTimeStamp.Size = New System.Drawing.Size(431, 18)
        Me.lblReportTimeStamp.TabIndex = 0
        Me.lblReportTimeStamp.Text = "Generated on:"
        '
        'GridContextMenu
        '
        Me.GridContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshMenuItem, Me.ExportMenuItem, Me.EmailMenuItem})
        Me.GridContextMenu.Name = "mnuContext"
        Me.GridContextMenu.Size = New System.Drawing.Size(114, 70)
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Image = CType(resources.GetObject("mnuRefresh.Image"), System.Drawing.Image)
        Me.RefreshMenuItem.Name = "mnuRefresh"
        Me.RefreshMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.RefreshMenuItem.Text = "Refresh"
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.Image = CType(resources.GetObject("mnuExport.Image"), System.Drawing.Image)
        Me.ExportMenuItem.Name = "mnuExport"
        Me.ExportMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.ExportMenuItem.Text = "Export"
        '
        'EmailMenuItem
        '
        Me.EmailMenuItem.Image = CType(resources.GetObject("mnuEmail.Image"), System.Drawing.Image)
        Me.EmailMenuItem.Name = "mnuEmail"
        Me.EmailMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.EmailMenuItem.Text = "E-mail"
        '
        'frmSearchEventsReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 542)
        Me.Controls.Add(Me.ReportInfoPanel)
        Me.Controls.Add(Me.RightPanel)
        Me.Controls.Add(Me.ChangeReportsStrip)
        Me.Controls.Add(Me.fraEventViewer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSearchEventsReports"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSearchEventsReports"
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EventDetailsPanel.ResumeLayout(False)
        Me.EventDetailsPanel.PerformLayout()
        Me.BannerStrip.ResumeLayout(False)
        Me.BannerStrip.PerformLayout()
        Me.RightPanel.ResumeLayout(False)
        Me.ReportPanel.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        Me.ChangeReportsStrip.ResumeLayout(False)
        Me.ChangeReportsStrip.PerformLayout()
        Me.fraEventViewer.ResumeLayout(False)
        Me.ReportInfoPanel.ResumeLayout(False)
        Me.GridContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FindSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SourceBox As System.Windows.Forms.TextBox
    Friend WithEvents FindTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindButton As System.Windows.Forms.ToolStripButton
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowEventFieldsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DateTimeBox As System.Windows.Forms.TextBox
    Friend WithEvents EventDetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents EventInfoBox As System.Windows.Forms.RichTextBox
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents ComputerBox As System.Windows.Forms.TextBox
    Friend WithEvents UserBox As System.Windows.Forms.TextBox
    Friend WithEvents TypeBox As System.Windows.Forms.TextBox
    Friend WithEvents EventIdBox As System.Windows.Forms.TextBox
    Friend WithEvents CategoryBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ComputerLabel As System.Windows.Forms.Label
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents EventIdLabel As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents CategoryLabel As System.Windows.Forms.Label
    Friend WithEvents SourceLabel As System.Windows.Forms.Label
    Friend WithEvents DateTimeLabel As System.Windows.Forms.Label
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents PaneHeaderLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BannerStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ClosePaneButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RightPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportPanel As System.Windows.Forms.Panel
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents NewSearchButton As System.Windows.Forms.Button
    Friend WithEvents SearchTemplateNameBox As System.Windows.Forms.TextBox
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents BottomSplitter As System.Windows.Forms.Splitter
    Friend WithEvents ChangeReportsStrip As System.Windows.Forms.ToolStrip
    Public WithEvents fraEventViewer As System.Windows.Forms.Panel
    Friend WithEvents ReportInfoPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Friend WithEvents GridContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmailMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
