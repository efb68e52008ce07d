Partial Class ExportOptions
#Region "Windows Form Designer generated code "
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lblExportPath = New System.Windows.Forms.Label
		Me.cmdOk = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdBrowse = New System.Windows.Forms.Button
		Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
		Me.txtPath = New System.Windows.Forms.TextBox
		Me.lblFileName = New System.Windows.Forms.Label
		Me.txtFileName = New System.Windows.Forms.TextBox
		Me.lblFileType = New System.Windows.Forms.Label
		Me.cmbFileType = New System.Windows.Forms.ComboBox
		Me.grpSep1 = New System.Windows.Forms.GroupBox
		Me.lblTableName = New System.Windows.Forms.Label
		Me.txtTableName = New System.Windows.Forms.TextBox
		Me.lblEvalInfo = New System.Windows.Forms.Label
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.HeaderPanel = New System.Windows.Forms.Panel
		Me.lblDescription = New System.Windows.Forms.Label
		Me.chkExporttoTimeStampFolder = New System.Windows.Forms.CheckBox
		Me.cmbExcelVersion = New System.Windows.Forms.ComboBox
		Me.lblExcelVersion = New System.Windows.Forms.Label
		Me.HeaderPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'lblExportPath
		'
		Me.lblExportPath.AutoSize = True
		Me.lblExportPath.Location = New System.Drawing.Point(0, 45)
		Me.lblExportPath.Name = "lblExportPath"
		Me.lblExportPath.Size = New System.Drawing.Size(68, 13)
		Me.lblExportPath.TabIndex = 0
		Me.lblExportPath.Text = "E&xport Path: "
		'
		'cmdOk
		'
		Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOk.Location = New System.Drawing.Point(212, 196)
		Me.cmdOk.Name = "cmdOk"
		Me.cmdOk.Size = New System.Drawing.Size(64, 23)
		Me.cmdOk.TabIndex = 12
		Me.cmdOk.Text = "&OK"
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(282, 196)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(64, 23)
		Me.cmdCancel.TabIndex = 13
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdBrowse
		'
		Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdBrowse.Location = New System.Drawing.Point(320, 44)
		Me.cmdBrowse.Name = "cmdBrowse"
		Me.cmdBrowse.Size = New System.Drawing.Size(27, 19)
		Me.cmdBrowse.TabIndex = 2
		Me.cmdBrowse.Text = "..."
		'
		'txtPath
		'
		Me.txtPath.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
		Me.txtPath.BackColor = System.Drawing.Color.White
		Me.txtPath.Location = New System.Drawing.Point(66, 44)
		Me.txtPath.Name = "txtPath"
		Me.txtPath.ReadOnly = True
		Me.txtPath.Size = New System.Drawing.Size(252, 20)
		Me.txtPath.TabIndex = 1
		'
		'lblFileName
		'
		Me.lblFileName.AutoSize = True
		Me.lblFileName.Location = New System.Drawing.Point(0, 94)
		Me.lblFileName.Name = "lblFileName"
		Me.lblFileName.Size = New System.Drawing.Size(60, 13)
		Me.lblFileName.TabIndex = 5
		Me.lblFileName.Text = "File &Name: "
		'
		'txtFileName
		'
		Me.txtFileName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
		Me.txtFileName.Location = New System.Drawing.Point(66, 91)
		Me.txtFileName.MaxLength = 100
		Me.txtFileName.Name = "txtFileName"
		Me.txtFileName.Size = New System.Drawing.Size(252, 20)
		Me.txtFileName.TabIndex = 6
		'
		'lblFileType
		'
		Me.lblFileType.AutoSize = True
		Me.lblFileType.Location = New System.Drawing.Point(0, 69)
		Me.lblFileType.Name = "lblFileType"
		Me.lblFileType.Size = New System.Drawing.Size(64, 13)
		Me.lblFileType.TabIndex = 3
		Me.lblFileType.Text = "File &Format: "
		'
		'cmbFileType
		'
		Me.cmbFileType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFileType.Items.AddRange(New Object() {"HTML", "CSV", "XLS", "SQL"})
		Me.cmbFileType.Location = New System.Drawing.Point(66, 67)
		Me.cmbFileType.Name = "cmbFileType"
		Me.cmbFileType.Size = New System.Drawing.Size(68, 21)
		Me.cmbFileType.TabIndex = 4
		'
		'grpSep1
		'
		Me.grpSep1.Location = New System.Drawing.Point(3, 164)
		Me.grpSep1.Name = "grpSep1"
		Me.grpSep1.Size = New System.Drawing.Size(349, 4)
		Me.grpSep1.TabIndex = 10
		Me.grpSep1.TabStop = False
		'
		'lblTableName
		'
		Me.lblTableName.AutoSize = True
		Me.lblTableName.Location = New System.Drawing.Point(-1, 119)
		Me.lblTableName.Name = "lblTableName"
		Me.lblTableName.Size = New System.Drawing.Size(71, 13)
		Me.lblTableName.TabIndex = 7
		Me.lblTableName.Text = "Ta&ble Name: "
		'
		'txtTableName
		'
		Me.txtTableName.Location = New System.Drawing.Point(66, 115)
		Me.txtTableName.MaxLength = 50
		Me.txtTableName.Name = "txtTableName"
		Me.txtTableName.Size = New System.Drawing.Size(252, 20)
		Me.txtTableName.TabIndex = 8
		'
		'lblEvalInfo
		'
		Me.lblEvalInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEvalInfo.Location = New System.Drawing.Point(8, 174)
		Me.lblEvalInfo.Name = "lblEvalInfo"
		Me.lblEvalInfo.Size = New System.Drawing.Size(336, 14)
		Me.lblEvalInfo.TabIndex = 11
		Me.lblEvalInfo.Text = "Note:"
		'
		'GroupBox1
		'
		Me.GroupBox1.Location = New System.Drawing.Point(0, 33)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(349, 4)
		Me.GroupBox1.TabIndex = 10
		Me.GroupBox1.TabStop = False
		'
		'HeaderPanel
		'
		Me.HeaderPanel.Controls.Add(Me.lblDescription)
		Me.HeaderPanel.Location = New System.Drawing.Point(1, 0)
		Me.HeaderPanel.Name = "HeaderPanel"
		Me.HeaderPanel.Size = New System.Drawing.Size(343, 35)
		Me.HeaderPanel.TabIndex = 15
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.Color.Transparent
		Me.lblDescription.Location = New System.Drawing.Point(-1, 4)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.Size = New System.Drawing.Size(340, 26)
		Me.lblDescription.TabIndex = 1
		Me.lblDescription.Text = "Select the export path, format, file name and table name for the report to be exp" & _
			"orted."
		'
		'chkExporttoTimeStampFolder
		'
		Me.chkExporttoTimeStampFolder.AutoSize = True
		Me.chkExporttoTimeStampFolder.Checked = True
		Me.chkExporttoTimeStampFolder.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkExporttoTimeStampFolder.Location = New System.Drawing.Point(3, 141)
		Me.chkExporttoTimeStampFolder.Name = "chkExporttoTimeStampFolder"
		Me.chkExporttoTimeStampFolder.Size = New System.Drawing.Size(182, 17)
		Me.chkExporttoTimeStampFolder.TabIndex = 9
		Me.chkExporttoTimeStampFolder.Text = "Export to &time-stamped sub-folder"
		Me.chkExporttoTimeStampFolder.UseVisualStyleBackColor = True
		'
		'cmbExcelVersion
		'
		Me.cmbExcelVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbExcelVersion.Items.AddRange(New Object() {"Pre-Excel 2007", "Excel 2007 and above"})
		Me.cmbExcelVersion.Location = New System.Drawing.Point(186, 67)
		Me.cmbExcelVersion.Name = "cmbExcelVersion"
		Me.cmbExcelVersion.Size = New System.Drawing.Size(131, 21)
		Me.cmbExcelVersion.TabIndex = 17
		Me.cmbExcelVersion.Visible = False
		'
		'lblExcelVersion
		'
		Me.lblExcelVersion.Location = New System.Drawing.Point(141, 70)
		Me.lblExcelVersion.Name = "lblExcelVersion"
		Me.lblExcelVersion.Size = New System.Drawing.Size(45, 12)
		Me.lblExcelVersion.TabIndex = 16
		Me.lblExcelVersion.Text = "Version: "
		Me.lblExcelVersion.Visible = False
		'
		'ExportOptions
		'
		Me.AcceptButton = Me.cmdOk
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(348, 220)
		Me.Controls.Add(Me.lblExcelVersion)
		Me.Controls.Add(Me.cmbExcelVersion)
		Me.Controls.Add(Me.chkExporttoTimeStampFolder)
		Me.Controls.Add(Me.HeaderPanel)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.lblEvalInfo)
		Me.Controls.Add(Me.txtTableName)
		Me.Controls.Add(Me.lblTableName)
		Me.Controls.Add(Me.lblFileType)
		Me.Controls.Add(Me.txtFileName)
		Me.Controls.Add(Me.lblFileName)
		Me.Controls.Add(Me.txtPath)
		Me.Controls.Add(Me.lblExportPath)
		Me.Controls.Add(Me.grpSep1)
		Me.Controls.Add(Me.cmbFileType)
		Me.Controls.Add(Me.cmdBrowse)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOk)
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ExportOptions"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Export"
		Me.HeaderPanel.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents chkExporttoTimeStampFolder As System.Windows.Forms.CheckBox
	Friend WithEvents cmbExcelVersion As System.Windows.Forms.ComboBox
	Friend WithEvents lblExcelVersion As System.Windows.Forms.Label
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents lblExportPath As System.Windows.Forms.Label
	Friend WithEvents cmdOk As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdBrowse As System.Windows.Forms.Button
	Public WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents txtPath As System.Windows.Forms.TextBox
	Friend WithEvents lblFileName As System.Windows.Forms.Label
	Friend WithEvents lblFileType As System.Windows.Forms.Label
	Friend WithEvents cmbFileType As System.Windows.Forms.ComboBox
	Friend WithEvents grpSep1 As System.Windows.Forms.GroupBox
	Friend WithEvents txtFileName As System.Windows.Forms.TextBox
	Friend WithEvents txtTableName As System.Windows.Forms.TextBox
	Friend WithEvents lblEvalInfo As System.Windows.Forms.Label
	Friend WithEvents lblTableName As System.Windows.Forms.Label
#End Region

End Class
