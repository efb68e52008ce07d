' Runs one scheduled permissions task without user input when the form first appears, then closes
' itself. The Activated/Shown handler looks up the task's row in the scheduled reports table,
' copies the global database settings into the shared connection manager, and gives a
' non-interactive export handler this form and its hidden grid. It then runs the grant or revoke
' task chosen by the check type and builds a report from the rows dated from the run's start,
' logging start and end to the error log. blnStartFlag must be True before the form is shown, or
' the process ends at once.
Imports System.Reflection.Assembly
Imports System.Security.Principal

Namespace NTFSManagerSchedule
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmManagerExport
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents fennodexProgBar As System.Windows.Forms.DataGridView
	Public WithEvents txtFolderName As System.Windows.Forms.TextBox
	Public WithEvents txtStatus As System.Windows.Forms.TextBox
	Public WithEvents LblStatus As System.Windows.Forms.Label
	Public WithEvents Grd1 As System.Windows.Forms.DataGridView
	Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region

	Dim objReportExport As NTFSAuditorManager.DataHandler
	Dim strReportName As String
	Dim strCommandExport As String
	Dim intReportType As Short
	Dim intCount As Short
	Dim blnResult As Boolean
	Dim strTaskCriteria As String
	Dim strRunDate As String
	Dim FennodexProg As FennodexProgressControl
	Dim blnCancel As Boolean
	Dim dctColumns As Dictionary(Of String, String)
	Public strUnitDisplayName As String
	Public strTotalUnits As String
	Public lngTotalUnits As Long
	Dim intCountProcess As Short
	Dim blnSendCancellation As Boolean
	Dim blnHrValue1 As Boolean
	Dim blnCheckValue1 As Boolean
	Dim strHourValue0 As String
	Dim strHourValue1 As String
	Dim objEvalType As NTFSSecurityManagementSuiteCommon.mGlob.FENNODEXEvalType
	Dim objSQLExportInfo As NTFSSecurityManagementSuiteCommon.SQLExportInfo

	''' <summary>
	''' Win32 HideCaret, used below so the read-only status boxes show no blinking text cursor; the
	''' window handle is narrowed to Integer for the call.
	''' </summary>
	Private Declare Function HideCaret Lib "user32" (ByVal hwnd As Integer) As Integer

	''' <summary>
	''' Designer components are released only on an explicit Dispose, and the Finally makes sure the
	''' base form is disposed even if that throws.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManagerExport))
		Me.fennodexProgBar = New System.Windows.Forms.DataGridView
		Me.txtFolderName = New System.Windows.Forms.TextBox
		Me.txtStatus = New System.Windows.Forms.TextBox
		Me.LblStatus = New System.Windows.Forms.Label
		Me.Grd1 = New System.Windows.Forms.DataGridView
		Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn
		CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Grd1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fennodexProgBar
		'
		Me.fennodexProgBar.AllowUserToAddRows = False
		Me.fennodexProgBar.AllowUserToResizeColumns = False
		Me.fennodexProgBar.AllowUserToResizeRows = False
		Me.fennodexProgBar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.fennodexProgBar.BackgroundColor = System.Drawing.SystemColors.Control
		Me.fennodexProgBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.fennodexProgBar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
		Me.fennodexProgBar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.fennodexProgBar.ColumnHeadersVisible = False
		DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HotTrack
		DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.fennodexProgBar.DefaultCellStyle = DataGridViewCellStyle1
		Me.fennodexProgBar.GridColor = System.Drawing.SystemColors.Control
		Me.fennodexProgBar.Location = New System.Drawing.Point(0, 80)
		Me.fennodexProgBar.Name = "fennodexProgBar"
		Me.fennodexProgBar.RowHeadersVisible = False
		Me.fennodexProgBar.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.fennodexProgBar.Size = New System.Drawing.Size(313, 19)
		Me.fennodexProgBar.TabIndex = 13
		'
		'txtFolderName
		'
		Me.txtFolderName.AcceptsReturn = True
		Me.txtFolderName.BackColor = System.Drawing.SystemColors.Control
		Me.txtFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtFolderName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtFolderName.Location = New System.Drawing.Point(2, 35)
		Me.txtFolderName.MaxLength = 0
		Me.txtFolderName.Multiline = True
		Me.txtFolderName.Name = "txtFolderName"
		Me.txtFolderName.ReadOnly = True
		Me.txtFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtFolderName.Size = New System.Drawing.Size(309, 64)
		Me.txtFolderName.TabIndex = 14
		Me.txtFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
		'
		'txtStatus
		'
		Me.txtStatus.AcceptsReturn = True
		Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
		Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtStatus.Location = New System.Drawing.Point(2, 4)
		Me.txtStatus.MaxLength = 0
		Me.txtStatus.Multiline = True
		Me.txtStatus.Name = "txtStatus"
		Me.txtStatus.ReadOnly = True
		Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtStatus.Size = New System.Drawing.Size(309, 31)
		Me.txtStatus.TabIndex = 15
		Me.txtStatus.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
		'
		'LblStatus
		'
		Me.LblStatus.BackColor = System.Drawing.SystemColors.Control
		Me.LblStatus.Cursor = System.Windows.Forms.Cursors.Default
		Me.LblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LblStatus.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LblStatus.Location = New System.Drawing.Point(8, 15)
		Me.LblStatus.Name = "LblStatus"
		Me.LblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LblStatus.Size = New System.Drawing.Size(305, 47)
		Me.LblStatus.TabIndex = 16
		Me.LblStatus.Text = "Status : "
		'
		'Grd1
		'
		Me.Grd1.AllowUserToAddRows = False
		DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Grd1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
		Me.Grd1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.Grd1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		Me.Grd1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4})
		DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Grd1.DefaultCellStyle = DataGridViewCellStyle3
		Me.Grd1.Location = New System.Drawing.Point(192, 73)
		Me.Grd1.MultiSelect = False
		Me.Grd1.Name = "Grd1"
		Me.Grd1.ReadOnly = True
		Me.Grd1.RowHeadersVisible = False
		DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Grd1.RowsDefaultCellStyle = DataGridViewCellStyle4
		Me.Grd1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.Grd1.Size = New System.Drawing.Size(121, 49)
		Me.Grd1.TabIndex = 17
		Me.Grd1.Visible = False
		'
		'DataGridViewTextBoxColumn3
		'
		Me.DataGridViewTextBoxColumn3.HeaderText = "Column1"
		Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
		Me.DataGridViewTextBoxColumn3.ReadOnly = True
		'
		'DataGridViewTextBoxColumn4
		'
		Me.DataGridViewTextBoxColumn4.HeaderText = "Column2"
		Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
		Me.DataGridViewTextBoxColumn4.ReadOnly = True
		'
		'frmManagerExport
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(313, 97)
		Me.ControlBox = False
		Me.Controls.Add(Me.Grd1)
		Me.Controls.Add(Me.LblStatus)
		Me.Controls.Add(Me.txtStatus)
		Me.Controls.Add(Me.txtFolderName)
		Me.Controls.Add(Me.fennodexProgBar)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmManagerExport"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Scheduled Report Generator"
		CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Grd1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Public Property ValidatorInfo As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo

	' Shown starts the run too: Mono raises no Activated where no window manager runs (Xvfb); the
	' in-use flag keeps it to one run.
	Private Sub frmManagerExport_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.Shown
		' With Resume Next a failing step is skipped, so a failed query or task still reaches the
		' end log entry and Close.
		On Error Resume Next
		' quit if not supposed to be a scheduled task
		If Not blnStartFlag Then
			End
		End If

		' quit if this routine has already been run
		If blnInUse Then Exit Sub
		' Set before any work, so a later Shown or repeated Activated event returns at once
		' instead of starting a second run.
		blnInUse = True

		' The entry carries the task name, so start and end entries for the same task can be
		' matched in the log.
		WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Schedule Start - " & strTaskName, "Schedule", "Activate", Nothing)

		' Needs the window handles, which exist once the form has been shown.
		HideCaret(txtStatus.Handle.ToInt32)
		HideCaret(txtFolderName.Handle.ToInt32)


		' Open the Recordset
		If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			' Access matches the task name with lcase, while SQL Server uses LOWER on a table name
			' built from the configured prefix. Both open forward-only and read-only (ADO
			' arguments 0 and 1).
			objADORecordsetExport.Open("Select * From tblManagerScheduledReports Where lcase(TaskName) = " & Quotes(LCase(strTaskName)), objADOConnectionExport, 0, 1)
		Else
			objADORecordsetExport.Open("Select * From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblManagerScheduledReports] Where LOWER(TaskName) = " & Quotes(LCase(strTaskName)), objADOConnectionExport, 0, 1)
		End If

		objExport = New NTFSManagerAnalyser.DataHandler

		' Copied before the handler runs, so its database calls use this process's back end and
		' credentials.
		NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
		NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerName = SQLServerName
		NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
		NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
		NTFSSecurityManagementSuiteCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode

		' "N" marks the run as non-interactive, and the handler reports into this form and the
		' invisible Grd1.
		With objExport
			.GStr_Interactive = "N"
			.GFrm = Me
			.GGrid = Grd1
		End With

		' The run's start, to the second as its report rows are dated, selects them for its CSV.
		Dim dtRunStart As Date = Today.Add(TimeOfDay.TimeOfDay)

		' Only these two check types do any work; any other value goes straight to the end log and
		' Close. On SQL Server each run gets a 14-digit yyyyMMddHHmmss table stamp, so a run at
		' 14:05:09 ends in "140509".
		Select Case strCheckType
			Case "Grant Permissions"
				If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
					objExport.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim() & Format(TimeOfDay, "HHmmss")
					SQLExportTimeStamp = DateTime.Now.ToString()
				End If
				RunGrantPermissionsTask()
				' Reads the handler's export path after the task has run, and uses dtRunStart to
				' pick this run's rows.
				CreateReportFromSQLtoExcel(objExport.Gstr_ExportPath, "<Grant permissions>", dtRunStart)
			Case "Revoke Permissions"
				If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
					objExport.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim() & Format(TimeOfDay, "HHmmss")
					SQLExportTimeStamp = DateTime.Now.ToString()
				End If
				RunRevokePermissionsTask()
				CreateReportFromSQLtoExcel(objExport.Gstr_ExportPath, "<Revoke permissions>", dtRunStart)
		End Select
		' Dropped once the report is built; nothing below uses it.
		objExport = Nothing

		WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Schedule End - " & strTaskName, "Schedule", "Activate", Nothing)
		' Closing the form ends the scheduled run.
		Me.Close()
	End Sub

End Class
End Namespace
