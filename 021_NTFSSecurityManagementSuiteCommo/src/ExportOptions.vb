' Lets the user choose an export folder, file name and format for a report, then writes those
' choices back into the ExportSettingsInfo object passed to the constructor and closes with
' DialogResult.OK. On load, the format list is filled based on the back-end database type, and
' LoadExportDetails fills in defaults from the settings object. cmdOk_Click checks the path, the
' name and the characters used, can add a timestamped subfolder, and asks before overwriting an
' existing file. TableExists and DropTable open an Access database file through late-bound ADOX
' and ADODB objects, for the MDB case where a table inside an existing file is replaced instead of
' the whole file.
Imports System.IO
Public Class ExportOptions
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Passed to WriteToLog as the form name when cmdOk_Click fails.
	''' </summary>
	Dim GFormCaption As String = "frmExportOptions" 'form caption
	Dim GStr_AppDBPath As String = "" 'Application Database Name
	Dim GStr_ExportDBPath As String = ""
	''' <summary>
	''' Default table name, copied into txtTableName by LoadExportDetails and by the MDB case of the
	''' format change handler.
	''' </summary>
	Dim gstr_TableName As String = ""
	Dim GStr_ExportPath As String = ""
	Dim gstr_FileName As String = ""
	''' <summary>
	''' Supplies the defaults shown on the form and receives the chosen path, name, format and Excel
	''' version when OK succeeds.
	''' </summary>
	Public Property _exporSettingsInfo As ExportSettingsInfo

	Public Sub New(ByVal exportSettings As ExportSettingsInfo)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		' Stored here, before Load runs, because the Load handler and LoadExportDetails both read
		' this object.
		_exporSettingsInfo = exportSettings

	End Sub

	Private Sub frmExportOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' "SQL" is offered only when the back end is SQL Server and the settings also allow
			' SQL export; otherwise the list holds just HTML, CSV and XLS.
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				cmbFileType.Items.Clear()
				cmbFileType.Items.Add("HTML")
				cmbFileType.Items.Add("CSV")
				cmbFileType.Items.Add("XLS")
				If _exporSettingsInfo.IsSQLExportSupported = True Then
					cmbFileType.Items.Add("SQL")
				End If
			Else
				cmbFileType.Items.Clear()
				cmbFileType.Items.Add("HTML")
				cmbFileType.Items.Add("CSV")
				cmbFileType.Items.Add("XLS")
			End If
			' Runs after the list is filled, because it selects Items(0), which is always "HTML"
			' here.
			LoadExportDetails("", "")

		Catch ex As Exception

		End Try

	End Sub

	Public Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		Dim i As Integer
		Dim GStr_ExportFileName As String = ""
		Dim gstr_FileFormat As String = ""
		Dim gstr_FilePath As String = ""
		Dim gstr_TblName As String = ""
		gstr_FilePath = ""
		Dim s_excludechars As String
		Dim s_excludecharsmdb As String
		Dim s_excludechars_SQL As String
		Dim strFolderNames As String = ""

		' Characters that Windows does not allow in file names; the MDB list also bans ';', and
		' table names have their own list.
		s_excludechars = "/\|<>*?:"""
		s_excludechars_SQL = "`![]'."""
		s_excludecharsmdb = "/\|<>*?:;"""
		Dim gstr_filename_withpath As String = ""

		Try
			GStr_ExportFileName = Trim(txtFileName.Text)
			gstr_FileFormat = cmbFileType.Text
			gstr_FilePath = Trim(txtPath.Text)
			gstr_TblName = Trim(txtTableName.Text)
			' Only one trailing backslash is removed, so "C:\Exports\" becomes "C:\Exports" before
			' the later "\" join.
			If gstr_FilePath.EndsWith("\") Then
				'Removing the Backslash from the end of the path
				gstr_FilePath = Mid(gstr_FilePath, 1, Len(gstr_FilePath) - 1)
			End If

			If gstr_FilePath = "" Then
				MessageBox.Show("Specify a valid export path.", Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtPath.Focus()
				Exit Sub
			End If

			If Not Directory.Exists(gstr_FilePath) Then
				MessageBox.Show("The given export path does not exist. Select or enter a valid export path.", gstr_FilePath, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtPath.Focus()
				Exit Sub
			End If

			If GStr_ExportFileName = "" Then
				MessageBox.Show("Specify a valid file name.", Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtFileName.Focus()
				Exit Sub
			End If

			' A name of exactly 100 characters is still accepted.
			If Len(GStr_ExportFileName) > 100 Then
				MessageBox.Show("The file name you specified is invalid or too long.", Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				txtFileName.Focus()
				Exit Sub
			End If

			If gstr_FileFormat <> "MDB" Then

				' Each banned character is looked up in turn, for example "Report:1" fails when i
				' reaches 8, the colon; a tab anywhere fails on the first pass.
				For i = 1 To Len(s_excludechars)
					If InStr(GStr_ExportFileName, Mid(s_excludechars, i, 1)) <> 0 _
					 OrElse InStr(GStr_ExportFileName, vbTab) > 0 Then
						MessageBox.Show("File Name cannot contain the following characters: " & vbCrLf & s_excludechars, Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						txtFileName.Focus()
						Exit Sub
					End If
				Next
			Else
				For i = 1 To Len(s_excludecharsmdb)
					If InStr(GStr_ExportFileName, Mid(s_excludecharsmdb, i, 1)) <> 0 _
					 OrElse InStr(GStr_ExportFileName, vbTab) > 0 Then
						MessageBox.Show("File Name cannot contain the following characters: " & vbCrLf & s_excludecharsmdb, Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						txtFileName.Focus()
						Exit Sub
					End If
				Next
			End If
			If gstr_FileFormat = "MDB" Then
				If gstr_TblName = "" Then
					MessageBox.Show("Specify a valid table name.", Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					txtTableName.Focus()
					Exit Sub
				End If
				For i = 1 To Len(s_excludechars_SQL)
					If InStr(gstr_TblName, Mid(s_excludechars_SQL, i, 1)) <> 0 _
					 OrElse InStr(gstr_TblName, vbTab) > 0 Then
						MessageBox.Show("Table Name cannot contain the following characters: " & vbCrLf & s_excludechars_SQL, Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						txtTableName.Focus()
						Exit Sub
					End If
				Next
				' The 50-character limit is checked only after the character check has passed.
				If gstr_TblName.Length > 50 Then
					MessageBox.Show("Table name cannot exceed 50 characters. Specify a different name.", Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					txtTableName.Focus()
					Exit Sub
				End If
			End If

			If chkExporttoTimeStampFolder.Checked Then
				' Adds a subfolder named yyyy-MM-dd, a space and the current time text, with
				' colons changed to dots because ':' is not allowed in folder names.
				gstr_FilePath &= "\" & Format(Today, "yyyy-MM-dd") & " " & Replace(TimeOfDay, ":", ".")
				' No folder is created for SQL, because that format disables path entry and the
				' timestamp option.
				If String.Equals(gstr_FileFormat, "SQL", StringComparison.InvariantCultureIgnoreCase) = False Then
					If Not Directory.Exists(gstr_FilePath) Then
						Directory.CreateDirectory(gstr_FilePath)
					End If
				End If

			End If
			strFolderNames = ""
			_exporSettingsInfo.ApplicationDirectoryPath = gstr_FilePath
			_exporSettingsInfo.ReportName = GStr_ExportFileName
			_exporSettingsInfo.ExportFormat = gstr_FileFormat
			_exporSettingsInfo.XLSVersion = cmbExcelVersion.Text
			' The extension is the format text exactly as it appears in the list, for example
			' "C:\Exports\Report.CSV".
			gstr_filename_withpath = gstr_FilePath & "\" & GStr_ExportFileName & "." & gstr_FileFormat
			If File.Exists(gstr_filename_withpath) Then
				' For MDB an existing file is kept and only the named table is dropped after the
				' user agrees; for any other format the whole file will be replaced, so the user
				' is only asked.
				Select Case gstr_FileFormat
					Case "MDB"
						If TableExists(gstr_filename_withpath, gstr_TblName) Then
							If MessageBox.Show("A table with the name " & Quotes(gstr_TblName) & " already exists. Do you want to replace it?", Mvariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
								txtTableName.Focus()
								Exit Sub
							Else
								If Not DropTable(gstr_filename_withpath, gstr_TblName) Then
									txtTableName.Focus()
									Exit Sub
								End If
							End If
						End If
					Case Else
						If MessageBox.Show("A file with the name " & Quotes(GStr_ExportFileName & "." & gstr_FileFormat) & " already exists in the given path. Would you like to replace it?", Mvariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
							Exit Sub
						End If
				End Select
			End If
			Me.Cursor = Cursors.WaitCursor
			' Setting DialogResult to OK is what tells the code that showed this form to read the
			' updated settings.
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.Cursor = Cursors.Default
			Close()

		Catch ex As Exception
			' Any unexpected error is logged under this form and method name, and the dialog
			' closes as Cancel, so no export goes ahead.
			WriteToLog(Err.Number, Err.Description, GFormCaption, "cmdOk_Click")
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.Close()
		End Try
	End Sub

	Public Sub AddDirectorySecurity(ByRef folderPath As String)

		Dim dInfo As New System.IO.DirectoryInfo(folderPath)
		Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
		' Grants the well-known Everyone (World) SID full control. InheritOnly together with the
		' container and object inherit flags makes the rule apply to subfolders and files created
		' under the folder, not to the folder itself.
		Dim accessRule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing), System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow)
		dSecurity.AddAccessRule(accessRule)
		dInfo.SetAccessControl(dSecurity)

	End Sub

	Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
		FolderBrowserDialog1.Description = "Select the destination folder to export the data."
		' The path box changes only when the user confirms a folder; cancelling leaves the earlier
		' value in place.
		If FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			txtPath.Text = FolderBrowserDialog1.SelectedPath
		End If
		cmdOk.Select()
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Try
			Me.Close()
		Catch ex As Exception

		End Try
	End Sub

	Private Sub cmbFileType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFileType.SelectedIndexChanged
		' The XLS case only shows the Excel version controls and picks the first version, and it
		' leaves the table name controls as they were.
		If cmbFileType.Text = "MDB" Then
			lblTableName.Visible = False
			txtTableName.Visible = False
			txtTableName.Text = gstr_TableName
		ElseIf cmbFileType.Text = "XLS" Then
			lblExcelVersion.Visible = True
			cmbExcelVersion.Visible = True
			cmbExcelVersion.Text = cmbExcelVersion.Items(0).ToString()
		Else
			lblTableName.Visible = False
			txtTableName.Visible = False
			txtTableName.Text = ""
			lblExcelVersion.Visible = False
			cmbExcelVersion.Visible = False
		End If

		' With SQL the path and file name are locked to the defaults from LoadExportDetails, and
		' the timestamp subfolder is hidden.
		If cmbFileType.Text = "SQL" Then
			txtPath.Enabled = False
			cmdBrowse.Enabled = False
			txtFileName.Enabled = False
			chkExporttoTimeStampFolder.Visible = False
		Else
			txtPath.Enabled = True
			cmdBrowse.Enabled = True
			txtFileName.Enabled = True
			chkExporttoTimeStampFolder.Visible = True
		End If
	End Sub

	Private Function TableExists(ByVal DBPath As String, ByVal TblName As String) As Boolean

		Dim gl_catalog As Object = Nothing
		Dim gl_table As Object = Nothing
		Dim gl_cn As Object = Nothing
		Dim gl_flg_rel As Boolean

		' Returns False for an empty path, a connection that does not open, or any error; returns
		' True once a user table matches the name.
		TableExists = False

		Try
			gl_catalog = CreateObject("ADOX.Catalog")
			gl_table = CreateObject("ADOX.Table")
			gl_cn = CreateObject("ADODB.Connection")
			gl_flg_rel = False
			If Len(DBPath) = 0 Then Exit Function

			gl_cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
			If Not gl_cn Is Nothing Then
				' A state of 1 means the connection is open, so the catalog can be bound to it and
				' its tables listed.
				If gl_cn.state = 1 Then 'adStateOpen
					If Not gl_catalog Is Nothing Then
						gl_catalog.ActiveConnection = gl_cn
					End If
					If Not gl_table Is Nothing Then
						For Each gl_table In gl_catalog.Tables
							' Only entries of type "TABLE" are compared, so views and system
							' tables with the same name do not count as a match.
							If gl_table.Type = "TABLE" Then
								If gl_table.Name = TblName Then
									TableExists = True
								End If
							End If
						Next
					End If
					gl_cn.close()
				End If
			End If

		Catch ex As Exception
			TableExists = False
			' The error is shown to the user, and False lets the caller go on as if the table did
			' not exist.
			MessageBox.Show("The following error occurred while examining " & Quotes(DBPath) & ": " & vbCrLf & vbCrLf & ex.Message, Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Finally
			If Not gl_catalog Is Nothing Then
				gl_catalog = Nothing
			End If

			If Not gl_cn Is Nothing Then
				gl_cn = Nothing
			End If

			If Not gl_table Is Nothing Then
				gl_table = Nothing
			End If
		End Try
	End Function

	Private Function DropTable(ByVal GStr_FileName As String, ByVal GStr_TableName As String) As Boolean
		Dim gl_table As Object = Nothing
		Dim gl_cn As Object = Nothing
		' Returns True only after the DROP statement runs without error; every failure shows a
		' message and returns False, so cmdOk_Click stays on the form.
		DropTable = False
		Try
			gl_table = CreateObject("ADOX.Table")
			gl_cn = CreateObject("ADODB.Connection")
			DropTable = False
			If Len(GStr_FileName) = 0 Then Exit Function

			gl_cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & GStr_FileName)
			If Not gl_cn Is Nothing Then
				If gl_cn.state = 1 Then 'adStateOpen
					' The name is put in square brackets so that names with spaces work;
					' cmdOk_Click has already rejected '[' and ']' in table names.
					gl_cn.execute("Drop table [" & GStr_TableName & "]")
					gl_cn.close()
					DropTable = True
				End If
			Else
				MessageBox.Show("Unable to open " & Quotes(GStr_FileName), Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				DropTable = False
			End If

		Catch ex As Exception
			MessageBox.Show("The following error occurred while overwriting " & Quotes(GStr_TableName) & ": " & vbCrLf & vbCrLf & ex.Message, Mvariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			DropTable = False
		Finally

			If Not gl_cn Is Nothing Then
				' Closes the connection here as well, so it does not stay open when the Execute
				' call throws.
				If gl_cn.state = 1 Then 'adStateOpen
					gl_cn.close()
				End If
				gl_cn = Nothing
			End If

			If Not gl_table Is Nothing Then
				gl_table = Nothing
			End If
		End Try
	End Function

	Function Quotes(ByVal data As Object) As String
		' Wraps the value in single quotes and doubles any quotes inside, for example it's becomes
		' 'it''s', for use in messages.
		Return "'" & data.ToString.Replace("'", "''") & "'"
	End Function

	Sub LoadExportDetails(ByVal FileName As String, ByVal ReportName As String)
		Try

			If _exporSettingsInfo.ReportName.ToString() <> "" Then
				gstr_FileName = _exporSettingsInfo.ReportName.ToString()
			Else
				gstr_FileName = ""
			End If
			' The default folder is the Export subfolder of the application directory, and it is
			' created further down if it does not exist.
			GStr_ExportPath = System.IO.Path.Combine(_exporSettingsInfo.ApplicationDirectoryPath, "Export")
			txtPath.Text = GStr_ExportPath
			' This one report title contains '/', which cmdOk_Click would reject, so a version
			' with '_' in its place is used as the default name.
			If Not String.Equals(gstr_TableName, "Folders affected/not affected by DAC Central Access Policies", StringComparison.InvariantCultureIgnoreCase) Then
				txtTableName.Text = gstr_TableName 'Giving Table Name as Default value
			Else
				txtTableName.Text = "Folders affected_not affected by DAC Central Access Policies"

			End If
			If gstr_FileName <> "" Then
				If Not String.Equals(gstr_FileName, "Folders affected/not affected by DAC Central Access Policies", StringComparison.InvariantCultureIgnoreCase) Then
					txtFileName.Text = gstr_FileName
				Else
					txtFileName.Text = "Folders affected_not affected by DAC Central Access Policies"

				End If

			End If
			' Selecting the first format also runs cmbFileType_SelectedIndexChanged, which sets
			' which controls are visible and enabled.
			cmbFileType.Text = cmbFileType.Items(0).ToString()
			If Not Directory.Exists(txtPath.Text) Then
				Directory.CreateDirectory(txtPath.Text)
			End If
			If _exporSettingsInfo.IsEval = True Then
				lblEvalInfo.Text = "Note: This evaluation version exports only " & _exporSettingsInfo.MaxEvalRecordCount & " records."
			Else
				lblEvalInfo.Visible = False

				' When the evaluation note is hidden, the form is made shorter by the label's
				' height plus 5 pixels, so no empty gap is left.
				Me.Height = Me.Height - lblEvalInfo.Height - 5
			End If

		Catch ex As Exception

		End Try

	End Sub
End Class
