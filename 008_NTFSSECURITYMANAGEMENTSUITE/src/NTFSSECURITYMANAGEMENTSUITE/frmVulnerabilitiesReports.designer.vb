Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVulnerabilitiesReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVulnerabilitiesReports))
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainSplitter = New System.Windows.Forms.SplitContainer()
        Me.ReportDetailsBox = New System.Windows.Forms.GroupBox()
        Me.ReportNameBox = New System.Windows.Forms.TextBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.tbrTools = New System.Windows.Forms.ToolStrip()
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton()
        Me._tbrToolsButton1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportButton = New System.Windows.Forms.ToolStripButton()
        Me._tbrToolsButton2 = New System.Windows.Forms.ToolStripSeparator()
        Me.EmailButton = New System.Windows.Forms.ToolStripButton()
        Me.SearchButton = New System.Windows.Forms.ToolStripButton()
        Me.txtSearch = New System.Windows.Forms.ToolStripTextBox()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me._tbrToolsButton3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.txtStatusTitle = New System.Windows.Forms.TextBox()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.StatusLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblGeneratedDate = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        Me.ReportDetailsBox.SuspendLayout()
        Me.tbrTools.SuspendLayout()
        Me.FraBack.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FraDescription.SuspendLayout()
        Me.StatusLayout.SuspendLayout()
        Me.SuspendLayout()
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
        Me.MainSplitter.Panel1.Controls.Add(Me.ReportDetailsBox)
        Me.MainSplitter.Panel1.Controls.Add(Me.tbrTools)
        '
        'MainSplitter.Panel2
        '
        Me.MainSplitter.Panel2.Controls.Add(Me.FraBack)
        Me.MainSplitter.Size = New System.Drawing.Size(673, 527)
        Me.MainSplitter.SplitterDistance = 69
        Me.MainSplitter.TabIndex = 16
        '
        'ReportDetailsBox
        '
        Me.ReportDetailsBox.Controls.Add(Me.ReportNameBox)
        Me.ReportDetailsBox.Controls.Add(Me.lblReportName)
        Me.ReportDetailsBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDetailsBox.Location = New System.Drawing.Point(0, 25)
        Me.ReportDetailsBox.Name = "fraReportDetails"
        Me.ReportDetailsBox.Size = New System.Drawing.Size(673, 41)
        Me.ReportDetailsBox.TabIndex = 14
        Me.ReportDetailsBox.TabStop = False
        Me.ReportDetailsBox.Text = "Report Details"
        '
        'ReportNameBox
        '
        Me.ReportNameBox.Location = New System.Drawing.Point(109, 15)
        Me.ReportNameBox.Name = "txtReportName"
        Me.ReportNameBox.ReadOnly = True
        Me.ReportNameBox.Size = New System.Drawing.Size(486, 20)
        Me.ReportNameBox.TabIndex = 6
        '
        'lblReportName
        '
        Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(6, 15)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(97, 19)
        Me.lblReportName.TabIndex = 4
        Me.lblReportName.Text = "Report Name :"
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbrTools
        '
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshButton, Me._tbrToolsButton1, Me.ExportButton, Me._tbrToolsButton2, Me.EmailButton, Me.SearchButton, Me.txtSearch, Me.FindLabel, Me._tbrToolsButton3})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(673, 25)
        Me.tbrTools.TabIndex = 15
        '
        'RefreshButton
        '
        Me.RefreshButton.ForeColor = System.Drawing.Color.Red
        Me.RefreshButton.Image = My.Resources.Resources.refreshNew_1
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.White
        Me.RefreshButton.Name = "refreshex"
        Me.RefreshButton.Size = New System.Drawing.Size(66, 22)
        Me.RefreshButton.Tag = "refresh"
        Me.RefreshButton.Text = "&Refresh"
        '
        '_tbrToolsButton1
        '
        Me._tbrToolsButton1.Name = "_tbrToolsButton1"
        Me._tbrToolsButton1.Size = New System.Drawing.Size(6, 25)
        '
        'ExportButton
        '
        Me.ExportButton.ForeColor = System.Drawing.Color.Red
        Me.ExportButton.Image = My.Resources.Resources.export_report
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ExportButton.Name = "export"
        Me.ExportButton.Size = New System.Drawing.Size(60, 22)
        Me.ExportButton.Tag = "export"
        Me.ExportButton.Text = "E&xport"
        '
        '_tbrToolsButton2
        '
        Me._tbrToolsButton2.Name = "_tbrToolsButton2"
        Me._tbrToolsButton2.Size = New System.Drawing.Size(6, 25)
        '
        'EmailButton
        '
        Me.EmailButton.ForeColor = System.Drawing.Color.Red
        Me.EmailButton.Image = CType(resources.GetObject("email.Image"), System.Drawing.Image)
        Me.EmailButton.ImageTransparentColor = System.Drawing.Color.White
        Me.EmailButton.Name = "email"
        Me.EmailButton.Size = New System.Drawing.Size(61, 22)
        Me.EmailButton.Tag = "email"
        Me.EmailButton.Text = "E-&mail"
        '
        'SearchButton
        '
        Me.SearchButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SearchButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SearchButton.ForeColor = System.Drawing.Color.Red
        Me.SearchButton.Image = CType(resources.GetObject("search.Image"), System.Drawing.Image)
        Me.SearchButton.ImageTransparentColor = System.Drawing.Color.White
        Me.SearchButton.Name = "search"
        Me.SearchButton.Size = New System.Drawing.Size(23, 22)
        '
        'txtSearch
        '
        Me.txtSearch.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(100, 25)
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "lblFind"
        Me.FindLabel.Size = New System.Drawing.Size(30, 22)
        Me.FindLabel.Text = "Find"
        '
        '_tbrToolsButton3
        '
        Me._tbrToolsButton3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me._tbrToolsButton3.Name = "_tbrToolsButton3"
        Me._tbrToolsButton3.Size = New System.Drawing.Size(6, 25)
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.StatusPanel)
        Me.FraBack.Controls.Add(Me.Grd1)
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Controls.Add(Me.StatusLayout)
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.Size = New System.Drawing.Size(673, 454)
        Me.FraBack.TabIndex = 11
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.txtStatusTitle)
        Me.StatusPanel.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.StatusPanel.Controls.Add(Me.txtStatus)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 23)
        Me.StatusPanel.Name = "fraStatus"
        Me.StatusPanel.Size = New System.Drawing.Size(673, 431)
        Me.StatusPanel.TabIndex = 10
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
        'Grd1
        '
        Me.Grd1.AllowUserToResizeRows = False
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle13
        Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.DefaultCellStyle = DataGridViewCellStyle15
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 23)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.ReadOnly = True
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.RowHeadersDefaultCellStyle = DataGridViewCellStyle16
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.RowsDefaultCellStyle = DataGridViewCellStyle17
        Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grd1.Size = New System.Drawing.Size(673, 431)
        Me.Grd1.TabIndex = 9
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'FraDescription
        '
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraDescription.Location = New System.Drawing.Point(0, 23)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.Size = New System.Drawing.Size(673, 431)
        Me.FraDescription.TabIndex = 8
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.AllowDrop = True
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(141, 59)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(359, 21)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "[No data found]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'StatusLayout
        '
        Me.StatusLayout.BackColor = System.Drawing.SystemColors.Info
        Me.StatusLayout.ColumnCount = 3
        Me.StatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.StatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.StatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.StatusLayout.Controls.Add(Me.lblGeneratedDate, 0, 0)
        Me.StatusLayout.Controls.Add(Me.lblStatus, 1, 0)
        Me.StatusLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusLayout.Location = New System.Drawing.Point(0, 0)
        Me.StatusLayout.Name = "pnlCollectionStatus"
        Me.StatusLayout.RowCount = 1
        Me.StatusLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.StatusLayout.Size = New System.Drawing.Size(673, 23)
        Me.StatusLayout.TabIndex = 7
        '
        'lblGeneratedDate
        '
        Me.lblGeneratedDate.AutoSize = True
        Me.lblGeneratedDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGeneratedDate.Location = New System.Drawing.Point(3, 0)
        Me.lblGeneratedDate.Name = "lblGeneratedDate"
        Me.lblGeneratedDate.Size = New System.Drawing.Size(218, 23)
        Me.lblGeneratedDate.TabIndex = 0
        Me.lblGeneratedDate.Text = "Generated on:"
        Me.lblGeneratedDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatus.Location = New System.Drawing.Point(227, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(218, 23)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Status:"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmVulnerabilitiesReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(673, 527)
        Me.Controls.Add(Me.MainSplitter)
        Me.Name = "frmVulnerabilitiesReports"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Security Vulnerabilities Reports"
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel1.PerformLayout()
        Me.MainSplitter.Panel2.ResumeLayout(False)
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitter.ResumeLayout(False)
        Me.ReportDetailsBox.ResumeLayout(False)
        Me.ReportDetailsBox.PerformLayout()
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FraDescription.ResumeLayout(False)
        Me.StatusLayout.ResumeLayout(False)
        Me.StatusLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents ReportDetailsBox As System.Windows.Forms.GroupBox
    Friend WithEvents ReportNameBox As System.Windows.Forms.TextBox
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Friend WithEvents RefreshButton As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrToolsButton1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportButton As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbrToolsButton2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EmailButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SearchButton As System.Windows.Forms.ToolStripButton
    Public WithEvents txtSearch As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Public WithEvents _tbrToolsButton3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Public WithEvents txtStatusTitle As System.Windows.Forms.TextBox
    Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Public WithEvents Grd1 As DataGridView
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Public WithEvents FraDescription As Panel
    Public WithEvents lblDescription As Label
    Friend WithEvents StatusLayout As TableLayoutPanel
    Public WithEvents lblGeneratedDate As Label
    Public WithEvents lblStatus As Label
End Class
End Namespace
