Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareReports
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareReports))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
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
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.BackPanel = New System.Windows.Forms.Panel()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.txtStatusTitle = New System.Windows.Forms.TextBox()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.Grd1 = New System.Windows.Forms.DataGridView()
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BannerPanel = New System.Windows.Forms.Panel()
        Me.StatusLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ReportDetailsPanel = New System.Windows.Forms.Panel()
        Me.LegendLabel = New System.Windows.Forms.Label()
        Me.txtCompareShare = New System.Windows.Forms.TextBox()
        Me.txtBaseShare = New System.Windows.Forms.TextBox()
        Me.lblCompare = New System.Windows.Forms.Label()
        Me.lblBase = New System.Windows.Forms.Label()
        Me.SourceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tbrTools.SuspendLayout()
        Me.BackPanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BannerPanel.SuspendLayout()
        Me.StatusLayoutPanel.SuspendLayout()
        Me.ReportDetailsPanel.SuspendLayout()
        CType(Me.SourceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbrTools
        '
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshButton, Me._tbrToolsButton1, Me.ExportButton, Me._tbrToolsButton2, Me.EmailButton, Me.SearchButton, Me.txtSearch, Me.FindLabel, Me._tbrToolsButton3})
        Me.tbrTools.Location = New System.Drawing.Point(0, 0)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.Size = New System.Drawing.Size(776, 25)
        Me.tbrTools.TabIndex = 1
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
        'IconImageList
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImageList16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "1397752026_32519.ico")
        Me.IconImageList.Images.SetKeyName(1, "Copy of networkexplorer.dll_I006b_0409.ico")
        Me.IconImageList.Images.SetKeyName(2, "Copy of netshell.dll_I0643_0409.ico")
        '
        'BackPanel
        '
        Me.BackPanel.Controls.Add(Me.ContentPanel)
        Me.BackPanel.Controls.Add(Me.BannerPanel)
        Me.BackPanel.Controls.Add(Me.ReportDetailsPanel)
        Me.BackPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackPanel.Location = New System.Drawing.Point(0, 25)
        Me.BackPanel.Name = "fraBack"
        Me.BackPanel.Size = New System.Drawing.Size(776, 391)
        Me.BackPanel.TabIndex = 3
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.FraDescription)
        Me.ContentPanel.Controls.Add(Me.StatusPanel)
        Me.ContentPanel.Controls.Add(Me.Grd1)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 80)
        Me.ContentPanel.Name = "fraPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(776, 311)
        Me.ContentPanel.TabIndex = 3
        '
        'FraDescription
        '
        Me.FraDescription.Controls.Add(Me.Label1)
        Me.FraDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraDescription.Location = New System.Drawing.Point(0, 0)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.Size = New System.Drawing.Size(776, 311)
        Me.FraDescription.TabIndex = 94
        Me.FraDescription.Visible = False
        '
        'Label1
        '
        Me.Label1.AllowDrop = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(141, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(359, 21)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "[No data found]"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'StatusPanel
        '
        Me.StatusPanel.Controls.Add(Me.txtStatusTitle)
        Me.StatusPanel.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.StatusPanel.Controls.Add(Me.txtStatus)
        Me.StatusPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusPanel.Location = New System.Drawing.Point(0, 0)
        Me.StatusPanel.Name = "fraStatus"
        Me.StatusPanel.Size = New System.Drawing.Size(776, 311)
        Me.StatusPanel.TabIndex = 11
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
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstColumn, Me.SecondColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grd1.DefaultCellStyle = DataGridViewCellStyle2
        Me.Grd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grd1.Location = New System.Drawing.Point(0, 0)
        Me.Grd1.Name = "Grd1"
        Me.Grd1.RowHeadersVisible = False
        Me.Grd1.Size = New System.Drawing.Size(776, 311)
        Me.Grd1.TabIndex = 0
        '
        'FirstColumn
        '
        Me.FirstColumn.HeaderText = "Column1"
        Me.FirstColumn.Name = "Column1"
        '
        'SecondColumn
        '
        Me.SecondColumn.HeaderText = "Column2"
        Me.SecondColumn.Name = "Column2"
        '
        'BannerPanel
        '
        Me.BannerPanel.BackColor = System.Drawing.SystemColors.Info
        Me.BannerPanel.Controls.Add(Me.StatusLayoutPanel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BannerPanel.Location = New System.Drawing.Point(0, 62)
        Me.BannerPanel.Name = "fraBanner"
        Me.BannerPanel.Size = New System.Drawing.Size(776, 18)
        Me.BannerPanel.TabIndex = 2
        '
        'StatusLayoutPanel
        '
        Me.StatusLayoutPanel.ColumnCount = 2
        Me.StatusLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatusLayoutPanel.Controls.Add(Me.StatusLabel, 1, 0)
        Me.StatusLayoutPanel.Controls.Add(Me.DescriptionLabel, 0, 0)
        Me.StatusLayoutPanel.Location = New System.Drawing.Point(3, 0)
        Me.StatusLayoutPanel.Name = "pnlStatus"
        Me.StatusLayoutPanel.RowCount = 1
        Me.StatusLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.StatusLayoutPanel.Size = New System.Drawing.Size(764, 18)
        Me.StatusLayoutPanel.TabIndex = 0
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Location = New System.Drawing.Point(385, 0)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(376, 18)
        Me.StatusLabel.TabIndex = 1
        Me.StatusLabel.Text = "Status :"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 0)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(376, 18)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Generated on :"
        '
        'ReportDetailsPanel
        '
        Me.ReportDetailsPanel.Controls.Add(Me.LegendLabel)
        Me.ReportDetailsPanel.Controls.Add(Me.txtCompareShare)
        Me.ReportDetailsPanel.Controls.Add(Me.txtBaseShare)
        Me.ReportDetailsPanel.Controls.Add(Me.lblCompare)
        Me.ReportDetailsPanel.Controls.Add(Me.lblBase)
        Me.ReportDetailsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDetailsPanel.Location = New System.Drawing.Point(0, 0)
        Me.ReportDetailsPanel.Name = "fraReportDetails"
        Me.ReportDetailsPanel.Size = New System.Drawing.Size(776, 62)
        Me.ReportDetailsPanel.TabIndex = 0
        '
        'LegendLabel
        '
        Me.LegendLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LegendLabel.AutoSize = True
        Me.LegendLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LegendLabel.Location = New System.Drawing.Point(526, 38)
        Me.LegendLabel.Name = "lbllegend"
        Me.LegendLabel.Size = New System.Drawing.Size(247, 13)
        Me.LegendLabel.TabIndex = 4
        Me.LegendLabel.Text = "B- Base Shared Folder, C- Compare Shared Folder"
        Me.LegendLabel.Visible = False
        '
        'txtCompareShare
        '
        Me.txtCompareShare.Location = New System.Drawing.Point(165, 35)
        Me.txtCompareShare.Name = "txtCompareShare"
        Me.txtCompareShare.ReadOnly = True
        Me.txtCompareShare.Size = New System.Drawing.Size(356, 20)
        Me.txtCompareShare.TabIndex = 3
        '
        'txtBaseShare
        '
        Me.txtBaseShare.Location = New System.Drawing.Point(165, 8)
        Me.txtBaseShare.Name = "txtBaseShare"
        Me.txtBaseShare.ReadOnly = True
        Me.txtBaseShare.Size = New System.Drawing.Size(356, 20)
        Me.txtBaseShare.TabIndex = 2
        '
        'lblCompare
        '
        Me.lblCompare.AutoSize = True
        Me.lblCompare.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompare.Location = New System.Drawing.Point(6, 38)
        Me.lblCompare.Name = "lblCompare"
        Me.lblCompare.Size = New System.Drawing.Size(113, 13)
        Me.lblCompare.TabIndex = 1
        Me.lblCompare.Text = "Folder to compare:"
        '
        'lblBase
        '
        Me.lblBase.AutoSize = True
        Me.lblBase.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBase.Location = New System.Drawing.Point(6, 8)
        Me.lblBase.Name = "lblBase"
        Me.lblBase.Size = New System.Drawing.Size(153, 13)
        Me.lblBase.TabIndex = 0
        Me.lblBase.Text = "Baseline reference Folder:"
        '
        'frmCompareReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(776, 416)
        Me.Controls.Add(Me.BackPanel)
        Me.Controls.Add(Me.tbrTools)
        Me.Name = "frmCompareReports"
        Me.ShowIcon = False
        Me.Text = "Compare ACLs"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.BackPanel.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        Me.StatusPanel.ResumeLayout(False)
        Me.StatusPanel.PerformLayout()
        CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BannerPanel.ResumeLayout(False)
        Me.StatusLayoutPanel.ResumeLayout(False)
        Me.StatusLayoutPanel.PerformLayout()
        Me.ReportDetailsPanel.ResumeLayout(False)
        Me.ReportDetailsPanel.PerformLayout()
        CType(Me.SourceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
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
    Friend WithEvents SourceBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Friend WithEvents BackPanel As System.Windows.Forms.Panel
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents StatusPanel As System.Windows.Forms.Panel
    Public WithEvents txtStatusTitle As System.Windows.Forms.TextBox
    Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Public WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BannerPanel As System.Windows.Forms.Panel
    Friend WithEvents StatusLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ReportDetailsPanel As System.Windows.Forms.Panel
    Public WithEvents txtCompareShare As System.Windows.Forms.TextBox
    Public WithEvents txtBaseShare As System.Windows.Forms.TextBox
    Public WithEvents lblCompare As System.Windows.Forms.Label
    Public WithEvents lblBase As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LegendLabel As System.Windows.Forms.Label
#End Region
End Class
End Namespace
