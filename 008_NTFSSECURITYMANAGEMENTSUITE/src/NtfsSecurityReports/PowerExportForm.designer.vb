Namespace NtfsSecurityReports
Partial Class PowerExportForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PowerExportForm))
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.fraBanner = New System.Windows.Forms.Panel
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblAction = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.fraSummary = New System.Windows.Forms.Panel
        Me.grdSummary = New System.Windows.Forms.DataGridView
        Me.SummaryColumnOne = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SummaryColumnTwo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtSchedule = New System.Windows.Forms.TextBox
        Me.lblCaption = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.lblReportType = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblTaskName = New System.Windows.Forms.Label
        Me.lblRunAs = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdBack = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.fraScheduleSettings = New System.Windows.Forms.Panel
        Me.FrmScheduleInfo1 = New System.Windows.Forms.GroupBox
        Me.WeekIntervalUpDown = New System.Windows.Forms.NumericUpDown
        Me.chkday1 = New System.Windows.Forms.CheckBox
        Me.chkday2 = New System.Windows.Forms.CheckBox
        Me.chkday3 = New System.Windows.Forms.CheckBox
        Me.chkday4 = New System.Windows.Forms.CheckBox
        Me.chkday5 = New System.Windows.Forms.CheckBox
        Me.chkday6 = New System.Windows.Forms.CheckBox
        Me.chkday0 = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.FrmScheduleInfo0 = New System.Windows.Forms.GroupBox
        Me.UDDay = New System.Windows.Forms.NumericUpDown
        Me.lblEvery = New System.Windows.Forms.Label
        Me.lblDays = New System.Windows.Forms.Label
        Me.FrmScheduleInfo3 = New System.Windows.Forms.GroupBox
        Me.DtpOnce = New System.Windows.Forms.DateTimePicker
        Me.Label15 = New System.Windows.Forms.Label
        Me.FrmScheduleInfo4 = New System.Windows.Forms.GroupBox
        Me.UDMin = New System.Windows.Forms.NumericUpDown
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.FrmScheduleInfo2 = New System.Windows.Forms.GroupBox
        Me.UDMonthDay = New System.Windows.Forms.NumericUpDown
        Me.cmdMonths = New System.Windows.Forms.Button
        Me.OptDay = New System.Windows.Forms.RadioButton
        Me.OptThe = New System.Windows.Forms.RadioButton
        Me.WeekOrdinalComboBox = New System.Windows.Forms.ComboBox
        Me.cboday = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.optGenReport0 = New System.Windows.Forms.RadioButton
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker
        Me.Frame10 = New System.Windows.Forms.GroupBox
        Me.cmdAdvanced = New System.Windows.Forms.Button
        Me.TxtTaskName = New System.Windows.Forms.TextBox
        Me.optGenReport1 = New System.Windows.Forms.RadioButton
        Me.cmdSetpassword = New System.Windows.Forms.Button
        Me.txtRunas = New System.Windows.Forms.TextBox
        Me.cboScheduleTask = New System.Windows.Forms.ComboBox
        Me.lblStartTime = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblScheduledTask = New System.Windows.Forms.Label
        Me.fraReports = New System.Windows.Forms.Panel
        Me.tvwReports = New System.Windows.Forms.TreeView
        Me.ImgListTvw = New System.Windows.Forms.ImageList(Me._components)
        Me.cboReportCategory = New System.Windows.Forms.ComboBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.fraUserListSelection = New System.Windows.Forms.Panel
        Me.grdSelectedAccounts = New System.Windows.Forms.DataGridView
        Me.MoveUpButton = New System.Windows.Forms.Button
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.DetailLabel = New System.Windows.Forms.Label
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.txtPermissionsReportTitle1 = New System.Windows.Forms.TextBox
        Me.lvwAccountsList = New System.Windows.Forms.ListView
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.fraServerSelForShareList = New System.Windows.Forms.Panel
        Me.grdFolders = New System.Windows.Forms.DataGridView
        Me.chkFiles = New System.Windows.Forms.CheckBox
        Me.chkIncludeMember = New System.Windows.Forms.CheckBox
        Me.ActionButton = New System.Windows.Forms.Button
        Me.SecondaryButton = New System.Windows.Forms.Button
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox
        Me.ShareCheckBox = New System.Windows.Forms.CheckBox
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.Label29 = New System.Windows.Forms.Label
        Me.SelectionComboBox = New System.Windows.Forms.ComboBox
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox
        Me.txtPermissionsReportTitle2 = New System.Windows.Forms.TextBox
        Me.cmdAddFolder = New System.Windows.Forms.Button
        Me.txtFolderPath = New System.Windows.Forms.TextBox
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button
        Me.cmdDomainList = New System.Windows.Forms.Button
        Me.lblHideIdenticalPerm = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.fraExportSettings = New System.Windows.Forms.Panel
        Me.lblExcelVersion = New System.Windows.Forms.Label
        Me.cmbExcelVersion = New System.Windows.Forms.ComboBox
        Me.lblEvalInfo = New System.Windows.Forms.Label
        Me.txttoaddress = New System.Windows.Forms.RichTextBox
        Me.cmdAdditionalSettings = New System.Windows.Forms.Button
        Me.cmdcheckname = New System.Windows.Forms.Button
        Me.chkcompress = New System.Windows.Forms.CheckBox
        Me.cbofileformat = New System.Windows.Forms.ComboBox
        Me.lblexportformat = New System.Windows.Forms.Label
        Me.lbltoaddress = New System.Windows.Forms.Label
        Me.chkemail = New System.Windows.Forms.CheckBox
        Me.ChkExport = New System.Windows.Forms.CheckBox
        Me.txtExportPath = New System.Windows.Forms.TextBox
        Me.CmdBrowse = New System.Windows.Forms.Button
        Me.lblExportPath = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me._components)
        Me.ToolTip3 = New System.Windows.Forms.ToolTip(Me._components)
        Me.FraBottomsep = New System.Windows.Forms.GroupBox
        Me.lblSelected = New System.Windows.Forms.Label
        Me.cboReports = New System.Windows.Forms.ComboBox
        Me.fraBanner.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSummary.SuspendLayout()
        CType(Me.grdSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraScheduleSettings.SuspendLayout()
        Me.FrmScheduleInfo1.SuspendLayout()
        CType(Me.WeekIntervalUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo0.SuspendLayout()
        CType(Me.UDDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo3.SuspendLayout()
        Me.FrmScheduleInfo4.SuspendLayout()
        CType(Me.UDMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmScheduleInfo2.SuspendLayout()
        CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraReports.SuspendLayout()
        Me.fraUserListSelection.SuspendLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraServerSelForShareList.SuspendLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraExportSettings.SuspendLayout()
        Me.SuspendLayout()
        'fraBanner
        Me.fraBanner.BackColor = System.Drawing.Color.White
        Me.fraBanner.Controls.Add(Me.Picture1)
        Me.fraBanner.Controls.Add(Me.lblDescription)
        Me.fraBanner.Controls.Add(Me.lblAction)
        Me.fraBanner.Controls.Add(Me.lblInfo)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, -4)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(616, 81)
        Me.fraBanner.TabIndex = 78
        'Picture1
        Me.Picture1.BackColor = System.Drawing.Color.White
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(570, 27)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(32, 32)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 92
        Me.Picture1.TabStop = False
        'lblDescription
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(15, 22)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(551, 57)
        Me.lblDescription.TabIndex = 80
        Me.lblDescription.Text = "Descriptive text"
        'lblAction
        Me.lblAction.AutoSize = True
        Me.lblAction.BackColor = System.Drawing.Color.Transparent
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(106, 7)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(99, 14)
        Me.lblAction.TabIndex = 79
        Me.lblAction.Text = "Select &Report: "
        'lblInfo
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(6, 7)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(99, 14)
        Me.lblInfo.TabIndex = 78
        Me.lblInfo.Text = "Select &Report: "
        'fraSummary
        Me.fraSummary.BackColor = System.Drawing.SystemColors.Control
        Me.fraSummary.Controls.Add(Me.grdSummary)
        Me.fraSummary.Controls.Add(Me.txtSchedule)
        Me.fraSummary.Controls.Add(Me.lblCaption)
        Me.fraSummary.Controls.Add(Me.Label17)
        Me.fraSummary.Controls.Add(Me.Label16)
        Me.fraSummary.Controls.Add(Me.lblReportType)
        Me.fraSummary.Controls.Add(Me.Label14)
        Me.fraSummary.Controls.Add(Me.Label10)
        Me.fraSummary.Controls.Add(Me.lblTaskName)
        Me.fraSummary.Controls.Add(Me.lblRunAs)
        Me.fraSummary.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraSummary.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSummary.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSummary.Location = New System.Drawing.Point(0, 79)
        Me.fraSummary.Name = "fraSummary"
        Me.fraSummary.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSummary.Size = New System.Drawing.Size(618, 331)
        Me.fraSummary.TabIndex = 79
        'grdSummary
        Me.grdSummary.AllowUserToAddRows = False
        Me.grdSummary.AllowUserToDeleteRows = False
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdSummary.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.grdSummary.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdSummary.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.grdSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SummaryColumnOne, Me.SummaryColumnTwo})
        Me.grdSummary.Location = New System.Drawing.Point(22, 78)
        Me.grdSummary.MultiSelect = False
        Me.grdSummary.Name = "grdSummary"
        Me.grdSummary.ReadOnly = True
        Me.grdSummary.RowHeadersVisible = False
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdSummary.RowsDefaultCellStyle = DataGridViewCellStyle10
        Me.grdSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSummary.Size = New System.Drawing.Size(593, 251)
        Me.grdSummary.TabIndex = 72
        'SummaryColumnOne
        Me.SummaryColumnOne.HeaderText = "Column1"
        Me.SummaryColumnOne.Name = "DataGridViewTextBoxColumn3"
        Me.SummaryColumnOne.ReadOnly = True
        'SummaryColumnTwo
        Me.SummaryColumnTwo.HeaderText = "Column2"
        Me.SummaryColumnTwo.Name = "DataGridViewTextBoxColumn4"
        Me.SummaryColumnTwo.ReadOnly = True
        'txtSchedule
        Me.txtSchedule.AcceptsReturn = True
        Me.txtSchedule.BackColor = System.Drawing.SystemColors.Control
        Me.txtSchedule.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSchedule.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSchedule.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSchedule.Location = New System.Drawing.Point(104, 46)
        Me.txtSchedule.MaxLength = 0
        Me.txtSchedule.Multiline = True
        Me.txtSchedule.Name = "txtSchedule"
        Me.txtSchedule.ReadOnly = True
        Me.txtSchedule.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSchedule.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSchedule.Size = New System.Drawing.Size(501, 25)
        Me.txtSchedule.TabIndex = 71
        Me.txtSchedule.Text = "Test" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Taylor" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        'lblCaption
        Me.lblCaption.AutoSize = True
        Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCaption.Location = New System.Drawing.Point(8, 108)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCaption.Size = New System.Drawing.Size(54, 13)
        Me.lblCaption.TabIndex = 127
        Me.lblCaption.Text = "lblCaption"
        Me.lblCaption.Visible = False
        'Label17
        Me.Label17.BackColor = System.Drawing.SystemColors.Control
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(20, 50)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(77, 16)
        Me.Label17.TabIndex = 126
        Me.Label17.Text = "Schedule:"
        'Label16
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(396, 6)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(80, 14)
        Me.Label16.TabIndex = 125
        Me.Label16.Text = "Report Type:"
        'lblReportType
        Me.lblReportType.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportType.Location = New System.Drawing.Point(481, 6)
        Me.lblReportType.Name = "lblReportType"
        Me.lblReportType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportType.Size = New System.Drawing.Size(130, 18)
        Me.lblReportType.TabIndex = 124
        Me.lblReportType.Text = "Standard Report"
        'Label14
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(20, 6)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(77, 16)
        Me.Label14.TabIndex = 123
        Me.Label14.Text = "Task Name:"
        'Label10
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(20, 26)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(77, 14)
        Me.Label10.TabIndex = 122
        Me.Label10.Text = "Run As:"
        'lblTaskName
        Me.lblTaskName.BackColor = System.Drawing.SystemColors.Control
        Me.lblTaskName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTaskName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaskName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTaskName.Location = New System.Drawing.Point(104, 6)
        Me.lblTaskName.Name = "lblTaskName"
        Me.lblTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTaskName.Size = New System.Drawing.Size(209, 14)
        Me.lblTaskName.TabIndex = 121
        Me.lblTaskName.Text = "TESTSTD"
        'lblRunAs
        Me.lblRunAs.BackColor = System.Drawing.SystemColors.Control
        Me.lblRunAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRunAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRunAs.Location = New System.Drawing.Point(104, 26)
        Me.lblRunAs.Name = "lblRunAs"
        Me.lblRunAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRunAs.Size = New System.Drawing.Size(199, 14)
        Me.lblRunAs.TabIndex = 120
        Me.lblRunAs.Text = "DEVELOPMENT\Taylor"
        'cmdClose
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(545, 432)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(71, 21)
        Me.cmdClose.TabIndex = 82
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = True
        'cmdBack
        Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBack.Location = New System.Drawing.Point(389, 432)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBack.Size = New System.Drawing.Size(71, 21)
        Me.cmdBack.TabIndex = 80
        Me.cmdBack.Text = "&Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        'cmdNext
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNext.Location = New System.Drawing.Point(468, 432)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNext.Size = New System.Drawing.Size(71, 21)
        Me.cmdNext.TabIndex = 81
        Me.cmdNext.Text = "&Cancel"
        Me.cmdNext.UseVisualStyleBackColor = True
        'fraScheduleSettings
        Me.fraScheduleSettings.BackColor = System.Drawing.SystemColors.Control
        Me.fraScheduleSettings.Controls.Add(Me.FrmScheduleInfo1)
        Me.fraScheduleSettings.Controls.Add(Me.FrmScheduleInfo0)
        Me.fraScheduleSettings.Controls.Add(Me.FrmScheduleInfo3)
        Me.fraScheduleSettings.Controls.Add(Me.FrmScheduleInfo4)
        Me.fraScheduleSettings.Controls.Add(Me.FrmScheduleInfo2)
        Me.fraScheduleSettings.Controls.Add(Me.optGenReport0)
        Me.fraScheduleSettings.Controls.Add(Me.dtpStartTime)
        Me.fraScheduleSettings.Controls.Add(Me.Frame10)
        Me.fraScheduleSettings.Controls.Add(Me.cmdAdvanced)
        Me.fraScheduleSettings.Controls.Add(Me.TxtTaskName)
        Me.fraScheduleSettings.Controls.Add(Me.optGenReport1)
        Me.fraScheduleSettings.Controls.Add(Me.cmdSetpassword)
        Me.fraScheduleSettings.Controls.Add(Me.txtRunas)
        Me.fraScheduleSettings.Controls.Add(Me.cboScheduleTask)
        Me.fraScheduleSettings.Controls.Add(Me.lblStartTime)
        Me.fraScheduleSettings.Controls.Add(Me.Label9)
        Me.fraScheduleSettings.Controls.Add(Me.Label4)
        Me.fraScheduleSettings.Controls.Add(Me.Label3)
        Me.fraScheduleSettings.Controls.Add(Me.lblScheduledTask)
        Me.fraScheduleSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraScheduleSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraScheduleSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraScheduleSettings.Location = New System.Drawing.Point(0, 79)
        Me.fraScheduleSettings.Name = "fraScheduleSettings"
        Me.fraScheduleSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraScheduleSettings.Size = New System.Drawing.Size(618, 331)
        Me.fraScheduleSettings.TabIndex = 83
        'FrmScheduleInfo1
        Me.FrmScheduleInfo1.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo1.Controls.Add(Me.WeekIntervalUpDown)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday1)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday2)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday3)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday4)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday5)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday6)
        Me.FrmScheduleInfo1.Controls.Add(Me.chkday0)
        Me.FrmScheduleInfo1.Controls.Add(Me.Label6)
        Me.FrmScheduleInfo1.Controls.Add(Me.Label11)
        Me.FrmScheduleInfo1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo1.Location = New System.Drawing.Point(24, 136)
        Me.FrmScheduleInfo1.Name = "FrmScheduleInfo1"
        Me.FrmScheduleInfo1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo1.Size = New System.Drawing.Size(375, 90)
        Me.FrmScheduleInfo1.TabIndex = 101
        Me.FrmScheduleInfo1.TabStop = False
        Me.FrmScheduleInfo1.Text = "Schedule Task Weekly"
        Me.FrmScheduleInfo1.Visible = False
        'WeekIntervalUpDown
        Me.WeekIntervalUpDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.WeekIntervalUpDown.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WeekIntervalUpDown.Location = New System.Drawing.Point(50, 15)
        Me.WeekIntervalUpDown.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.WeekIntervalUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.WeekIntervalUpDown.Name = "UDWeek"
        Me.WeekIntervalUpDown.Size = New System.Drawing.Size(64, 21)
        Me.WeekIntervalUpDown.TabIndex = 36
        Me.WeekIntervalUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'chkday1
        Me.chkday1.BackColor = System.Drawing.SystemColors.Control
        Me.chkday1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday1.Location = New System.Drawing.Point(200, 25)
        Me.chkday1.Name = "chkday1"
        Me.chkday1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday1.Size = New System.Drawing.Size(51, 16)
        Me.chkday1.TabIndex = 39
        Me.chkday1.Text = "Tue"
        Me.chkday1.UseVisualStyleBackColor = False
        'chkday2
        Me.chkday2.BackColor = System.Drawing.SystemColors.Control
        Me.chkday2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday2.Location = New System.Drawing.Point(200, 41)
        Me.chkday2.Name = "chkday2"
        Me.chkday2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday2.Size = New System.Drawing.Size(51, 16)
        Me.chkday2.TabIndex = 40
        Me.chkday2.Text = "Wed"
        Me.chkday2.UseVisualStyleBackColor = False
        'chkday3
        Me.chkday3.BackColor = System.Drawing.SystemColors.Control
        Me.chkday3.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday3.Location = New System.Drawing.Point(200, 57)
        Me.chkday3.Name = "chkday3"
        Me.chkday3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday3.Size = New System.Drawing.Size(51, 16)
        Me.chkday3.TabIndex = 41
        Me.chkday3.Text = "Thu"
        Me.chkday3.UseVisualStyleBackColor = False
        'chkday4
        Me.chkday4.BackColor = System.Drawing.SystemColors.Control
        Me.chkday4.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday4.Location = New System.Drawing.Point(200, 72)
        Me.chkday4.Name = "chkday4"
        Me.chkday4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday4.Size = New System.Drawing.Size(51, 16)
        Me.chkday4.TabIndex = 42
        Me.chkday4.Text = "Fri"
        Me.chkday4.UseVisualStyleBackColor = False
        'chkday5
        Me.chkday5.BackColor = System.Drawing.SystemColors.Control
        Me.chkday5.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday5.Location = New System.Drawing.Point(258, 9)
        Me.chkday5.Name = "chkday5"
        Me.chkday5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday5.Size = New System.Drawing.Size(49, 16)
        Me.chkday5.TabIndex = 43
        Me.chkday5.Text = "Sat"
        Me.chkday5.UseVisualStyleBackColor = False
        'chkday6
        Me.chkday6.BackColor = System.Drawing.SystemColors.Control
        Me.chkday6.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday6.Location = New System.Drawing.Point(258, 25)
        Me.chkday6.Name = "chkday6"
        Me.chkday6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday6.Size = New System.Drawing.Size(49, 16)
        Me.chkday6.TabIndex = 44
        Me.chkday6.Text = "Sun"
        Me.chkday6.UseVisualStyleBackColor = False
        'chkday0
        Me.chkday0.BackColor = System.Drawing.SystemColors.Control
        Me.chkday0.Checked = True
        Me.chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkday0.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkday0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkday0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkday0.Location = New System.Drawing.Point(200, 9)
        Me.chkday0.Name = "chkday0"
        Me.chkday0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkday0.Size = New System.Drawing.Size(51, 16)
        Me.chkday0.TabIndex = 38
        Me.chkday0.Text = "Mon"
        Me.chkday0.UseVisualStyleBackColor = False
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(118, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 103
        Me.Label6.Text = "week(s) on: "
        'Label11
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(14, 17)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(35, 13)
        Me.Label11.TabIndex = 102
        Me.Label11.Text = "&Every"
        'FrmScheduleInfo0
        Me.FrmScheduleInfo0.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo0.Controls.Add(Me.UDDay)
        Me.FrmScheduleInfo0.Controls.Add(Me.lblEvery)
        Me.FrmScheduleInfo0.Controls.Add(Me.lblDays)
        Me.FrmScheduleInfo0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo0.Location = New System.Drawing.Point(24, 136)
        Me.FrmScheduleInfo0.Name = "FrmScheduleInfo0"
        Me.FrmScheduleInfo0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo0.Size = New System.Drawing.Size(375, 90)
        Me.FrmScheduleInfo0.TabIndex = 104
        Me.FrmScheduleInfo0.TabStop = False
        Me.FrmScheduleInfo0.Text = "Schedule Task Daily"
        'UDDay
        Me.UDDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDDay.Location = New System.Drawing.Point(50, 26)
        Me.UDDay.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.UDDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDDay.Name = "UDDay"
        Me.UDDay.Size = New System.Drawing.Size(64, 21)
        Me.UDDay.TabIndex = 107
        Me.UDDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'lblEvery
        Me.lblEvery.AutoSize = True
        Me.lblEvery.BackColor = System.Drawing.Color.Transparent
        Me.lblEvery.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEvery.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvery.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEvery.Location = New System.Drawing.Point(16, 28)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEvery.Size = New System.Drawing.Size(35, 13)
        Me.lblEvery.TabIndex = 106
        Me.lblEvery.Text = "&Every"
        'lblDays
        Me.lblDays.AutoSize = True
        Me.lblDays.BackColor = System.Drawing.Color.Transparent
        Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDays.Location = New System.Drawing.Point(120, 28)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDays.Size = New System.Drawing.Size(38, 13)
        Me.lblDays.TabIndex = 105
        Me.lblDays.Text = "day(s)"
        'FrmScheduleInfo3
        Me.FrmScheduleInfo3.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo3.Controls.Add(Me.DtpOnce)
        Me.FrmScheduleInfo3.Controls.Add(Me.Label15)
        Me.FrmScheduleInfo3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo3.Location = New System.Drawing.Point(24, 136)
        Me.FrmScheduleInfo3.Name = "FrmScheduleInfo3"
        Me.FrmScheduleInfo3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo3.Size = New System.Drawing.Size(375, 90)
        Me.FrmScheduleInfo3.TabIndex = 32
        Me.FrmScheduleInfo3.TabStop = False
        Me.FrmScheduleInfo3.Visible = False
        'DtpOnce
        Me.DtpOnce.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpOnce.Location = New System.Drawing.Point(78, 21)
        Me.DtpOnce.Name = "DtpOnce"
        Me.DtpOnce.Size = New System.Drawing.Size(198, 21)
        Me.DtpOnce.TabIndex = 108
        'Label15
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(18, 24)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(45, 13)
        Me.Label15.TabIndex = 107
        Me.Label15.Text = "&Run on:"
        'FrmScheduleInfo4
        Me.FrmScheduleInfo4.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo4.Controls.Add(Me.UDMin)
        Me.FrmScheduleInfo4.Controls.Add(Me.Label12)
        Me.FrmScheduleInfo4.Controls.Add(Me.Label13)
        Me.FrmScheduleInfo4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo4.Location = New System.Drawing.Point(24, 136)
        Me.FrmScheduleInfo4.Name = "FrmScheduleInfo4"
        Me.FrmScheduleInfo4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo4.Size = New System.Drawing.Size(375, 90)
        Me.FrmScheduleInfo4.TabIndex = 98
        Me.FrmScheduleInfo4.TabStop = False
        Me.FrmScheduleInfo4.Text = "Schedule Task When Idle"
        Me.FrmScheduleInfo4.Visible = False
        'UDMin
        Me.UDMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDMin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDMin.Location = New System.Drawing.Point(206, 23)
        Me.UDMin.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.UDMin.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UDMin.Name = "UDMin"
        Me.UDMin.Size = New System.Drawing.Size(45, 21)
        Me.UDMin.TabIndex = 101
        Me.UDMin.Value = New Decimal(New Integer() {10, 0, 0, 0})
        'Label12
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(16, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(189, 13)
        Me.Label12.TabIndex = 100
        Me.Label12.Text = "&When the computer has been idle for:"
        'Label13
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(255, 26)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(52, 13)
        Me.Label13.TabIndex = 99
        Me.Label13.Text = "minute(s)"
        'FrmScheduleInfo2
        Me.FrmScheduleInfo2.BackColor = System.Drawing.SystemColors.Control
        Me.FrmScheduleInfo2.Controls.Add(Me.UDMonthDay)
        Me.FrmScheduleInfo2.Controls.Add(Me.cmdMonths)
        Me.FrmScheduleInfo2.Controls.Add(Me.OptDay)
        Me.FrmScheduleInfo2.Controls.Add(Me.OptThe)
        Me.FrmScheduleInfo2.Controls.Add(Me.WeekOrdinalComboBox)
        Me.FrmScheduleInfo2.Controls.Add(Me.cboday)
        Me.FrmScheduleInfo2.Controls.Add(Me.Label5)
        Me.FrmScheduleInfo2.Controls.Add(Me.Label7)
        Me.FrmScheduleInfo2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrmScheduleInfo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrmScheduleInfo2.Location = New System.Drawing.Point(24, 136)
        Me.FrmScheduleInfo2.Name = "FrmScheduleInfo2"
        Me.FrmScheduleInfo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrmScheduleInfo2.Size = New System.Drawing.Size(375, 90)
        Me.FrmScheduleInfo2.TabIndex = 93
        Me.FrmScheduleInfo2.TabStop = False
        Me.FrmScheduleInfo2.Text = "Schedule Task Monthly"
        Me.FrmScheduleInfo2.Visible = False
        'UDMonthDay
        Me.UDMonthDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.UDMonthDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDMonthDay.Location = New System.Drawing.Point(61, 19)
        Me.UDMonthDay.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.UDMonthDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDMonthDay.Name = "UDMonthDay"
        Me.UDMonthDay.Size = New System.Drawing.Size(43, 21)
        Me.UDMonthDay.TabIndex = 47
        Me.UDMonthDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'cmdMonths
        Me.cmdMonths.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMonths.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMonths.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMonths.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMonths.Location = New System.Drawing.Point(10, 63)
        Me.cmdMonths.Name = "cmdMonths"
        Me.cmdMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMonths.Size = New System.Drawing.Size(89, 21)
        Me.cmdMonths.TabIndex = 51
        Me.cmdMonths.Text = "Select &Months"
        Me.cmdMonths.UseVisualStyleBackColor = False
        'OptDay
        Me.OptDay.BackColor = System.Drawing.SystemColors.Control
        Me.OptDay.Checked = True
        Me.OptDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptDay.Location = New System.Drawing.Point(12, 17)
        Me.OptDay.Name = "OptDay"
        Me.OptDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptDay.Size = New System.Drawing.Size(45, 18)
        Me.OptDay.TabIndex = 95
        Me.OptDay.TabStop = True
        Me.OptDay.Text = "Da&y"
        Me.OptDay.UseVisualStyleBackColor = False
        'OptThe
        Me.OptThe.BackColor = System.Drawing.SystemColors.Control
        Me.OptThe.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptThe.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptThe.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptThe.Location = New System.Drawing.Point(12, 41)
        Me.OptThe.Name = "OptThe"
        Me.OptThe.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptThe.Size = New System.Drawing.Size(45, 18)
        Me.OptThe.TabIndex = 94
        Me.OptThe.TabStop = True
        Me.OptThe.Text = "Th&e"
        Me.OptThe.UseVisualStyleBackColor = False
        'WeekOrdinalComboBox
        Me.WeekOrdinalComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.WeekOrdinalComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.WeekOrdinalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WeekOrdinalComboBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WeekOrdinalComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.WeekOrdinalComboBox.Items.AddRange(New Object() {"First", "Second", "Third", "Fourth", "last"})
        Me.WeekOrdinalComboBox.Location = New System.Drawing.Point(62, 41)
        Me.WeekOrdinalComboBox.Name = "cboWeek"
        Me.WeekOrdinalComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WeekOrdinalComboBox.Size = New System.Drawing.Size(77, 21)
        Me.WeekOrdinalComboBox.TabIndex = 49
        'cboday
        Me.cboday.BackColor = System.Drawing.SystemColors.Window
        Me.cboday.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboday.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboday.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboday.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboday.Items.AddRange(New Object() {"Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"})
        Me.cboday.Location = New System.Drawing.Point(146, 41)
        Me.cboday.Name = "cboday"
        Me.cboday.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboday.Size = New System.Drawing.Size(105, 21)
        Me.cboday.TabIndex = 50
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(254, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(82, 13)
        Me.Label5.TabIndex = 97
        Me.Label5.Text = "of the month(s)"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(110, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 96
        Me.Label7.Text = "of the month(s)"
        'optGenReport0
        Me.optGenReport0.BackColor = System.Drawing.SystemColors.Control
        Me.optGenReport0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGenReport0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGenReport0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGenReport0.Location = New System.Drawing.Point(452, 22)
        Me.optGenReport0.Name = "optGenReport0"
        Me.optGenReport0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGenReport0.Size = New System.Drawing.Size(121, 14)
        Me.optGenReport0.TabIndex = 109
        Me.optGenReport0.TabStop = True
        Me.optGenReport0.Text = "Export report(s) later"
        Me.optGenReport0.UseVisualStyleBackColor = False
        Me.optGenReport0.Visible = False
        'dtpStartTime
        Me.dtpStartTime.CustomFormat = "hh:mm tt"
        Me.dtpStartTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartTime.Location = New System.Drawing.Point(302, 108)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(101, 21)
        Me.dtpStartTime.TabIndex = 115
        'Frame10
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(-8, 35)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(637, 2)
        Me.Frame10.TabIndex = 115
        Me.Frame10.TabStop = False
        'cmdAdvanced
        Me.cmdAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdvanced.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdvanced.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdvanced.Location = New System.Drawing.Point(414, 108)
        Me.cmdAdvanced.Name = "cmdAdvanced"
        Me.cmdAdvanced.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdvanced.Size = New System.Drawing.Size(85, 21)
        Me.cmdAdvanced.TabIndex = 31
        Me.cmdAdvanced.Text = "Ad&vanced"
        Me.cmdAdvanced.UseVisualStyleBackColor = True
        'TxtTaskName
        Me.TxtTaskName.AcceptsReturn = True
        Me.TxtTaskName.BackColor = System.Drawing.SystemColors.Window
        Me.TxtTaskName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtTaskName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTaskName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtTaskName.Location = New System.Drawing.Point(106, 9)
        Me.TxtTaskName.MaxLength = 30
        Me.TxtTaskName.Name = "TxtTaskName"
        Me.TxtTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtTaskName.Size = New System.Drawing.Size(297, 21)
        Me.TxtTaskName.TabIndex = 26
        'optGenReport1
        Me.optGenReport1.BackColor = System.Drawing.SystemColors.Control
        Me.optGenReport1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGenReport1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGenReport1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGenReport1.Location = New System.Drawing.Point(444, 6)
        Me.optGenReport1.Name = "optGenReport1"
        Me.optGenReport1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGenReport1.Size = New System.Drawing.Size(121, 14)
        Me.optGenReport1.TabIndex = 108
        Me.optGenReport1.TabStop = True
        Me.optGenReport1.Text = "Export report(s) now"
        Me.optGenReport1.UseVisualStyleBackColor = False
        Me.optGenReport1.Visible = False
        'cmdSetpassword
        Me.cmdSetpassword.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetpassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSetpassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetpassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetpassword.Location = New System.Drawing.Point(414, 77)
        Me.cmdSetpassword.Name = "cmdSetpassword"
        Me.cmdSetpassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSetpassword.Size = New System.Drawing.Size(85, 21)
        Me.cmdSetpassword.TabIndex = 28
        Me.cmdSetpassword.Text = "Set &Password"
        Me.cmdSetpassword.UseVisualStyleBackColor = True
        'txtRunas
        Me.txtRunas.AcceptsReturn = True
        Me.txtRunas.BackColor = System.Drawing.SystemColors.Window
        Me.txtRunas.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRunas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRunas.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRunas.Location = New System.Drawing.Point(106, 78)
        Me.txtRunas.MaxLength = 0
        Me.txtRunas.Name = "txtRunas"
        Me.txtRunas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRunas.Size = New System.Drawing.Size(297, 21)
        Me.txtRunas.TabIndex = 27
        'cboScheduleTask
        Me.cboScheduleTask.BackColor = System.Drawing.SystemColors.Window
        Me.cboScheduleTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScheduleTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScheduleTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScheduleTask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScheduleTask.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Once", "At System startup", "At Logon", "When idle"})
        Me.cboScheduleTask.Location = New System.Drawing.Point(106, 108)
        Me.cboScheduleTask.Name = "cboScheduleTask"
        Me.cboScheduleTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScheduleTask.Size = New System.Drawing.Size(137, 21)
        Me.cboScheduleTask.TabIndex = 111
        'lblStartTime
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.BackColor = System.Drawing.Color.Transparent
        Me.lblStartTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStartTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStartTime.Location = New System.Drawing.Point(248, 110)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStartTime.Size = New System.Drawing.Size(58, 13)
        Me.lblStartTime.TabIndex = 114
        Me.lblStartTime.Text = "S&tart time:"
        'Label9
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(24, 11)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 113
        Me.Label9.Text = "Task Name "
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(24, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 112
        Me.Label4.Text = "Run As"
        'Label3
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(24, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(551, 29)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "Specify an account that has sufficient privileges to retrieve report information " & _
            "from the selected Domains/Servers."
        'lblScheduledTask
        Me.lblScheduledTask.AutoSize = True
        Me.lblScheduledTask.BackColor = System.Drawing.Color.Transparent
        Me.lblScheduledTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScheduledTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScheduledTask.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScheduledTask.Location = New System.Drawing.Point(24, 111)
        Me.lblScheduledTask.Name = "lblScheduledTask"
        Me.lblScheduledTask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblScheduledTask.Size = New System.Drawing.Size(79, 13)
        Me.lblScheduledTask.TabIndex = 110
        Me.lblScheduledTask.Text = "&Schedule Task:"
        'fraReports
        Me.fraReports.BackColor = System.Drawing.SystemColors.Control
        Me.fraReports.Controls.Add(Me.tvwReports)
        Me.fraReports.Controls.Add(Me.cboReportCategory)
        Me.fraReports.Controls.Add(Me.Label18)
        Me.fraReports.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReports.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReports.Location = New System.Drawing.Point(-4, 87)
        Me.fraReports.Name = "fraReports"
        Me.fraReports.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReports.Size = New System.Drawing.Size(618, 331)
        Me.fraReports.TabIndex = 84
        'tvwReports
        Me.tvwReports.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwReports.FullRowSelect = True
        Me.tvwReports.ImageIndex = 0
        Me.tvwReports.ImageList = Me.ImgListTvw
        Me.tvwReports.Indent = 20
        Me.tvwReports.ItemHeight = 20
        Me.tvwReports.Location = New System.Drawing.Point(15, 32)
        Me.tvwReports.Name = "tvwReports"
        Me.tvwReports.SelectedImageIndex = 0
        Me.tvwReports.Size = New System.Drawing.Size(594, 253)
        Me.tvwReports.TabIndex = 2
        'ImgListTvw
        Me.ImgListTvw.ImageStream = CType(resources.GetObject("ImgListTvw.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListTvw.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgListTvw.Images.SetKeyName(0, "SiteConnector")
        Me.ImgListTvw.Images.SetKeyName(1, "Contact")
        Me.ImgListTvw.Images.SetKeyName(2, "Mailbox")
        Me.ImgListTvw.Images.SetKeyName(3, "MEGroup")
        Me.ImgListTvw.Images.SetKeyName(4, "Report")
        Me.ImgListTvw.Images.SetKeyName(5, "unchecked")
        Me.ImgListTvw.Images.SetKeyName(6, "checked")
        Me.ImgListTvw.Images.SetKeyName(7, "Favorites")
        Me.ImgListTvw.Images.SetKeyName(8, "PrivateIS")
        Me.ImgListTvw.Images.SetKeyName(9, "PublicIS")
        Me.ImgListTvw.Images.SetKeyName(10, "SA")
        Me.ImgListTvw.Images.SetKeyName(11, "MTA")
        Me.ImgListTvw.Images.SetKeyName(12, "Organization")
        Me.ImgListTvw.Images.SetKeyName(13, "Connections")
        Me.ImgListTvw.Images.SetKeyName(14, "Connector")
        Me.ImgListTvw.Images.SetKeyName(15, "CR")
        Me.ImgListTvw.Images.SetKeyName(16, "DL")
        Me.ImgListTvw.Images.SetKeyName(17, "MB")
        Me.ImgListTvw.Images.SetKeyName(18, "Newsfeed")
        Me.ImgListTvw.Images.SetKeyName(19, "PF")
        Me.ImgListTvw.Images.SetKeyName(20, "Protocols")
        Me.ImgListTvw.Images.SetKeyName(21, "Recipients")
        Me.ImgListTvw.Images.SetKeyName(22, "Server")
        Me.ImgListTvw.Images.SetKeyName(23, "Servers")
        Me.ImgListTvw.Images.SetKeyName(24, "Site")
        Me.ImgListTvw.Images.SetKeyName(25, "Configuration")
        'cboReportCategory
        Me.cboReportCategory.BackColor = System.Drawing.SystemColors.Window
        Me.cboReportCategory.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboReportCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReportCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboReportCategory.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboReportCategory.Location = New System.Drawing.Point(144, 6)
        Me.cboReportCategory.Name = "cboReportCategory"
        Me.cboReportCategory.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboReportCategory.Size = New System.Drawing.Size(10, 21)
        Me.cboReportCategory.TabIndex = 1
        'Label18
        Me.Label18.BackColor = System.Drawing.SystemColors.Control
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(20, 6)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(117, 16)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Select Report Category:"
        'fraUserListSelection
        Me.fraUserListSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraUserListSelection.Controls.Add(Me.grdSelectedAccounts)
        Me.fraUserListSelection.Controls.Add(Me.MoveUpButton)
        Me.fraUserListSelection.Controls.Add(Me.StatusLabel)
        Me.fraUserListSelection.Controls.Add(Me.DetailLabel)
        Me.fraUserListSelection.Controls.Add(Me.RefreshButton)
        Me.fraUserListSelection.Controls.Add(Me.txtPermissionsReportTitle1)
        Me.fraUserListSelection.Controls.Add(Me.lvwAccountsList)
        Me.fraUserListSelection.Controls.Add(Me.Label26)
        Me.fraUserListSelection.Controls.Add(Me.Label23)
        Me.fraUserListSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraUserListSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraUserListSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraUserListSelection.Location = New System.Drawing.Point(0, 79)
        Me.fraUserListSelection.Name = "fraUserListSelection"
        Me.fraUserListSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraUserListSelection.Size = New System.Drawing.Size(618, 331)
        Me.fraUserListSelection.TabIndex = 132
        'grdSelectedAccounts
        Me.grdSelectedAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdSelectedAccounts.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdSelectedAccounts.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.Location = New System.Drawing.Point(23, 22)
        Me.grdSelectedAccounts.Name = "grdSelectedAccounts"
        Me.grdSelectedAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSelectedAccounts.Size = New System.Drawing.Size(590, 302)
        Me.grdSelectedAccounts.TabIndex = 175
        'MoveUpButton
        Me.MoveUpButton.AutoSize = True
        Me.MoveUpButton.BackColor = System.Drawing.SystemColors.Control
        Me.MoveUpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MoveUpButton.FlatAppearance.BorderSize = 0
        Me.MoveUpButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.MoveUpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MoveUpButton.Image = CType(resources.GetObject("cmdInfotip.Image"), System.Drawing.Image)
        Me.MoveUpButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MoveUpButton.Location = New System.Drawing.Point(439, 78)
        Me.MoveUpButton.Name = "cmdInfotip"
        Me.MoveUpButton.Size = New System.Drawing.Size(22, 22)
        Me.MoveUpButton.TabIndex = 172
        Me.MoveUpButton.UseVisualStyleBackColor = False
        Me.MoveUpButton.Visible = False
        'StatusLabel
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(94, 54)
        Me.StatusLabel.Name = "Label22"
        Me.StatusLabel.Size = New System.Drawing.Size(154, 14)
        Me.StatusLabel.TabIndex = 171
        Me.StatusLabel.Text = "Accounts from domain/server:"
        Me.StatusLabel.Visible = False
        'DetailLabel
        Me.DetailLabel.AutoSize = True
        Me.DetailLabel.Location = New System.Drawing.Point(166, 23)
        Me.DetailLabel.Name = "Label28"
        Me.DetailLabel.Size = New System.Drawing.Size(80, 14)
        Me.DetailLabel.TabIndex = 170
        Me.DetailLabel.Text = "Account name:"
        Me.DetailLabel.Visible = False
        'RefreshButton
        Me.RefreshButton.AutoSize = True
        Me.RefreshButton.BackColor = System.Drawing.SystemColors.Control
        Me.RefreshButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshButton.FlatAppearance.BorderSize = 0
        Me.RefreshButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.RefreshButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RefreshButton.Image = CType(resources.GetObject("cmdInfoHelp.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RefreshButton.Location = New System.Drawing.Point(531, 21)
        Me.RefreshButton.Name = "cmdInfoHelp"
        Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
        Me.RefreshButton.TabIndex = 152
        Me.RefreshButton.UseVisualStyleBackColor = False
        Me.RefreshButton.Visible = False
        'txtPermissionsReportTitle1
        Me.txtPermissionsReportTitle1.AcceptsReturn = True
        Me.txtPermissionsReportTitle1.BackColor = System.Drawing.SystemColors.Control
        Me.txtPermissionsReportTitle1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPermissionsReportTitle1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPermissionsReportTitle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPermissionsReportTitle1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPermissionsReportTitle1.Location = New System.Drawing.Point(97, 4)
        Me.txtPermissionsReportTitle1.MaxLength = 0
        Me.txtPermissionsReportTitle1.Name = "txtPermissionsReportTitle1"
        Me.txtPermissionsReportTitle1.ReadOnly = True
        Me.txtPermissionsReportTitle1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPermissionsReportTitle1.Size = New System.Drawing.Size(503, 14)
        Me.txtPermissionsReportTitle1.TabIndex = 132
        Me.txtPermissionsReportTitle1.TabStop = False
        'lvwAccountsList
        Me.lvwAccountsList.BackColor = System.Drawing.SystemColors.Window
        Me.lvwAccountsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAccountsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwAccountsList.LabelEdit = True
        Me.lvwAccountsList.Location = New System.Drawing.Point(302, 110)
        Me.lvwAccountsList.Name = "lvwAccountsList"
        Me.lvwAccountsList.Size = New System.Drawing.Size(10, 10)
        Me.lvwAccountsList.TabIndex = 58
        Me.lvwAccountsList.UseCompatibleStateImageBehavior = False
        Me.lvwAccountsList.Visible = False
        'Label26
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.SystemColors.Control
        Me.Label26.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(20, 4)
        Me.Label26.Name = "Label26"
        Me.Label26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label26.Size = New System.Drawing.Size(74, 13)
        Me.Label26.TabIndex = 141
        Me.Label26.Text = "Report Name:"
        'Label23
        Me.Label23.BackColor = System.Drawing.SystemColors.Control
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(21, 100)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(207, 14)
        Me.Label23.TabIndex = 135
        Me.Label23.Text = "Selected Accounts"
        Me.Label23.Visible = False
        'fraServerSelForShareList
        Me.fraServerSelForShareList.BackColor = System.Drawing.SystemColors.Control
        Me.fraServerSelForShareList.Controls.Add(Me.grdFolders)
        Me.fraServerSelForShareList.Controls.Add(Me.chkFiles)
        Me.fraServerSelForShareList.Controls.Add(Me.chkIncludeMember)
        Me.fraServerSelForShareList.Controls.Add(Me.ActionButton)
        Me.fraServerSelForShareList.Controls.Add(Me.SecondaryButton)
        Me.fraServerSelForShareList.Controls.Add(Me.OptionCheckBox)
        Me.fraServerSelForShareList.Controls.Add(Me.ShareCheckBox)
        Me.fraServerSelForShareList.Controls.Add(Me.BrowseButton)
        Me.fraServerSelForShareList.Controls.Add(Me.Label29)
        Me.fraServerSelForShareList.Controls.Add(Me.SelectionComboBox)
        Me.fraServerSelForShareList.Controls.Add(Me.ApplyButton)
        Me.fraServerSelForShareList.Controls.Add(Me.cmdImportFolderUNCPathFromFile)
        Me.fraServerSelForShareList.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.fraServerSelForShareList.Controls.Add(Me.chkSelectAllFolders)
        Me.fraServerSelForShareList.Controls.Add(Me.txtPermissionsReportTitle2)
        Me.fraServerSelForShareList.Controls.Add(Me.cmdAddFolder)
        Me.fraServerSelForShareList.Controls.Add(Me.txtFolderPath)
        Me.fraServerSelForShareList.Controls.Add(Me.cmdEditFolderSettings)
        Me.fraServerSelForShareList.Controls.Add(Me.cmdDomainList)
        Me.fraServerSelForShareList.Controls.Add(Me.lblHideIdenticalPerm)
        Me.fraServerSelForShareList.Controls.Add(Me.Label25)
        Me.fraServerSelForShareList.Controls.Add(Me.Label21)
        Me.fraServerSelForShareList.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraServerSelForShareList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraServerSelForShareList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraServerSelForShareList.Location = New System.Drawing.Point(0, 79)
        Me.fraServerSelForShareList.Name = "fraServerSelForShareList"
        Me.fraServerSelForShareList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraServerSelForShareList.Size = New System.Drawing.Size(618, 331)
        Me.fraServerSelForShareList.TabIndex = 137
        'grdFolders
        Me.grdFolders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdFolders.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFolders.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdFolders.Location = New System.Drawing.Point(9, 23)
        Me.grdFolders.Name = "grdFolders"
        Me.grdFolders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdFolders.Size = New System.Drawing.Size(600, 230)
        Me.grdFolders.TabIndex = 176
        'chkFiles
        Me.chkFiles.AutoSize = True
        Me.chkFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFiles.Location = New System.Drawing.Point(9, 264)
        Me.chkFiles.Name = "chkFiles"
        Me.chkFiles.Size = New System.Drawing.Size(189, 17)
        Me.chkFiles.TabIndex = 175
        Me.chkFiles.Text = "Include files &present inside folders"
        Me.chkFiles.UseVisualStyleBackColor = True
        'chkIncludeMember
        Me.chkIncludeMember.AutoSize = True
        Me.chkIncludeMember.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMember.Location = New System.Drawing.Point(9, 290)
        Me.chkIncludeMember.Name = "chkIncludeMember"
        Me.chkIncludeMember.Size = New System.Drawing.Size(139, 17)
        Me.chkIncludeMember.TabIndex = 174
        Me.chkIncludeMember.Text = "I&nclude Group members"
        Me.chkIncludeMember.UseVisualStyleBackColor = False
        'ActionButton
        Me.ActionButton.Location = New System.Drawing.Point(487, 286)
        Me.ActionButton.Name = "btnCustomize"
        Me.ActionButton.Size = New System.Drawing.Size(122, 22)
        Me.ActionButton.TabIndex = 172
        Me.ActionButton.Text = "C&ustomize"
        Me.ActionButton.UseVisualStyleBackColor = True
        Me.ActionButton.Visible = False
        'SecondaryButton
        Me.SecondaryButton.Enabled = False
        Me.SecondaryButton.Location = New System.Drawing.Point(140, 285)
        Me.SecondaryButton.Name = "btnFilter"
        Me.SecondaryButton.Size = New System.Drawing.Size(75, 22)
        Me.SecondaryButton.TabIndex = 171
        Me.SecondaryButton.Text = "Accounts..."
        Me.SecondaryButton.UseVisualStyleBackColor = True
        Me.SecondaryButton.Visible = False
        'OptionCheckBox
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.Location = New System.Drawing.Point(21, 288)
        Me.OptionCheckBox.Name = "chkFilterUsers"
        Me.OptionCheckBox.Size = New System.Drawing.Size(113, 18)
        Me.OptionCheckBox.TabIndex = 170
        Me.OptionCheckBox.Text = "Exclude Accounts"
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        Me.OptionCheckBox.Visible = False
        'ShareCheckBox
        Me.ShareCheckBox.AutoSize = True
        Me.ShareCheckBox.Location = New System.Drawing.Point(21, 312)
        Me.ShareCheckBox.Name = "chkExcludeInheritedPermissions"
        Me.ShareCheckBox.Size = New System.Drawing.Size(169, 18)
        Me.ShareCheckBox.TabIndex = 169
        Me.ShareCheckBox.Text = "Exclude &inherited permissions"
        Me.ShareCheckBox.UseVisualStyleBackColor = True
        Me.ShareCheckBox.Visible = False
        'BrowseButton
        Me.BrowseButton.AutoSize = True
        Me.BrowseButton.BackColor = System.Drawing.SystemColors.Control
        Me.BrowseButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BrowseButton.FlatAppearance.BorderSize = 0
        Me.BrowseButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.Image = CType(resources.GetObject("cmdShareProfileInfo.Image"), System.Drawing.Image)
        Me.BrowseButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BrowseButton.Location = New System.Drawing.Point(383, 53)
        Me.BrowseButton.Name = "cmdShareProfileInfo"
        Me.BrowseButton.Size = New System.Drawing.Size(22, 22)
        Me.BrowseButton.TabIndex = 168
        Me.BrowseButton.UseVisualStyleBackColor = False
        Me.BrowseButton.Visible = False
        'Label29
        Me.Label29.AutoSize = True
        Me.Label29.BackColor = System.Drawing.SystemColors.Control
        Me.Label29.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label29.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label29.Location = New System.Drawing.Point(21, 54)
        Me.Label29.Name = "Label29"
        Me.Label29.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label29.Size = New System.Drawing.Size(111, 13)
        Me.Label29.TabIndex = 167
        Me.Label29.Text = "Scan Profile (Shares):"
        Me.Label29.Visible = False
        'SelectionComboBox
        Me.SelectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectionComboBox.FormattingEnabled = True
        Me.SelectionComboBox.Location = New System.Drawing.Point(138, 51)
        Me.SelectionComboBox.Name = "cboSavedShareProfiles"
        Me.SelectionComboBox.Size = New System.Drawing.Size(238, 22)
        Me.SelectionComboBox.TabIndex = 166
        Me.SelectionComboBox.Visible = False
        'ApplyButton
        Me.ApplyButton.Location = New System.Drawing.Point(532, 134)
        Me.ApplyButton.Name = "cmdRemove"
        Me.ApplyButton.Size = New System.Drawing.Size(83, 22)
        Me.ApplyButton.TabIndex = 143
        Me.ApplyButton.Text = "Re&move"
        Me.ApplyButton.UseVisualStyleBackColor = True
        Me.ApplyButton.Visible = False
        'cmdImportFolderUNCPathFromFile
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(532, 105)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(83, 22)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 66
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = True
        Me.cmdImportFolderUNCPathFromFile.Visible = False
        'chkHideIdenticalPermissions
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(47, 306)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(15, 14)
        Me.chkHideIdenticalPermissions.TabIndex = 69
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        Me.chkHideIdenticalPermissions.Visible = False
        'chkSelectAllFolders
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(589, 214)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(10, 9)
        Me.chkSelectAllFolders.TabIndex = 67
        Me.chkSelectAllFolders.Text = "&Select All"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        Me.chkSelectAllFolders.Visible = False
        'txtPermissionsReportTitle2
        Me.txtPermissionsReportTitle2.AcceptsReturn = True
        Me.txtPermissionsReportTitle2.BackColor = System.Drawing.SystemColors.Control
        Me.txtPermissionsReportTitle2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPermissionsReportTitle2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPermissionsReportTitle2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPermissionsReportTitle2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPermissionsReportTitle2.Location = New System.Drawing.Point(81, 5)
        Me.txtPermissionsReportTitle2.MaxLength = 0
        Me.txtPermissionsReportTitle2.Name = "txtPermissionsReportTitle2"
        Me.txtPermissionsReportTitle2.ReadOnly = True
        Me.txtPermissionsReportTitle2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPermissionsReportTitle2.Size = New System.Drawing.Size(457, 13)
        Me.txtPermissionsReportTitle2.TabIndex = 139
        Me.txtPermissionsReportTitle2.TabStop = False
        'cmdAddFolder
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(481, 23)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(53, 22)
        Me.cmdAddFolder.TabIndex = 63
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        Me.cmdAddFolder.Visible = False
        'txtFolderPath
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(91, 25)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(384, 21)
        Me.txtFolderPath.TabIndex = 62
        Me.txtFolderPath.Visible = False
        'cmdEditFolderSettings
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(487, 259)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(122, 22)
        Me.cmdEditFolderSettings.TabIndex = 70
        Me.cmdEditFolderSettings.Text = "&Set sub-folder levels"
        Me.cmdEditFolderSettings.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = True
        Me.cmdEditFolderSettings.Visible = False
        'cmdDomainList
        Me.cmdDomainList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDomainList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDomainList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDomainList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDomainList.Location = New System.Drawing.Point(532, 77)
        Me.cmdDomainList.Name = "cmdDomainList"
        Me.cmdDomainList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDomainList.Size = New System.Drawing.Size(83, 22)
        Me.cmdDomainList.TabIndex = 65
        Me.cmdDomainList.Text = "&Add From..."
        Me.cmdDomainList.UseVisualStyleBackColor = True
        Me.cmdDomainList.Visible = False
        'lblHideIdenticalPerm
        Me.lblHideIdenticalPerm.BackColor = System.Drawing.SystemColors.Control
        Me.lblHideIdenticalPerm.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHideIdenticalPerm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHideIdenticalPerm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHideIdenticalPerm.Location = New System.Drawing.Point(68, 306)
        Me.lblHideIdenticalPerm.Name = "lblHideIdenticalPerm"
        Me.lblHideIdenticalPerm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHideIdenticalPerm.Size = New System.Drawing.Size(365, 18)
        Me.lblHideIdenticalPerm.TabIndex = 68
        Me.lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
        Me.lblHideIdenticalPerm.Visible = False
        'Label25
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.SystemColors.Control
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label25.Location = New System.Drawing.Point(6, 4)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(74, 13)
        Me.Label25.TabIndex = 140
        Me.Label25.Text = "Report Name:"
        'Label21
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(21, 29)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(57, 13)
        Me.Label21.TabIndex = 137
        Me.Label21.Text = "UNC Path:"
        Me.Label21.Visible = False
        'fraExportSettings
        Me.fraExportSettings.BackColor = System.Drawing.SystemColors.Control
        Me.fraExportSettings.Controls.Add(Me.lblExcelVersion)
        Me.fraExportSettings.Controls.Add(Me.cmbExcelVersion)
        Me.fraExportSettings.Controls.Add(Me.lblEvalInfo)
        Me.fraExportSettings.Controls.Add(Me.txttoaddress)
        Me.fraExportSettings.Controls.Add(Me.cmdAdditionalSettings)
        Me.fraExportSettings.Controls.Add(Me.cmdcheckname)
        Me.fraExportSettings.Controls.Add(Me.chkcompress)
        Me.fraExportSettings.Controls.Add(Me.cbofileformat)
        Me.fraExportSettings.Controls.Add(Me.lblexportformat)
        Me.fraExportSettings.Controls.Add(Me.lbltoaddress)
        Me.fraExportSettings.Controls.Add(Me.chkemail)
        Me.fraExportSettings.Controls.Add(Me.ChkExport)
        Me.fraExportSettings.Controls.Add(Me.txtExportPath)
        Me.fraExportSettings.Controls.Add(Me.CmdBrowse)
        Me.fraExportSettings.Controls.Add(Me.lblExportPath)
        Me.fraExportSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraExportSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraExportSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraExportSettings.Location = New System.Drawing.Point(0, 81)
        Me.fraExportSettings.Name = "fraExportSettings"
        Me.fraExportSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraExportSettings.Size = New System.Drawing.Size(618, 331)
        Me.fraExportSettings.TabIndex = 138
        'lblExcelVersion
        Me.lblExcelVersion.Location = New System.Drawing.Point(240, 11)
        Me.lblExcelVersion.Name = "lblExcelVersion"
        Me.lblExcelVersion.Size = New System.Drawing.Size(51, 14)
        Me.lblExcelVersion.TabIndex = 128
        Me.lblExcelVersion.Text = "Version: "
        Me.lblExcelVersion.Visible = False
        'cmbExcelVersion
        Me.cmbExcelVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExcelVersion.Items.AddRange(New Object() {"Pre-Excel 2007", "Excel 2007 and above"})
        Me.cmbExcelVersion.Location = New System.Drawing.Point(292, 6)
        Me.cmbExcelVersion.Name = "cmbExcelVersion"
        Me.cmbExcelVersion.Size = New System.Drawing.Size(131, 22)
        Me.cmbExcelVersion.TabIndex = 129
        Me.cmbExcelVersion.Visible = False
        'lblEvalInfo
        Me.lblEvalInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvalInfo.Location = New System.Drawing.Point(19, 214)
        Me.lblEvalInfo.Name = "lblEvalInfo"
        Me.lblEvalInfo.Size = New System.Drawing.Size(603, 27)
        Me.lblEvalInfo.TabIndex = 127
        'txttoaddress
        Me.txttoaddress.Location = New System.Drawing.Point(113, 115)
        Me.txttoaddress.Name = "txttoaddress"
        Me.txttoaddress.Size = New System.Drawing.Size(263, 21)
        Me.txttoaddress.TabIndex = 126
        Me.txttoaddress.Text = ""
        'cmdAdditionalSettings
        Me.cmdAdditionalSettings.Location = New System.Drawing.Point(423, 116)
        Me.cmdAdditionalSettings.Name = "cmdAdditionalSettings"
        Me.cmdAdditionalSettings.Size = New System.Drawing.Size(145, 23)
        Me.cmdAdditionalSettings.TabIndex = 125
        Me.cmdAdditionalSettings.Text = "&Additional E-mail Settings..."
        Me.cmdAdditionalSettings.UseVisualStyleBackColor = True
        'cmdcheckname
        Me.cmdcheckname.AutoSize = True
        Me.cmdcheckname.BackgroundImage = CType(resources.GetObject("cmdcheckname.BackgroundImage"), System.Drawing.Image)
        Me.cmdcheckname.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmdcheckname.Location = New System.Drawing.Point(383, 113)
        Me.cmdcheckname.Name = "cmdcheckname"
        Me.cmdcheckname.Size = New System.Drawing.Size(29, 26)
        Me.cmdcheckname.TabIndex = 124
        Me.cmdcheckname.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdcheckname.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdcheckname.UseVisualStyleBackColor = True
        'chkcompress
        Me.chkcompress.AutoSize = True
        Me.chkcompress.Checked = True
        Me.chkcompress.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkcompress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkcompress.Location = New System.Drawing.Point(115, 142)
        Me.chkcompress.Name = "chkcompress"
        Me.chkcompress.Size = New System.Drawing.Size(150, 17)
        Me.chkcompress.TabIndex = 123
        Me.chkcompress.Text = "&Compress the attachment"
        Me.chkcompress.UseVisualStyleBackColor = True
        'cbofileformat
        Me.cbofileformat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbofileformat.FormattingEnabled = True
        Me.cbofileformat.Items.AddRange(New Object() {"HTML", "CSV", "XLS", "SQL"})
        Me.cbofileformat.Location = New System.Drawing.Point(115, 6)
        Me.cbofileformat.Name = "cbofileformat"
        Me.cbofileformat.Size = New System.Drawing.Size(118, 22)
        Me.cbofileformat.TabIndex = 122
        'lblexportformat
        Me.lblexportformat.AutoSize = True
        Me.lblexportformat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblexportformat.Location = New System.Drawing.Point(33, 9)
        Me.lblexportformat.Name = "lblexportformat"
        Me.lblexportformat.Size = New System.Drawing.Size(70, 13)
        Me.lblexportformat.TabIndex = 120
        Me.lblexportformat.Text = "Export Type:"
        'lbltoaddress
        Me.lbltoaddress.AutoSize = True
        Me.lbltoaddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltoaddress.Location = New System.Drawing.Point(41, 119)
        Me.lbltoaddress.Name = "lbltoaddress"
        Me.lbltoaddress.Size = New System.Drawing.Size(65, 13)
        Me.lbltoaddress.TabIndex = 119
        Me.lbltoaddress.Text = "To Address:"
        'chkemail
        Me.chkemail.AutoSize = True
        Me.chkemail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkemail.Location = New System.Drawing.Point(18, 97)
        Me.chkemail.Name = "chkemail"
        Me.chkemail.Size = New System.Drawing.Size(54, 17)
        Me.chkemail.TabIndex = 118
        Me.chkemail.Text = "&E-mail"
        Me.chkemail.UseVisualStyleBackColor = True
        'ChkExport
        Me.ChkExport.AutoSize = True
        Me.ChkExport.BackColor = System.Drawing.SystemColors.Control
        Me.ChkExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkExport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkExport.Location = New System.Drawing.Point(18, 45)
        Me.ChkExport.Name = "ChkExport"
        Me.ChkExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkExport.Size = New System.Drawing.Size(58, 17)
        Me.ChkExport.TabIndex = 17
        Me.ChkExport.Text = "E&xport"
        Me.ChkExport.UseVisualStyleBackColor = False
        'txtExportPath
        Me.txtExportPath.AcceptsReturn = True
        Me.txtExportPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtExportPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExportPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExportPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExportPath.Location = New System.Drawing.Point(116, 69)
        Me.txtExportPath.MaxLength = 0
        Me.txtExportPath.Name = "txtExportPath"
        Me.txtExportPath.ReadOnly = True
        Me.txtExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExportPath.Size = New System.Drawing.Size(263, 21)
        Me.txtExportPath.TabIndex = 18
        'CmdBrowse
        Me.CmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdBrowse.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdBrowse.Location = New System.Drawing.Point(388, 69)
        Me.CmdBrowse.Name = "CmdBrowse"
        Me.CmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdBrowse.Size = New System.Drawing.Size(28, 19)
        Me.CmdBrowse.TabIndex = 19
        Me.CmdBrowse.Text = "..."
        Me.CmdBrowse.UseVisualStyleBackColor = True
        'lblExportPath
        Me.lblExportPath.AutoSize = True
        Me.lblExportPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblExportPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExportPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExportPath.Location = New System.Drawing.Point(41, 70)
        Me.lblExportPath.Name = "lblExportPath"
        Me.lblExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExportPath.Size = New System.Drawing.Size(74, 13)
        Me.lblExportPath.TabIndex = 117
        Me.lblExportPath.Text = "Export Path : "
        Me.lblExportPath.TextAlign = System.Drawing.ContentAlignment.TopRight
        'ToolTip1
        Me.ToolTip1.BackColor = System.Drawing.Color.AliceBlue
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        'FraBottomsep
        Me.FraBottomsep.BackColor = System.Drawing.SystemColors.Control
        Me.FraBottomsep.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraBottomsep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraBottomsep.Location = New System.Drawing.Point(-4, 412)
        Me.FraBottomsep.Name = "FraBottomsep"
        Me.FraBottomsep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBottomsep.Size = New System.Drawing.Size(633, 2)
        Me.FraBottomsep.TabIndex = 139
        Me.FraBottomsep.TabStop = False
        'lblSelected
        Me.lblSelected.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelected.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelected.Location = New System.Drawing.Point(68, 327)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelected.Size = New System.Drawing.Size(259, 21)
        Me.lblSelected.TabIndex = 140
        Me.lblSelected.Visible = False
        'cboReports
        Me.cboReports.BackColor = System.Drawing.SystemColors.Window
        Me.cboReports.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboReports.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboReports.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboReports.Location = New System.Drawing.Point(56, 329)
        Me.cboReports.Name = "cboReports"
        Me.cboReports.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboReports.Size = New System.Drawing.Size(10, 21)
        Me.cboReports.TabIndex = 141
        Me.cboReports.Text = "Combo1"
        Me.cboReports.Visible = False
        'FrmPowerExportSV
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 457)
        Me.Controls.Add(Me.fraUserListSelection)
        Me.Controls.Add(Me.fraServerSelForShareList)
        Me.Controls.Add(Me.cboReports)
        Me.Controls.Add(Me.fraSummary)
        Me.Controls.Add(Me.fraScheduleSettings)
        Me.Controls.Add(Me.fraExportSettings)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.fraReports)
        Me.Controls.Add(Me.FraBottomsep)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.fraBanner)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPowerExportSV"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Power Export"
        Me.fraBanner.ResumeLayout(False)
        Me.fraBanner.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSummary.ResumeLayout(False)
        Me.fraSummary.PerformLayout()
        CType(Me.grdSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraScheduleSettings.ResumeLayout(False)
        Me.fraScheduleSettings.PerformLayout()
        Me.FrmScheduleInfo1.ResumeLayout(False)
        Me.FrmScheduleInfo1.PerformLayout()
        CType(Me.WeekIntervalUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo0.ResumeLayout(False)
        Me.FrmScheduleInfo0.PerformLayout()
        CType(Me.UDDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo3.ResumeLayout(False)
        Me.FrmScheduleInfo3.PerformLayout()
        Me.FrmScheduleInfo4.ResumeLayout(False)
        Me.FrmScheduleInfo4.PerformLayout()
        CType(Me.UDMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmScheduleInfo2.ResumeLayout(False)
        Me.FrmScheduleInfo2.PerformLayout()
        CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraReports.ResumeLayout(False)
        Me.fraUserListSelection.ResumeLayout(False)
        Me.fraUserListSelection.PerformLayout()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraServerSelForShareList.ResumeLayout(False)
        Me.fraServerSelForShareList.PerformLayout()
        CType(Me.grdFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraExportSettings.ResumeLayout(False)
        Me.fraExportSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
End Class
End Namespace
