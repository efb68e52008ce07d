' Copies domain summary scan settings and host lists from the older option and host tables into
' report tables, marking each inserted row with the report name "Domains-Summary". Each routine
' opens its own connection with OpenDBConnectionEx, walks the source rows in a recordset and
' inserts them one at a time. Rows tied to a task are first checked against tblScheduleMain
' through HasData, which is passed the server name rather than the open connection. Text values
' are wrapped with Quotes and joined into the SQL strings.
Option Strict Off
Option Explicit On


Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class DataHandler
	
	''' <summary>
	''' Runs three passes over the options table: summary rows with option 0, summary rows with
	''' option 1, then every row belonging to another task.
	''' </summary>
	Private Sub MoveDomainScanSettingsToNewTable(ByRef lpszServer As String, ByRef lpszDomSummOptionsTable As String, ByRef lpszReportName As String, ByVal lpszManagerDBName As String)
		' With Resume Next in the handler, a failing read or insert is logged and execution
		' carries on with the following statement, so one bad row does not stop the move.
		On Error GoTo ErrHandler
		Dim blnSummaryTaskExists, bln As Boolean
		Dim intOptionNumber As Short
		Dim rsDomainScan As Object = Nothing
		Dim cnFind As Object = Nothing
		Dim strSQL2, strSQL As String
		
		' Left without a closing bracket so each insert can end with either ")" or ",
		' [TaskName])".
		strSQL2 = "Insert into " & lpszReportName & "([Domain Name], [Scan Option], [Report Name]"
		If Not OpenDBConnectionEx(cnFind, lpszServer) Then Exit Sub
		If cnFind.State Then
			
			' Get Scan Settings for Host Scans Summary Reports
			intOptionNumber = 0
			' Only this first pass asks for a client-side cursor; the later passes use
			' OpenRecordsetEx's default.
			OpenRecordsetExWithLocation(cnFind, rsDomainScan, "Select [TaskName], [Domain Name], [Option Number] from " & lpszDomSummOptionsTable & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & intOptionNumber, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient)
			Do While rsDomainScan.State <> 0 AndAlso Not rsDomainScan.EOF
				strSQL = strSQL2 & ") Values(" & Quotes(rsDomainScan("Domain Name").Value) & ", " & intOptionNumber & ", " & Quotes("Domains-Summary") & ")"
				cnFind.Execute(strSQL, , adExecuteNoRecords)
				rsDomainScan.MoveNext()
			Loop 
			rsDomainScan.Close()
			
			
			' Check of Summary Task is existed in Schedule task
			
			strSQL = "Select [TaskName] from [" & lpszManagerDBName & "tblScheduleMain] where [TaskName] = " & Quotes("summary") & " And [TaskType] = " & Quotes("Standard")
			
			' Checked once, before the option 1 loop, and reused for every row in it.
			blnSummaryTaskExists = HasData(strSQL, lpszServer)
			intOptionNumber = 1
			OpenRecordsetEx(cnFind, rsDomainScan, "Select [TaskName], [Domain Name], [Option Number] from " & lpszDomSummOptionsTable & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & intOptionNumber)
			Do While rsDomainScan.State <> 0 AndAlso Not rsDomainScan.EOF
				strSQL = "Select [TaskName] from [" & lpszManagerDBName & "tblDomSummaryHostsList]  where [TaskName] = " & Quotes("summary") & " and [Domain Name] = " & Quotes(rsDomainScan("Domain Name").Value)
				bln = HasData(strSQL, lpszServer)
				' Cleared so that a row whose decision produces no statement is skipped by the Len
				' check below.
				strSQL = vbNullString
				' A domain with a host list gets an insert carrying TaskName only when the summary
				' task is scheduled, and gets no insert otherwise. A domain without a host list
				' always gets an insert without TaskName.
				If bln = True Then
					If blnSummaryTaskExists Then
						strSQL = strSQL2 & ", [TaskName]) Values(" & Quotes(rsDomainScan("Domain Name").Value) & ", " & intOptionNumber & ", " & Quotes("Domains-Summary") & ", " & Quotes(rsDomainScan("TaskName").Value) & ")"
					End If
				Else
					strSQL = strSQL2 & ") Values(" & Quotes(rsDomainScan("Domain Name").Value) & ", " & intOptionNumber & ", " & Quotes("Domains-Summary") & ")"
				End If
				If Len(strSQL) > 0 Then
					cnFind.Execute(strSQL, , adExecuteNoRecords)
				End If
				rsDomainScan.MoveNext()
			Loop 
			rsDomainScan.Close()
			
			OpenRecordsetEx(cnFind, rsDomainScan, "Select [TaskName], [Domain Name], [Option Number] from " & lpszDomSummOptionsTable & " Where [TaskName] <> " & Quotes("summary"))
			Do While rsDomainScan.State <> 0 AndAlso Not rsDomainScan.EOF
				' build scan settings for domain summary reports from task scan settings
				' get scan settings from task and put into summary report table
				strSQL = "Select [TaskName] from [" & lpszManagerDBName & "tblScheduleMain] where [TaskName] = " & Quotes(rsDomainScan("TaskName").Value)
				If HasData(strSQL, lpszServer) Then
					' Here the option number comes from the row itself and is quoted, whereas the
					' first two passes write the literal 0 or 1.
					strSQL = strSQL2 & ", [TaskName]) Values(" & Quotes(rsDomainScan("Domain Name").Value) & ", " & Quotes(rsDomainScan("Option Number").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(rsDomainScan("TaskName").Value) & ")"
					cnFind.Execute(strSQL, , adExecuteNoRecords)
				End If
				rsDomainScan.MoveNext()
			Loop 
			cnFind.Close()
		End If
		' Both references are released whether or not the connection reported itself open.
		rsDomainScan = Nothing
		cnFind = Nothing
		Exit Sub
		
ErrHandler: 
		WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
		Resume Next
	End Sub
	
	''' <summary>
	''' Host rows with a null TaskName are all copied; rows with a TaskName are copied only when
	''' that task exists in tblScheduleMain.
	''' </summary>
	Private Sub MoveDomainScanHostsListToNewTableSQL(ByRef lpszServer As String, ByRef lpszDomSummHostsTable As String, ByRef lpszDomainSumm_ReportName As String, ByVal lpszManagerDBName As String)
		Dim cnFind As Object = Nothing
		Dim rsDomainHost As Object = Nothing
		Dim strSQL2, strSQL As String
		
		Try
			If OpenDBConnectionEx(cnFind, lpszServer) = False Then Exit Sub
			
			If cnFind.State Then
				strSQL2 = "Insert into " & lpszDomainSumm_ReportName & "([Domain Name], [Host Name], [Report Name]"
				OpenRecordsetEx(cnFind, rsDomainHost, "Select [TaskName], [Domain Name], [Host Name] from " & lpszDomSummHostsTable & " where [TaskName] is null")
				If rsDomainHost.State Then
					Do While Not rsDomainHost.EOF
						strSQL = strSQL2 & ") Values(" & Quotes(rsDomainHost("Domain Name").Value) & ", " & Quotes(rsDomainHost("Host Name").Value) & ", " & Quotes("Domains-Summary") & ")"
						cnFind.Execute(strSQL, , adExecuteNoRecords)
						rsDomainHost.MoveNext()
					Loop 
					rsDomainHost.Close()
				End If
				' move host lists with TaskName
				OpenRecordsetEx(cnFind, rsDomainHost, "Select [TaskName], [Domain Name], [Host Name] from " & lpszDomSummHostsTable & " where [TaskName] is not null order by [TaskName]")
				If rsDomainHost.State Then
					' The TaskName column is appended once, at this point. The null-TaskName pass
					' above must therefore run first, or its inserts would name a column they
					' supply no value for.
					strSQL2 = strSQL2 & ", [TaskName]"
					Do While Not rsDomainHost.EOF
						' check task exists in tblScheduleMain
						If HasData("Select [TaskName] from [" & lpszManagerDBName & "tblScheduleMain] where [TaskName] = " & Quotes(rsDomainHost("TaskName").Value), lpszServer) Then
							strSQL = strSQL2 & ") Values(" & Quotes(rsDomainHost("Domain Name").Value) & ", " & Quotes(rsDomainHost("Host Name").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(rsDomainHost("TaskName").Value) & ")"
							cnFind.Execute(strSQL, , adExecuteNoRecords)
						End If
						rsDomainHost.MoveNext()
					Loop 
					rsDomainHost.Close()
				End If
				cnFind.Close()
			End If
			
			' Leaving from inside Try still runs Finally, so the references are released on this
			' path too.
			Exit Sub
			
		Catch ex As Exception
			' Inside Catch, VB fills Err from the caught exception, so its number and description
			' are what gets logged. The routine then stops and skips any remaining rows.
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveDomainScanHostsListToNewTableSQL")
		Finally
			rsDomainHost = Nothing
			cnFind = Nothing
		End Try
	End Sub
End Class
