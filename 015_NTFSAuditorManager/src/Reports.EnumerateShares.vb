' Gathers the shared-folder paths of a remote server by having a COM helper write that server's
' shares into the resource store and then reading them back. The store is either an Access file or
' SQL Server, chosen by ADConnectionManager.BackEndDatabase, and every method branches on that
' setting. EnumerateShares prepares the tables, optionally empties them, configures the ARKInfo
' object, resolves credentials, runs the enumeration and then calls ReadSharesfromDB. Exceptions
' are written to the log instead of being raised, so callers receive whatever paths were collected
' before the failure.
Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCollector

Partial Public Class Reports
	
	''' <summary>
	''' To enumerate the remote server's shared folders.
	''' </summary>
	''' <param name="servername"></param>
	''' <returns></returns>
	Public Function EnumerateShares(ByRef servername As String, ByVal strDomainName As String, ByVal ABForced As Boolean) As List(Of String)
		Dim arkInfo As Object, connectionRecordSet As Object, sqlRecordSet As Object
		connectionRecordSet = Nothing
		sqlRecordSet = Nothing
		Dim strUserName As String
		Dim strpassword As String
		Dim sharepaths As New List(Of String)
		Try
			' The Resources tables must exist in the active backend before the helper writes
			' shares into them or the reader queries them.
			If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
				objDataHandler.CheckDb("Resources")
			ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
				objDataHandler.CheckSQLDBTables("Resources")
			End If

			' With ABForced set, the shares table is emptied before enumerating; without it, rows
			' from earlier runs stay in the table.
			If ABForced = True Then
				If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
					mGlob.Zap("tblShares", CurrentPath("NTFSSAResource.ark", True), "")
				ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
					mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "ResourcetblShares]", ADConnectionManager.GetSQLDBName(), "")
				End If
			End If
			
			With objDataHandler
				arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo", "")
				arkInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
				arkInfo.bstrInteractive = .GStr_Interactive
				
				If ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
					' The where 1=2 condition returns no rows; the empty recordset only gives
					' arkInfo an open handle on the shares table through rsSQLConnct. If it cannot
					' be opened, control jumps to leave and an empty list is returned.
					If GetSQLRecordSet(connectionRecordSet, sqlRecordSet, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblShares] where 1=2") = False Then GoTo leave
					arkInfo.IsMDB = False
					arkInfo.rsSQLConnct = sqlRecordSet
				ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
					arkInfo.IsMDB = True
				End If
				
				strUserName = String.Empty
				strpassword = String.Empty
				
				' Credentials are looked up by domain first. If either the user name or the
				' password is still empty afterwards, the server name is used as the lookup key.
				' For example, a domain with a stored user but no password falls through to the
				' server lookup.
				If (Not String.IsNullOrEmpty(strDomainName)) Then
					ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strpassword)
				End If
				If (String.IsNullOrEmpty(strUserName) Or String.IsNullOrEmpty(strpassword)) Then
					ADConnectionManager.GetUserNamePasswordForDomain(servername, strUserName, strpassword)
				End If

				' The final argument names the target store: the Resources database name for
				' Access, or the single SQL database name for SQL Server.
				arkInfo.GetSharesInComputer(servername, strUserName, strpassword, IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName("Resources"), .SingleSQLDbName("Resources")))
				If ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
					' The recordset is closed only after GetSharesInComputer returns, because
					' arkInfo was given it through rsSQLConnct.
					CloseRecordsetEx(sqlRecordSet)
				End If
				' Reading back from the table means the returned list reflects exactly what the
				' enumeration stored for this server.
				ReadSharesfromDB(servername, sharepaths)
			End With
		Catch exc As Exception
			' Only a log entry is written here, and the function still returns the list filled so
			' far.
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "EnumerateShares")
		End Try
leave:
		Return sharepaths
	End Function
	
	''' <summary>
	''' Appends to the caller's list without clearing it, adding the Shares Path of each row whose
	''' Host Name equals "\\" plus servername, so a servername of FS01 matches rows stored as
	''' \\FS01.
	''' </summary>
	Public Function ReadSharesfromDB(ByVal servername As String, ByRef sharepath As List(Of String)) As Boolean
		Dim Connect As String
		Dim adoCn, rsRecordSet As Object
		Dim FileName As String
		Try
			adoCn = Nothing
			rsRecordSet = Nothing
			
			If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
				adoCn = CreateObject("ADODB.Connection", "")
				rsRecordSet = CreateObject("ADODB.Recordset", "")
				
				' Non-interactive runs use the configured Resources database name, and interactive
				' runs use the NTFSSAResource.ARK path from CurrentPath.
				If objDataHandler.GStr_Interactive = "N" Then
					Connect = objDataHandler.DbName("Resources")
				Else
					Connect = CurrentPath("NTFSSAResource.ARK", True)
				End If
				
				If mGlob.OpenConnection(adoCn, Connect) Then
					FileName = "Select * from [tblShares] where [Host Name]=" & mGlob.Quotes("\\" & servername)
					'If you need to open a read only recordset, use adOpenForwardOnly
					If mGlob.OpenRecordSet(rsRecordSet, FileName, adoCn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) = True Then
						Do While Not rsRecordSet.eof
							sharepath.Add(rsRecordSet("Shares Path").Value)
							rsRecordSet.MoveNext()
						Loop
					End If
					' The recordset is closed even when OpenRecordSet returned False, provided the
					' connection opened.
					mGlob.CloseRecordset(rsRecordSet, True)
				End If
				mGlob.CloseConnection(adoCn)
				
			ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
				Dim sqlsr As String
				Connect = ADConnectionManager.GetSQLDBName
				OpenDBConnectionEx(adoCn, Connect)
				' The table name carries the GetSQLTablesName prefix, matching the table
				' EnumerateShares clears and fills.
				sqlsr = "Select * from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblShares] where [Host Name]=" & mGlob.Quotes("\\" & servername)
				OpenRecordsetEx(adoCn, rsRecordSet, sqlsr)
				Do While Not rsRecordSet.eof
					sharepath.Add(rsRecordSet("Shares Path").Value)
					rsRecordSet.MoveNext()
				Loop
				
				CloseRecordsetEx(rsRecordSet)
				CloseDBConnectionEx(adoCn)
				
			End If
		Catch exc As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "ReadSharesfromDB")
		End Try
	End Function
	
	''' <summary>
	''' Mirrors ReadSharesfromDB but reads the Enumerator store, matching on the ServerName column
	''' and returning Share Path values from tblShares or the prefixed EnumerationtblShares table.
	''' </summary>
	Public Function ReadSharesfromEnumerationDB(ByVal servername As String, ByRef sharepath As List(Of String)) As Boolean
		
		Dim Connect As String
		Dim adoCn, rsRecordSet As Object
		Dim FileName As String
		Try
			adoCn = Nothing
			rsRecordSet = Nothing
			
			If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
				adoCn = CreateObject("ADODB.Connection", "")
				rsRecordSet = CreateObject("ADODB.Recordset", "")
				
				If objDataHandler.GStr_Interactive = "N" Then
					Connect = objDataHandler.DbName("Enumerator")
				Else
					Connect = CurrentPath("Enumeration.ark", True)
				End If
				
				If mGlob.OpenConnection(adoCn, Connect) Then
					FileName = "Select * from [tblShares] where [ServerName]=" & mGlob.Quotes("\\" & servername)
					'If you need to open a read only recordset, use adOpenForwardOnly
					If mGlob.OpenRecordSet(rsRecordSet, FileName, adoCn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) = True Then
						Do While Not rsRecordSet.eof
							sharepath.Add(rsRecordSet("Share Path").Value)
							rsRecordSet.MoveNext()
						Loop
					End If
					mGlob.CloseRecordset(rsRecordSet, True)
				End If
				mGlob.CloseConnection(adoCn)
				
			ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
				Dim sqlsr As String
				Connect = ADConnectionManager.GetSQLDBName
				OpenDBConnectionEx(adoCn, Connect)
				sqlsr = "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares] where [ServerName]=" & mGlob.Quotes("\\" & servername)
				OpenRecordsetEx(adoCn, rsRecordSet, sqlsr)
				Do While Not rsRecordSet.eof
					sharepath.Add(rsRecordSet("Share Path").Value)
					rsRecordSet.MoveNext()
				Loop
				CloseRecordsetEx(rsRecordSet)
				CloseDBConnectionEx(adoCn)
			End If
		Catch exc As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "ReadSharesfromEnumerationDB")
		End Try
	End Function
	
#Region "Enums"
    
    Private Enum ReportCategory
        ReportCategory_Unknown = 0
        ReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        ReportCategory_PERMISSIONS_REPORTS = 2
    End Enum
    
    ''' <summary>
    ''' Members take the implicit values 0, 1 and 2 in declaration order.
    ''' </summary>
    Public Enum ObjectTypeEnum
        ObjectTypeAll
        ObjectTypeFolders
        ObjectTypeFiles
    End Enum

#End Region
End Class
