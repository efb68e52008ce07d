Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSSecurityManagementSuite.Common

Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Copies the selected report's account rows from the settings database into the task's report
	''' database. TaskName is written from _taskName; the other columns come from the source row.
	''' </summary>
	Private Sub SaveAccountList()
		
		Dim cnInfo As Object = Nothing
		Dim cnVulnerabilitiesDb As Object = Nothing
		Dim rsAccountsList As Object = Nothing
		cnInfo = CreateObject("ADODB.Connection")
		cnVulnerabilitiesDb = CreateObject("ADODB.Connection")
		rsAccountsList = CreateObject("ADODB.Recordset")
		' This stays empty on Jet, so the source table is plain [tblAccountsList]. On SQL Server
		' it becomes the tables prefix plus "Info", which is prefixed to "tblAccountsList".
		Dim sSQLTablesName As String = String.Empty
		Try
		
		If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			cnInfo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True))
			cnVulnerabilitiesDb.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Vulnerabilities"))
		Else
			mGlob.OpenDBConnectionEx(cnInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName)
			mGlob.OpenDBConnectionEx(cnVulnerabilitiesDb, _dataHandler.SingleSQLDbName("Vulnerabilities"))
			sSQLTablesName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & "Info"
		End If
		
		' The ADO State values are combined with And. With adStateOpen = 1 on both connections, 1
		' And 1 = 1 and the copy runs.
		If cnInfo.State And cnVulnerabilitiesDb.State Then
			'Get the Account object of the selected Report Name from the tblAccountsList table to inseart into the Report Table.
			rsAccountsList.Open("Select * from [" & sSQLTablesName & "tblAccountsList] where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), cnInfo, 0, 1)
			If rsAccountsList.State Then
				While Not rsAccountsList.EOF
					' The target table name is the tables prefix, then the task name, then the
					' timestamp, then "tblAccountsList". Each source row becomes one Insert.
					cnVulnerabilitiesDb.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblAccountsList] ([TaskName],[ReportID],[ServerName],[Account Name]) values (" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(rsAccountsList("ReportID").value) & "," & mGlob.Quotes(rsAccountsList("ServerName").value) & "," & mGlob.Quotes(rsAccountsList("Account Name").value) & ")")
					rsAccountsList.MoveNext()
				End While
				rsAccountsList.Close()
			End If
			' cnInfo is closed here after the copy. Both connections are also closed below, even
			' after an error.
			cnInfo.Close()
		End If
		
		Finally
		If cnInfo.State Then
			cnInfo.Close()
		End If
		If cnVulnerabilitiesDb.State Then
			cnVulnerabilitiesDb.Close()
		End If
		End Try
		cnInfo = Nothing
		rsAccountsList = Nothing
		cnVulnerabilitiesDb = Nothing
		
	End Sub
	
	''' <summary>
	''' Copies the selected report's shared-folder rows into the task's report database. With On
	''' Error Resume Next, a failing step is skipped and the method goes on, so errors never reach
	''' the caller.
	''' </summary>
	Private Sub SaveSharedFolders2()
		On Error Resume Next
		Dim bInvalidRegValue As Boolean
		Dim bConnectionVulnerabilitiesDB As Boolean
		Dim rsSnapInfo As Object
		Dim cnVulnerabilitiesDb As Object = Nothing
		Dim cnInfo As Object = Nothing
		Dim rsVulnerabilitiesReport As Object = Nothing
		rsSnapInfo = Nothing
		bInvalidRegValue = False
		bConnectionVulnerabilitiesDB = False
		Dim bOpenRecordSet As Boolean = False
		Dim bCloseRecordset As Boolean = False
		If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			' bConnectionVulnerabilitiesDB holds the result of opening cnInfo. bInvalidRegValue
			' holds the result of opening cnVulnerabilitiesDb.
			bConnectionVulnerabilitiesDB = mGlob.OpenConnection(cnInfo, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True))
			bInvalidRegValue = mGlob.OpenConnection(cnVulnerabilitiesDb, _dataHandler.DbName("Vulnerabilities"))
			bOpenRecordSet = mGlob.OpenRecordSet(rsVulnerabilitiesReport, "SELECT * FROM [tblSharedFoldersList] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), cnInfo, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
			' WHERE 1=2 returns no rows. It gives an updatable, empty recordset with the target's
			' columns, used only for AddNew.
			bCloseRecordset = mGlob.OpenRecordSet(rsSnapInfo, "SELECT * FROM [tblSharedFoldersList] WHERE 1=2", cnVulnerabilitiesDb, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
		Else
			bConnectionVulnerabilitiesDB = mGlob.OpenDBConnectionEx(cnInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName)
			bInvalidRegValue = mGlob.OpenDBConnectionEx(cnVulnerabilitiesDb, _dataHandler.SingleSQLDbName("Vulnerabilities"))
			bOpenRecordSet = mGlob.OpenRecordsetEx(cnInfo, rsVulnerabilitiesReport, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & "InfotblSharedFoldersList] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
			bCloseRecordset = mGlob.OpenRecordsetEx(cnVulnerabilitiesDb, rsSnapInfo, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE 1=2")
		End If
		' Each object is closed only if its open call succeeded. The source connection is closed
		' last.
		If bConnectionVulnerabilitiesDB Then
			If bInvalidRegValue Then
				If bOpenRecordSet Then
					If bCloseRecordset Then
						While Not rsVulnerabilitiesReport.EOF
							rsSnapInfo.AddNew()
							' TaskName is taken from the source row here. The source query already
							' filters on _taskName, so the value is the same.
							rsSnapInfo("TaskName").Value = rsVulnerabilitiesReport("TaskName").Value
							rsSnapInfo("ReportID").Value = rsVulnerabilitiesReport("ReportID").Value
							rsSnapInfo("ServerName").Value = rsVulnerabilitiesReport("ServerName").Value
							rsSnapInfo("Folder Path").Value = rsVulnerabilitiesReport("Folder Path").Value
							rsSnapInfo("Folder Level").Value = rsVulnerabilitiesReport("Folder Level").Value
							rsSnapInfo("Include subFolders").Value = rsVulnerabilitiesReport("Include subFolders").Value
							rsSnapInfo("DomainName").Value = rsVulnerabilitiesReport("DomainName").Value
							rsSnapInfo("IsEnumerateShare").Value = rsVulnerabilitiesReport("IsEnumerateShare").Value
							rsSnapInfo.Update()
							rsVulnerabilitiesReport.MoveNext()
						End While
						If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
							mGlob.CloseRecordset(rsSnapInfo, True)
						Else
							mGlob.CloseRecordsetEx(rsSnapInfo)
						End If
					End If
					If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
						mGlob.CloseRecordset(rsVulnerabilitiesReport, True)
					Else
						mGlob.CloseRecordsetEx(rsVulnerabilitiesReport)
					End If
				End If
				If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					mGlob.CloseConnection(cnVulnerabilitiesDb)
				Else
					mGlob.CloseDBConnectionEx(cnVulnerabilitiesDb)
				End If
			End If
			If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				mGlob.CloseConnection(cnInfo)
			Else
				mGlob.CloseDBConnectionEx(cnInfo)
			End If
		End If
		' This second pass closes whatever is still set, for example after a skipped inner block.
		' Any error from closing an object twice is skipped by On Error Resume Next.
		If rsVulnerabilitiesReport IsNot Nothing Then
			If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				mGlob.CloseRecordset(rsVulnerabilitiesReport, True)
			Else
				mGlob.CloseRecordsetEx(rsVulnerabilitiesReport)
			End If
		End If
		If rsSnapInfo IsNot Nothing Then
			If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				mGlob.CloseRecordset(rsSnapInfo, True)
			Else
				mGlob.CloseRecordsetEx(rsSnapInfo)
			End If
		End If
		If cnInfo IsNot Nothing Then
			If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				mGlob.CloseConnection(cnInfo)
			Else
				mGlob.CloseDBConnectionEx(cnInfo)
			End If
		End If
		If cnVulnerabilitiesDb IsNot Nothing Then
			If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				mGlob.CloseConnection(cnVulnerabilitiesDb)
			Else
				mGlob.CloseDBConnectionEx(cnVulnerabilitiesDb)
			End If
		End If
	End Sub
End Class
