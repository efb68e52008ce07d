Imports System.ComponentModel
Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManagerPowerSearchReports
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.refreshex = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button2 = New System.Windows.Forms.ToolStripSeparator()
        Me.preview = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button4 = New System.Windows.Forms.ToolStripSeparator()
        Me.print = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button6 = New System.Windows.Forms.ToolStripSeparator()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button8 = New System.Windows.Forms.ToolStripSeparator()
        Me.filter = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button10 = New System.Windows.Forms.ToolStripSeparator()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button12 = New System.Windows.Forms.ToolStripSeparator()
        Me.exportplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button14 = New System.Windows.Forms.ToolStripSeparator()
        Me.printplus = New System.Windows.Forms.ToolStripButton()
        Me._tbrTools_Button16 = New System.Windows.Forms.ToolStripSeparator()
        Me.favorites = New System.Windows.Forms.ToolStripDropDownButton()
        Me.applyprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.clearprofile = New System.Windows.Forms.ToolStripMenuItem()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.find = New System.Windows.Forms.ToolStripButton()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.txtStatusTitle = New System.Windows.Forms.TextBox()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.StatusLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.GeneratedLabel = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.ReportSplitter = New System.Windows.Forms.SplitContainer()
        Me.SearchDetailsBox = New System.Windows.Forms.GroupBox()
        Me.ShowSummaryButton = New System.Windows.Forms.Button()
        Me.ReportNameBox = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.tbrTools.SuspendLayout()
        Me.FraBack.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusPanel.SuspendLayout()
        Me.StatusLayout.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.ReportSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportSplitter.Panel1.SuspendLayout()
        Me.ReportSplitter.Panel2.SuspendLayout()
        Me.ReportSplitter.SuspendLayout()
        Me.SearchDetailsBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me._tbrTools_Button2, Me.preview, Me._tbrTools_Button4, Me.print, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me._tbrTools_Button12, Me.exportplus, Me._tbrTools_Button14, Me.printplus, Me._tbrTools_Button16, Me.favorites, Me.email, Me.find, Me.txtFind, Me.lblFind, Me.ToolStripSeparator1})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(663, 25)
        Me.tbrTools.TabIndex = 10
        '
        'refreshex
        '
        Me.refreshex.ForeColor = System.Drawing.Color.Red
        Me.refreshex.Name = "refreshex"
        Me.refreshex.Size = New System.Drawing.Size(50, 22)
        Me.refreshex.Tag = "refresh"
        Me.refreshex.Text = "&Refresh"
        Me.refreshex.ToolTipText = "Refresh"
        '
        '_tbrTools_Button2
        '
        Me._tbrTools_Button2.Name = "_tbrTools_Button2"
        Me._tbrTools_Button2.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button2.Visible = False
        '
        'preview
        '
        Me.preview.ForeColor = System.Drawing.Color.Red
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(88, 22)
        Me.preview.Tag = "preview"
        Me.preview.Text = "Print / Preview"
        Me.preview.ToolTipText = "Preview"
        Me.preview.Visible = False
        '
        '_tbrTools_Button4
        '
        Me._tbrTools_Button4.Name = "_tbrTools_Button4"
        Me._tbrTools_Button4.Size = New System.Drawing.Size(6, 25)
        '
        'print
        '
        Me.print.ForeColor = System.Drawing.Color.Red
        Me.print.Name = "print"
        Me.print.Size = New System.Drawing.Size(23, 22)
        Me.print.Tag = "print"
        Me.print.ToolTipText = "Print"
        Me.print.Visible = False
        '
        '_tbrTools_Button6
        '
        Me._tbrTools_Button6.Name = "_tbrTools_Button6"
        Me._tbrTools_Button6.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button6.Visible = False
        '
        'export
        '
        Me.export.ForeColor = System.Drawing.Color.Red
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(44, 22)
        Me.export.Tag = "export"
        Me.export.Text = "E&xport"
        Me.export.ToolTipText = "Export"
        '
        '_tbrTools_Button8
        '
        Me._tbrTools_Button8.Name = "_tbrTools_Button8"
        Me._tbrTools_Button8.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button8.Visible = False
        '
        'filter
        '
        Me.filter.ForeColor = System.Drawing.Color.Red
        Me.filter.Name = "filter"
        Me.filter.Size = New System.Drawing.Size(37, 22)
        Me.filter.Tag = "filter"
        Me.filter.Text = "&Filter"
        Me.filter.ToolTipText = "Filter"
        Me.filter.Visible = False
        '
        '_tbrTools_Button10
        '
        Me._tbrTools_Button10.Name = "_tbrTools_Button10"
        Me._tbrTools_Button10.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button10.Visible = False
        '
        'customize
        '
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(67, 22)
        Me.customize.Tag = "customize"
        Me.customize.Text = "&Customize"
        Me.customize.ToolTipText = "Customize"
        Me.customize.Visible = False
        '
        '_tbrTools_Button12
        '
        Me._tbrTools_Button12.Name = "_tbrTools_Button12"
        Me._tbrTools_Button12.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button12.Visible = False
        '
        'exportplus
        '
        Me.exportplus.ForeColor = System.Drawing.Color.Red
        Me.exportplus.Name = "exportplus"
        Me.exportplus.Size = New System.Drawing.Size(23, 22)
        Me.exportplus.Tag = "exportplus"
        Me.exportplus.ToolTipText = "Export Plus"
        Me.exportplus.Visible = False
        '
        '_tbrTools_Button14
        '
        Me._tbrTools_Button14.Name = "_tbrTools_Button14"
        Me._tbrTools_Button14.Size = New System.Drawing.Size(6, 25)
        Me._tbrTools_Button14.Visible = False
        '
        'printplus
        '
        Me.printplus.ForeColor = System.Drawing.Color.Red
        Me.printplus.Name = "printplus"
        Me.printplus.Size = New System.Drawing.Size(23, 22)
        Me.printplus.Tag = "printplus"
        Me.printplus.ToolTipText = "Print Plus"
        Me.printplus.Visible = False
        '
        '_tbrTools_Button16
        '
        Me._tbrTools_Button16.Name = "_tbrTools_Button16"
        Me._tbrTools_Button16.Size = New System.Drawing.Size(6, 25)
        '
        'favorites
        '
        Me.favorites.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.applyprofile, Me.clearprofile})
        Me.favorites.ForeColor = System.Drawing.Color.Red
        Me.favorites.Name = "favorites"
        Me.favorites.Size = New System.Drawing.Size(87, 22)
        Me.favorites.Tag = "favorites"
        Me.favorites.Text = "Scan Profiles"
        Me.favorites.ToolTipText = "Scan Profiles"
        Me.favorites.Visible = False
        '
        'applyprofile
        '
        Me.applyprofile.Name = "applyprofile"
        Me.applyprofile.Size = New System.Drawing.Size(151, 22)
        Me.applyprofile.Text = "Apply Profile..."
        '
        'clearprofile
        '
        Me.clearprofile.Name = "clearprofile"
        Me.clearprofile.Size = New System.Drawing.Size(151, 22)
        Me.clearprofile.Text = "Clear Profile"
        '
        'email
        '
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.ImageTransparentColor = System.Drawing.Color.White
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 22)
        Me.email.Tag = "email"
        Me.email.Text = "E-&mail"
        '
        'find
        '
        Me.find.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.find.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.find.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.find.Name = "find"
        Me.find.Size = New System.Drawing.Size(23, 22)
        Me.find.Tag = "find"
        '
        'txtFind
        '
        Me.txtFind.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(100, 25)
        '
        'lblFind
        '
        Me.lblFind.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(30, 22)
        Me.lblFind.Text = "Find"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.Grd1)
        Me.FraBack.Controls.Add(Me.StatusPanel)
        Me.FraBack.Controls.Add(Me.StatusLayout)
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.Size = New System.Drawing.Size(663, 446)
        Me.FraBack.TabIndex = 11
        '
        'Grd1
        '
        Me.Grd1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.ValueColumn})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.DefaultCellStyle = DataGridViewCellStyle3
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 22)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.Grd1.RowHeadersVisible = False
        Me.Grd1.RowHeadersWidth = 10
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grd1.Size = New System.Drawing.Size(663, 424)
        Me.Grd1.TabIndex = 95
        '
        'NameColumn
        '
        Me.NameColumn.HeaderText = "Column1"
        Me.NameColumn.Name = "Column1"
        Me.NameColumn.ReadOnly = True
        '
        'ValueColumn
        '
        Me.ValueColumn.HeaderText = "Column2"
        Me.ValueColumn.Name = "Column2"
        Me.ValueColumn.ReadOnly = True
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.txtStatusTitle)
        Me.StatusPanel.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.StatusPanel.Controls.Add(Me.txtStatus)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 22)
        Me.StatusPanel.Name = "fraStatus"
        Me.StatusPanel.Size = New System.Drawing.Size(663, 424)
        Me.StatusPanel.TabIndex = 94
        '
        'txtStatusTitle
        '
        Me.txtStatusTitle.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatusTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatusTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatusTitle.Location = New System.Drawing.Point(33, 19)
        Me.txtStatusTitle.Multiline = True
        Me.txtStatusTitle.Name = "txtStatusTitle"
        Me.txtStatusTitle.ReadOnly = True
        Me.txtStatusTitle.Size = New System.Drawing.Size(408, 55)
        Me.txtStatusTitle.TabIndex = 90
        Me.txtStatusTitle.Text = "Click Finish to generate the selected report."
        Me.txtStatusTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtCurrentlyProcessedFolderName
        '
        Me.txtCurrentlyProcessedFolderName.AcceptsReturn = True
        Me.txtCurrentlyProcessedFolderName.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrentlyProcessedFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCurrentlyProcessedFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCurrentlyProcessedFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentlyProcessedFolderName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCurrentlyProcessedFolderName.Location = New System.Drawing.Point(77, 153)
        Me.txtCurrentlyProcessedFolderName.MaxLength = 0
        Me.txtCurrentlyProcessedFolderName.Multiline = True
        Me.txtCurrentlyProcessedFolderName.Name = "txtCurrentlyProcessedFolderName"
        Me.txtCurrentlyProcessedFolderName.ReadOnly = True
        Me.txtCurrentlyProcessedFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCurrentlyProcessedFolderName.Size = New System.Drawing.Size(396, 44)
        Me.txtCurrentlyProcessedFolderName.TabIndex = 92
        Me.txtCurrentlyProcessedFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtStatus
        '
        Me.txtStatus.AcceptsReturn = True
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Location = New System.Drawing.Point(77, 116)
        Me.txtStatus.MaxLength = 0
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStatus.Size = New System.Drawing.Size(396, 31)
        Me.txtStatus.TabIndex = 91
        Me.txtStatus.Text = "Text1"
        '
        'StatusLayout
        '
        Me.StatusLayout.BackColor = System.Drawing.SystemColors.Info
        Me.StatusLayout.ColumnCount = 2
        Me.StatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusLayout.Controls.Add(Me.StatusLabel, 1, 0)
        Me.StatusLayout.Controls.Add(Me.GeneratedLabel, 0, 0)
        Me.StatusLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusLayout.Location = New System.Drawing.Point(0, 0)
        Me.StatusLayout.Name = "TableLayoutPanel1"
        Me.StatusLayout.RowCount = 1
        Me.StatusLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusLayout.Size = New System.Drawing.Size(663, 22)
        Me.StatusLayout.TabIndex = 93
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Location = New System.Drawing.Point(334, 0)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(326, 22)
        Me.StatusLabel.TabIndex = 1
        Me.StatusLabel.Text = "Status:"
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GeneratedLabel
        '
        Me.GeneratedLabel.AutoSize = True
        Me.GeneratedLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneratedLabel.Location = New System.Drawing.Point(3, 0)
        Me.GeneratedLabel.Name = "lblGenerated"
        Me.GeneratedLabel.Size = New System.Drawing.Size(325, 22)
        Me.GeneratedLabel.TabIndex = 0
        Me.GeneratedLabel.Text = "Generated on:"
        Me.GeneratedLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FraDescription
        '
        Me.FraDescription.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Location = New System.Drawing.Point(-4, 102)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.Size = New System.Drawing.Size(667, 366)
        Me.FraDescription.TabIndex = 5
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.AllowDrop = True
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(141, 73)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(359, 21)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "[No data found]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ReportSplitter
        '
        Me.ReportSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ReportSplitter.IsSplitterFixed = True
        Me.ReportSplitter.Location = New System.Drawing.Point(0, 0)
        Me.ReportSplitter.Name = "SplitContainer1"
        Me.ReportSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ReportSplitter.Panel1
        '
        Me.ReportSplitter.Panel1.Controls.Add(Me.SearchDetailsBox)
        Me.ReportSplitter.Panel1.Controls.Add(Me.tbrTools)
        '
        'ReportSplitter.Panel2
        '
        Me.ReportSplitter.Panel2.Controls.Add(Me.FraBack)
        Me.ReportSplitter.Size = New System.Drawing.Size(663, 517)
        Me.ReportSplitter.SplitterDistance = 67
        Me.ReportSplitter.TabIndex = 14
        '
        'SearchDetailsBox
        '
        Me.SearchDetailsBox.Controls.Add(Me.ShowSummaryButton)
        Me.SearchDetailsBox.Controls.Add(Me.ReportNameBox)
        Me.SearchDetailsBox.Controls.Add(Me.lblReportName)
        Me.SearchDetailsBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchDetailsBox.Location = New System.Drawing.Point(0, 25)
        Me.SearchDetailsBox.Name = "fraReportDetails"
        Me.SearchDetailsBox.Size = New System.Drawing.Size(663, 39)
        Me.SearchDetailsBox.TabIndex = 14
        Me.SearchDetailsBox.TabStop = False
        Me.SearchDetailsBox.Text = "Search Details"
        '
        'ShowSummaryButton
        '
        Me.ShowSummaryButton.Location = New System.Drawing.Point(488, 13)
        Me.ShowSummaryButton.Name = "cmdShowSummary"
        Me.ShowSummaryButton.Size = New System.Drawing.Size(99, 23)
        Me.ShowSummaryButton.TabIndex = 7
        Me.ShowSummaryButton.Text = "Search Settings"
        Me.ShowSummaryButton.UseVisualStyleBackColor = True
        '
        'ReportNameBox
        '
        Me.ReportNameBox.Location = New System.Drawing.Point(109, 15)
        Me.ReportNameBox.Name = "txtReportName"
        Me.ReportNameBox.ReadOnly = True
        Me.ReportNameBox.Size = New System.Drawing.Size(364, 20)
        Me.ReportNameBox.TabIndex = 6
        '
        'lblReportName
        '
        Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(6, 15)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(97, 19)
        Me.lblReportName.TabIndex = 4
        Me.lblReportName.Text = "Search Name :"
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmManagerPowerSearchReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(663, 517)
        Me.Controls.Add(Me.ReportSplitter)
        Me.KeyPreview = True
        Me.Name = "frmManagerPowerSearchReports"
        Me.ShowIcon = False
        Me.Text = "frmBuiltinReport"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        Me.StatusLayout.ResumeLayout(False)
        Me.StatusLayout.PerformLayout()
        Me.FraDescription.ResumeLayout(False)
        Me.ReportSplitter.Panel1.ResumeLayout(False)
        Me.ReportSplitter.Panel1.PerformLayout()
        Me.ReportSplitter.Panel2.ResumeLayout(False)
        CType(Me.ReportSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportSplitter.ResumeLayout(False)
        Me.SearchDetailsBox.ResumeLayout(False)
        Me.SearchDetailsBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Public WithEvents refreshex As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents preview As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents print As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button8 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents filter As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button12 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents exportplus As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button14 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents printplus As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrTools_Button16 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents favorites As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents applyprofile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents clearprofile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReportSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents SearchDetailsBox As System.Windows.Forms.GroupBox
    Friend WithEvents ShowSummaryButton As System.Windows.Forms.Button
    Friend WithEvents ReportNameBox As System.Windows.Forms.TextBox
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Public WithEvents txtStatusTitle As System.Windows.Forms.TextBox
    Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents StatusLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GeneratedLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
End Class
End Namespace
