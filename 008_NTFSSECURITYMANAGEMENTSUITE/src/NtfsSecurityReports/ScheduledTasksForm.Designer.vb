Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScheduleTask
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScheduleTask))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.fraTaskDesc = New System.Windows.Forms.Panel
        Me.TaskStatusLabel = New System.Windows.Forms.Label
        Me.txtSchedule = New System.Windows.Forms.TextBox
        Me.lblExportedFiles = New System.Windows.Forms.Label
        Me.lblRunAs = New System.Windows.Forms.Label
        Me.lblReportType = New System.Windows.Forms.Label
        Me.lblTaskName = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.LineSep1 = New System.Windows.Forms.Label
        Me.Line5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.cmdEditServ = New System.Windows.Forms.Button
        Me.cmdDelServ = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.lblCaption = New System.Windows.Forms.Label
        Me.ImgTask = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.flxSchDetails = New System.Windows.Forms.DataGridView
        Me.TaskNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RunAsColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SummaryTextBox = New System.Windows.Forms.RichTextBox
        Me.fraTaskDesc.SuspendLayout()
        CType(Me.flxSchDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraTaskDesc
        '
        Me.fraTaskDesc.BackColor = System.Drawing.SystemColors.Control
        Me.fraTaskDesc.Controls.Add(Me.TaskStatusLabel)
        Me.fraTaskDesc.Controls.Add(Me.txtSchedule)
        Me.fraTaskDesc.Controls.Add(Me.lblExportedFiles)
        Me.fraTaskDesc.Controls.Add(Me.lblRunAs)
        Me.fraTaskDesc.Controls.Add(Me.lblReportType)
        Me.fraTaskDesc.Controls.Add(Me.lblTaskName)
        Me.fraTaskDesc.Controls.Add(Me.Label4)
        Me.fraTaskDesc.Controls.Add(Me.Label3)
        Me.fraTaskDesc.Controls.Add(Me.Label2)
        Me.fraTaskDesc.Controls.Add(Me.Label1)
        Me.fraTaskDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraTaskDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTaskDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTaskDesc.Location = New System.Drawing.Point(153, -6)
        Me.fraTaskDesc.Name = "fraTaskDesc"
        Me.fraTaskDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTaskDesc.Size = New System.Drawing.Size(576, 105)
        Me.fraTaskDesc.TabIndex = 2
        Me.fraTaskDesc.Text = "Frame1"
        Me.fraTaskDesc.Visible = False
        '
        'TaskStatusLabel
        '
        Me.TaskStatusLabel.AutoSize = True
        Me.TaskStatusLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TaskStatusLabel.Location = New System.Drawing.Point(372, 52)
        Me.TaskStatusLabel.Name = "Label7"
        Me.TaskStatusLabel.Size = New System.Drawing.Size(74, 14)
        Me.TaskStatusLabel.TabIndex = 17
        Me.TaskStatusLabel.Text = "Task Status:"
        '
        'txtSchedule
        '
        Me.txtSchedule.AcceptsReturn = True
        Me.txtSchedule.BackColor = System.Drawing.SystemColors.Control
        Me.txtSchedule.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSchedule.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSchedule.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSchedule.Location = New System.Drawing.Point(88, 72)
        Me.txtSchedule.MaxLength = 0
        Me.txtSchedule.Multiline = True
        Me.txtSchedule.Name = "txtSchedule"
        Me.txtSchedule.ReadOnly = True
        Me.txtSchedule.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSchedule.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSchedule.Size = New System.Drawing.Size(483, 29)
        Me.txtSchedule.TabIndex = 2
        Me.txtSchedule.Text = "Test" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sample" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblExportedFiles
        '
        Me.lblExportedFiles.AutoSize = True
        Me.lblExportedFiles.BackColor = System.Drawing.SystemColors.Control
        Me.lblExportedFiles.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblExportedFiles.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportedFiles.ForeColor = System.Drawing.Color.Blue
        Me.lblExportedFiles.Location = New System.Drawing.Point(466, 52)
        Me.lblExportedFiles.Name = "lblExportedFiles"
        Me.lblExportedFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExportedFiles.Size = New System.Drawing.Size(93, 14)
        Me.lblExportedFiles.TabIndex = 16
        Me.lblExportedFiles.Text = "Click here to view"
        '
        'lblRunAs
        '
        Me.lblRunAs.BackColor = System.Drawing.SystemColors.Control
        Me.lblRunAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRunAs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRunAs.Location = New System.Drawing.Point(88, 32)
        Me.lblRunAs.Name = "lblRunAs"
        Me.lblRunAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRunAs.Size = New System.Drawing.Size(199, 15)
        Me.lblRunAs.TabIndex = 14
        '
        'lblReportType
        '
        Me.lblReportType.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportType.Location = New System.Drawing.Point(88, 52)
        Me.lblReportType.Name = "lblReportType"
        Me.lblReportType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportType.Size = New System.Drawing.Size(115, 15)
        Me.lblReportType.TabIndex = 13
        '
        'lblTaskName
        '
        Me.lblTaskName.BackColor = System.Drawing.SystemColors.Control
        Me.lblTaskName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTaskName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaskName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTaskName.Location = New System.Drawing.Point(88, 10)
        Me.lblTaskName.Name = "lblTaskName"
        Me.lblTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTaskName.Size = New System.Drawing.Size(209, 15)
        Me.lblTaskName.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(4, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(77, 15)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Run As:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(4, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(77, 15)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Task Type:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(4, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(77, 17)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Schedule:"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(4, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(77, 17)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Task Name:"
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwEnterprise.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.ImageKey = "task"
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 0)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.SelectedImageKey = "task"
        Me.tvwEnterprise.Size = New System.Drawing.Size(151, 433)
        Me.tvwEnterprise.TabIndex = 3
        '
        'LineSep1
        '
        Me.LineSep1.BackColor = System.Drawing.SystemColors.Window
        Me.LineSep1.Location = New System.Drawing.Point(144, 400)
        Me.LineSep1.Name = "LineSep1"
        Me.LineSep1.Size = New System.Drawing.Size(594, 1)
        Me.LineSep1.TabIndex = 10
        '
        'Line5
        '
        Me.Line5.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line5.Location = New System.Drawing.Point(152, 401)
        Me.Line5.Name = "Line5"
        Me.Line5.Size = New System.Drawing.Size(593, 1)
        Me.Line5.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.WindowText
        Me.Label6.Location = New System.Drawing.Point(153, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(593, 1)
        Me.Label6.TabIndex = 12
        Me.Label6.Visible = False
        '
        'cmdEditServ
        '
        Me.cmdEditServ.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditServ.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditServ.Enabled = False
        Me.cmdEditServ.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditServ.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditServ.Location = New System.Drawing.Point(153, 404)
        Me.cmdEditServ.Name = "cmdEditServ"
        Me.cmdEditServ.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditServ.Size = New System.Drawing.Size(77, 23)
        Me.cmdEditServ.TabIndex = 13
        Me.cmdEditServ.Text = "&Edit Task..."
        Me.cmdEditServ.UseVisualStyleBackColor = True
        '
        'cmdDelServ
        '
        Me.cmdDelServ.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDelServ.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelServ.Enabled = False
        Me.cmdDelServ.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelServ.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDelServ.Location = New System.Drawing.Point(236, 404)
        Me.cmdDelServ.Name = "cmdDelServ"
        Me.cmdDelServ.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelServ.Size = New System.Drawing.Size(77, 24)
        Me.cmdDelServ.TabIndex = 14
        Me.cmdDelServ.Text = "&Delete Task"
        Me.cmdDelServ.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.CausesValidation = False
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExit.Location = New System.Drawing.Point(657, 404)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExit.Size = New System.Drawing.Size(59, 23)
        Me.cmdExit.TabIndex = 15
        Me.cmdExit.Text = "&Close"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblCaption
        '
        Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCaption.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCaption.Location = New System.Drawing.Point(406, 408)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCaption.Size = New System.Drawing.Size(39, 14)
        Me.lblCaption.TabIndex = 16
        Me.lblCaption.Text = "Label1"
        Me.lblCaption.Visible = False
        '
        'ImgTask
        '
        Me.ImgTask.ImageStream = CType(resources.GetObject("ImgTask.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgTask.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgTask.Images.SetKeyName(0, "Task")
        '
        'StatusImages
        '
        Me.StatusImages.ImageStream = CType(resources.GetObject("test.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.StatusImages.TransparentColor = System.Drawing.Color.Transparent
        Me.StatusImages.Images.SetKeyName(0, "task")
        Me.StatusImages.Images.SetKeyName(1, "tasks")
        '
        'flxSchDetails
        '
        Me.flxSchDetails.AllowUserToAddRows = False
        Me.flxSchDetails.AllowUserToDeleteRows = False
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxSchDetails.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.flxSchDetails.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.flxSchDetails.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.flxSchDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.flxSchDetails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TaskNameColumn, Me.RunAsColumn})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.flxSchDetails.DefaultCellStyle = DataGridViewCellStyle5
        Me.flxSchDetails.Location = New System.Drawing.Point(153, 105)
        Me.flxSchDetails.MultiSelect = False
        Me.flxSchDetails.Name = "flxSchDetails"
        Me.flxSchDetails.ReadOnly = True
        Me.flxSchDetails.RowHeadersVisible = False
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxSchDetails.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.flxSchDetails.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.flxSchDetails.Size = New System.Drawing.Size(571, 295)
        Me.flxSchDetails.TabIndex = 17
        '
        'TaskNameColumn
        '
        Me.TaskNameColumn.HeaderText = "Column1"
        Me.TaskNameColumn.Name = "Column1"
        Me.TaskNameColumn.ReadOnly = True
        Me.TaskNameColumn.Width = 73
        '
        'RunAsColumn
        '
        Me.RunAsColumn.HeaderText = "Column2"
        Me.RunAsColumn.Name = "Column2"
        Me.RunAsColumn.ReadOnly = True
        Me.RunAsColumn.Width = 73
        '
        'SummaryTextBox
        '
        Me.SummaryTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.SummaryTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SummaryTextBox.Location = New System.Drawing.Point(153, 105)
        Me.SummaryTextBox.Name = "SummaryRichTextBox"
        Me.SummaryTextBox.ReadOnly = True
        Me.SummaryTextBox.Size = New System.Drawing.Size(571, 296)
        Me.SummaryTextBox.TabIndex = 18
        Me.SummaryTextBox.Text = ""
        Me.SummaryTextBox.Visible = False
        '
        'frmScheduleTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(719, 429)
        Me.Controls.Add(Me.SummaryTextBox)
        Me.Controls.Add(Me.flxSchDetails)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.cmdEditServ)
        Me.Controls.Add(Me.cmdDelServ)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Line5)
        Me.Controls.Add(Me.LineSep1)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Controls.Add(Me.fraTaskDesc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScheduleTask"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Scheduled Tasks"
        Me.fraTaskDesc.ResumeLayout(False)
        Me.fraTaskDesc.PerformLayout()
        CType(Me.flxSchDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents fraTaskDesc As System.Windows.Forms.Panel
    Public WithEvents txtSchedule As System.Windows.Forms.TextBox
    Public WithEvents lblExportedFiles As System.Windows.Forms.Label
    Public WithEvents lblRunAs As System.Windows.Forms.Label
    Public WithEvents lblReportType As System.Windows.Forms.Label
    Public WithEvents lblTaskName As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents LineSep1 As System.Windows.Forms.Label
    Public WithEvents Line5 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents cmdEditServ As System.Windows.Forms.Button
    Public WithEvents cmdDelServ As System.Windows.Forms.Button
    Public WithEvents cmdExit As System.Windows.Forms.Button
    Public WithEvents lblCaption As System.Windows.Forms.Label
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ImgTask As System.Windows.Forms.ImageList
    Public WithEvents StatusImages As System.Windows.Forms.ImageList
    Friend WithEvents TaskStatusLabel As System.Windows.Forms.Label
    Public WithEvents flxSchDetails As System.Windows.Forms.DataGridView
    Friend WithEvents TaskNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RunAsColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryTextBox As System.Windows.Forms.RichTextBox
End Class
End Namespace
