Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCAPHistory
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
        Me.RefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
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
        Me.txtStatusTitle = New System.Windows.Forms.TextBox()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.dgvReportViewer = New System.Windows.Forms.DataGridView()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.HeaderTable = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.GeneratedLabel = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.MainSplitter = New System.Windows.Forms.SplitContainer()
        Me.ReportDetailsGroup = New System.Windows.Forms.GroupBox()
        Me.ShowHistoryButton = New System.Windows.Forms.Button()
        Me.ViewLabel = New System.Windows.Forms.Label()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.SelectComboBox = New System.Windows.Forms.ComboBox()
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbrTools.SuspendLayout()
        Me.FraBack.SuspendLayout()
        CType(Me.dgvReportViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusPanel.SuspendLayout()
        Me.HeaderTable.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        Me.ReportDetailsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshex, Me.RefreshSeparator, Me.preview, Me._tbrTools_Button4, Me.print, Me._tbrTools_Button6, Me.export, Me._tbrTools_Button8, Me.filter, Me._tbrTools_Button10, Me.customize, Me._tbrTools_Button12, Me.exportplus, Me._tbrTools_Button14, Me.printplus, Me._tbrTools_Button16, Me.favorites, Me.email, Me.find, Me.txtFind, Me.lblFind, Me.ToolStripSeparator1})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(795, 25)
        Me.tbrTools.TabIndex = 10
        '
        'refreshex
        '
        Me.refreshex.ForeColor = System.Drawing.Color.Red
        Me.refreshex.Name = "refreshex"
        Me.refreshex.Size = New System.Drawing.Size(50, 22)
        Me.refreshex.Tag = "refresh"
        Me.refreshex.Text = "Refresh"
        Me.refreshex.ToolTipText = "Refresh"
        '
        'RefreshSeparator
        '
        Me.RefreshSeparator.Name = "ToolStripSeparator2"
        Me.RefreshSeparator.Size = New System.Drawing.Size(6, 25)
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
        Me._tbrTools_Button4.Visible = False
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
        Me.export.Text = "Export"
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
        Me.filter.Text = "Filter"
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
        Me.customize.Text = "Customize"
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
        Me._tbrTools_Button16.Visible = False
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
        Me.email.Text = "E-mail"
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
        'txtStatusTitle
        '
        Me.txtStatusTitle.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatusTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatusTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatusTitle.Location = New System.Drawing.Point(0, 0)
        Me.txtStatusTitle.Multiline = True
        Me.txtStatusTitle.Name = "txtStatusTitle"
        Me.txtStatusTitle.ReadOnly = True
        Me.txtStatusTitle.Size = New System.Drawing.Size(408, 55)
        Me.txtStatusTitle.TabIndex = 90
        Me.txtStatusTitle.Text = "Click Finish to generate the selected report."
        Me.txtStatusTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.dgvReportViewer)
        Me.FraBack.Controls.Add(Me.StatusPanel)
        Me.FraBack.Controls.Add(Me.HeaderTable)
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.Size = New System.Drawing.Size(795, 418)
        Me.FraBack.TabIndex = 11
        '
        'dgvReportViewer
        '
        Me.dgvReportViewer.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvReportViewer.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvReportViewer.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvReportViewer.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvReportViewer.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReportViewer.Location = New System.Drawing.Point(0, 22)
        Me.dgvReportViewer.Name = "dgvReportViewer"
        Me.dgvReportViewer.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvReportViewer.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvReportViewer.RowHeadersWidth = 10
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvReportViewer.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvReportViewer.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvReportViewer.Size = New System.Drawing.Size(795, 396)
        Me.dgvReportViewer.TabIndex = 96
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.StatusPanel.Controls.Add(Me.txtStatusTitle)
        Me.StatusPanel.Controls.Add(Me.txtStatus)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 22)
        Me.StatusPanel.Name = "fraStatus"
        Me.StatusPanel.Size = New System.Drawing.Size(795, 396)
        Me.StatusPanel.TabIndex = 94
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
        'HeaderTable
        '
        Me.HeaderTable.BackColor = System.Drawing.SystemColors.Info
        Me.HeaderTable.ColumnCount = 2
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderTable.Controls.Add(Me.StatusLabel, 1, 0)
        Me.HeaderTable.Controls.Add(Me.GeneratedLabel, 0, 0)
        Me.HeaderTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderTable.Location = New System.Drawing.Point(0, 0)
        Me.HeaderTable.Name = "TableLayoutPanel1"
        Me.HeaderTable.RowCount = 1
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderTable.Size = New System.Drawing.Size(795, 22)
        Me.HeaderTable.TabIndex = 93
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Location = New System.Drawing.Point(400, 0)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(392, 22)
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
        Me.GeneratedLabel.Size = New System.Drawing.Size(391, 22)
        Me.GeneratedLabel.TabIndex = 0
        Me.GeneratedLabel.Text = "Generated on:"
        Me.GeneratedLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FraDescription
        '
        Me.FraDescription.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Location = New System.Drawing.Point(64, 88)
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
        'MainSplitter
        '
        Me.MainSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.MainSplitter.IsSplitterFixed = True
        Me.MainSplitter.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitter.Name = "SplitContainer1"
        Me.MainSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitter.Panel1
        '
        Me.MainSplitter.Panel1.Controls.Add(Me.ReportDetailsGroup)
        Me.MainSplitter.Panel1.Controls.Add(Me.tbrTools)
        '
        'MainSplitter.Panel2
        '
        Me.MainSplitter.Panel2.Controls.Add(Me.FraBack)
        Me.MainSplitter.Size = New System.Drawing.Size(795, 492)
        Me.MainSplitter.SplitterDistance = 70
        Me.MainSplitter.TabIndex = 15
        '
        'ReportDetailsGroup
        '
        Me.ReportDetailsGroup.Controls.Add(Me.ShowHistoryButton)
        Me.ReportDetailsGroup.Controls.Add(Me.ViewLabel)
        Me.ReportDetailsGroup.Controls.Add(Me.ToLabel)
        Me.ReportDetailsGroup.Controls.Add(Me.ToDatePicker)
        Me.ReportDetailsGroup.Controls.Add(Me.FromLabel)
        Me.ReportDetailsGroup.Controls.Add(Me.FromDatePicker)
        Me.ReportDetailsGroup.Controls.Add(Me.SelectComboBox)
        Me.ReportDetailsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDetailsGroup.Location = New System.Drawing.Point(0, 25)
        Me.ReportDetailsGroup.Name = "fraReportDetails"
        Me.ReportDetailsGroup.Size = New System.Drawing.Size(795, 39)
        Me.ReportDetailsGroup.TabIndex = 15
        Me.ReportDetailsGroup.TabStop = False
        '
        'ShowHistoryButton
        '
        Me.ShowHistoryButton.Location = New System.Drawing.Point(471, 11)
        Me.ShowHistoryButton.Name = "btnShowHistory"
        Me.ShowHistoryButton.Size = New System.Drawing.Size(97, 23)
        Me.ShowHistoryButton.TabIndex = 13
        Me.ShowHistoryButton.Text = "Show History"
        Me.ShowHistoryButton.UseVisualStyleBackColor = True
        '
        'ViewLabel
        '
        Me.ViewLabel.AutoSize = True
        Me.ViewLabel.Location = New System.Drawing.Point(292, 16)
        Me.ViewLabel.Name = "lblView"
        Me.ViewLabel.Size = New System.Drawing.Size(33, 13)
        Me.ViewLabel.TabIndex = 12
        Me.ViewLabel.Text = "View:"
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Location = New System.Drawing.Point(147, 16)
        Me.ToLabel.Name = "lblTo"
        Me.ToLabel.Size = New System.Drawing.Size(23, 13)
        Me.ToLabel.TabIndex = 11
        Me.ToLabel.Text = "To:"
        '
        'ToDatePicker
        '
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.ToDatePicker.Location = New System.Drawing.Point(175, 13)
        Me.ToDatePicker.Name = "dtpToDate"
        Me.ToDatePicker.Size = New System.Drawing.Size(102, 20)
        Me.ToDatePicker.TabIndex = 10
        Me.ToDatePicker.Value = New Date(2013, 1, 2, 0, 0, 0, 0)
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Location = New System.Drawing.Point(10, 15)
        Me.FromLabel.Name = "lblFrom"
        Me.FromLabel.Size = New System.Drawing.Size(33, 13)
        Me.FromLabel.TabIndex = 9
        Me.FromLabel.Text = "From:"
        '
        'FromDatePicker
        '
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.FromDatePicker.Location = New System.Drawing.Point(47, 13)
        Me.FromDatePicker.Name = "dtpFromDate"
        Me.FromDatePicker.Size = New System.Drawing.Size(96, 20)
        Me.FromDatePicker.TabIndex = 8
        Me.FromDatePicker.Value = New Date(2013, 1, 2, 0, 0, 0, 0)
        '
        'SelectComboBox
        '
        Me.SelectComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectComboBox.FormattingEnabled = True
        Me.SelectComboBox.Items.AddRange(New Object() {"Show All", "Apply CAP", "Revoke CAP"})
        Me.SelectComboBox.Location = New System.Drawing.Point(329, 12)
        Me.SelectComboBox.Name = "cmbSelect"
        Me.SelectComboBox.Size = New System.Drawing.Size(120, 21)
        Me.SelectComboBox.TabIndex = 7
        '
        'FirstColumn
        '
        Me.FirstColumn.HeaderText = "Column1"
        Me.FirstColumn.Name = "Column1"
        Me.FirstColumn.ReadOnly = True
        '
        'SecondColumn
        '
        Me.SecondColumn.HeaderText = "Column2"
        Me.SecondColumn.Name = "Column2"
        Me.SecondColumn.ReadOnly = True
        '
        'frmCAPHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(795, 492)
        Me.Controls.Add(Me.MainSplitter)
        Me.KeyPreview = True
        Me.Name = "frmCAPHistory"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change History"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        CType(Me.dgvReportViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        Me.HeaderTable.ResumeLayout(False)
        Me.HeaderTable.PerformLayout()
        Me.FraDescription.ResumeLayout(False)
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel1.PerformLayout()
        Me.MainSplitter.Panel2.ResumeLayout(False)
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitter.ResumeLayout(False)
        Me.ReportDetailsGroup.ResumeLayout(False)
        Me.ReportDetailsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Public WithEvents refreshex As System.Windows.Forms.ToolStripButton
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
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents find As System.Windows.Forms.ToolStripButton
    Public WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Public WithEvents lblFind As System.Windows.Forms.ToolStripLabel
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents txtStatusTitle As System.Windows.Forms.TextBox
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents HeaderTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents GeneratedLabel As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents ReportDetailsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SelectComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents RefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ViewLabel As System.Windows.Forms.Label
    Public WithEvents dgvReportViewer As System.Windows.Forms.DataGridView
    Friend WithEvents ShowHistoryButton As System.Windows.Forms.Button
End Class
End Namespace
