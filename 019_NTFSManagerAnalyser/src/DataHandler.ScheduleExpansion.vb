' Expands scheduled report rows in the tblSchedules table of a Jet database into one row per
' domain or per server. Rows marked "All" are replaced by one "Selected" row for each domain in
' the domain list database. A second pass then rewrites the other rows: it swaps names where STab
' is set, lifts RLevel into Src Name for domain-only reports, and otherwise adds a row for each
' server of the domain, calling GenerateServerFiles first when the server list has none.
' GenerateServerFiles sets up a COM helper for the Access or SQL Server backend so it can fill the
' server list.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Partial Public Class DataHandler

	
	Private Sub OpenDatabase(ByRef DatabaseName As String)

		On Error GoTo ErrHandler
		Dim objConnect As Object
		Dim objRecordSet As Object
		Dim objConnect1 As Object
		Dim objRecordSet1 As Object


		' The recordsets below use client cursors (3), and each is opened forward-only and
		' read-only (0, 1), so every change goes through objConnect.execute.
		objConnect = CreateObject("ADODB.Connection")
		objConnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DatabaseName)
		'<!--Open connection to second database (S) DB-->
		Dim objConnect2 As Object
		Dim objRecordSet2 As Object

		objConnect2 = CreateObject("ADODB.Connection")
		objConnect2.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("DomainList"))

		mGlob.Zap("tblServers", DbName("ServerList"), "")
		mGlob.Zap("tblDomains", DbName("ServerList"), "")

		If objConnect.state Then
			' Rows marked "Single" are removed first, so neither pass handles them.
			objConnect.execute("Delete from [tblSchedules] where [Option] = " & mGlob.Quotes("Single"))
			objRecordSet2 = CreateObject("ADODB.Recordset")
			objRecordSet2.CursorLocation = 3
			objRecordSet = CreateObject("ADODB.Recordset")
			objRecordSet.CursorLocation = 3
			objRecordSet2.Open("Select * from tblSchedules where [Option] = " & mGlob.Quotes("All"), objConnect, 0, 1)
			If objRecordSet2.state Then
				If Not objRecordSet2.eof Then
					' DeleteDomain(True) runs only when at least one "All" row exists and the
					' domain list's tblDomains has no rows.
					If Not mGlob.HasData("Select * from tblDomains", DbName("DomainList")) Then DeleteDomain(True)
				End If
				Do While Not objRecordSet2.eof
					Dim strDName As String = Nothing, strSName As String = Nothing, strLevel As String = Nothing, strTaskName As String = Nothing
					strDName = objRecordSet2.Fields("Src Name").Value
					strTaskName = objRecordSet2.Fields("TaskName").Value
					' This is reopened for each "All" row. For example, one "All" row and three
					' domains give three "Selected" rows whose RLevel is each domain name, and
					' then the "All" row is deleted.
					objRecordSet.Open("Select * from tblDomains", objConnect2, 0, 1)
					If objRecordSet.state Then
						Do While Not objRecordSet.eof
							objConnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[Option]) Values (" & mGlob.Quotes(strTaskName) & "," & mGlob.Quotes(strDName) & "," & mGlob.Quotes(objRecordSet.fields("Domain Name").value) & "," & mGlob.Quotes("Selected") & ")")
							objRecordSet.movenext()
						Loop
						objRecordSet.Close()
					End If
					objConnect.execute("Delete from tblSchedules where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Src Name] = " & mGlob.Quotes(strDName) & " And [Option] = " & mGlob.Quotes("All"))
					objRecordSet2.movenext()
				Loop
				objRecordSet2.Close()
				objConnect2.Close()
			End If
			' The second pass runs after the "All" rows are gone, so it picks up the newly
			' inserted "Selected" rows. Rows whose Option is null compare as unknown and are not
			' returned.
			objRecordSet2.Open("Select * from tblSchedules where [Option] <> " & mGlob.Quotes("All"), objConnect, 0, 1)
			If objRecordSet2.state Then
				Do While Not objRecordSet2.eof
					Dim strDName As String = Nothing, strSName As String = Nothing, strLevel As String = Nothing, strTaskName As String = Nothing, strTab As String = Nothing
					strDName = objRecordSet2.Fields("Src Name").Value
					strTaskName = objRecordSet2.Fields("TaskName").Value
					' A null STab becomes empty here. RLevel is read only when STab is empty.
					strTab = mGlob.Nvl(objRecordSet2.Fields("STab").Value, "")
					If mGlob.ISEmpty(strTab) Then
						strLevel = objRecordSet2.Fields("RLevel").Value
					End If
					If Not mGlob.ISEmpty(strTab) Then
						' Src Name and STab trade values. For example, Src Name "X" with STab "Y"
						' becomes Src Name "Y" with STab "X".
						objConnect.execute("Update tblSchedules Set [Src Name] = " & mGlob.Quotes(strTab) & ", [STab] = " & mGlob.Quotes(strDName) & " Where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Src Name] = " & mGlob.Quotes(strDName) & "And [STab] = " & mGlob.Quotes(strTab), , adExecuteNoRecords)
					Else
						Dim objRptMod As Reports
						Dim CheckDomainRpt As Boolean = False
						objRptMod = New Reports
						CheckDomainRpt = objRptMod.IsOnlyDomainReport(strDName)
						' For a domain-only report, the RLevel value becomes Src Name and the
						' report name moves into STab.
						If CheckDomainRpt = True Then
							objConnect.execute("Update tblSchedules Set [Src Name] = " & mGlob.Quotes(strLevel) & ", [STab] = " & mGlob.Quotes(strDName) & " Where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Src Name] = " & mGlob.Quotes(strDName) & " And [RLevel] = " & mGlob.Quotes(strLevel), , adExecuteNoRecords)
						Else
							' Servers are fetched for a domain only when the server list holds
							' none for it.
							If Not mGlob.HasData("Select * from tblServers where [Domain name]=" & mGlob.Quotes(strLevel), DbName("ServerList")) Then GenerateServerFiles(strLevel)
							objConnect1 = CreateObject("ADODB.Connection")
							objConnect1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & DbName("ServerList"))
							If objConnect1.state Then
								objRecordSet1 = CreateObject("ADODB.Recordset")
								objRecordSet1.Open("Select * from tblServers where [Domain Name]= " & mGlob.Quotes(strLevel), objConnect1, 0, 1)
								If objRecordSet1.state Then
									Do While Not objRecordSet1.eof
										' Each server adds one row. For example, domain CORP with
										' host FS1 gives Src Name "DCORP\FS1", RLevel "Reports",
										' and STab set to the original report name.
										objConnect.execute("Insert into tblSchedules ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" & mGlob.Quotes(strTaskName) & "," & mGlob.Quotes("D" & objRecordSet1.fields("Domain Name").value & "\" & objRecordSet1.fields("Host Name").value) & "," & mGlob.Quotes("Reports") & "," & mGlob.Quotes(strDName) & "," & mGlob.Quotes("Selected") & ")")
										objRecordSet1.movenext()
									Loop
									objRecordSet1.Close()
								End If
								' The original domain row is deleted only when the server list
								' connection opened.
								objConnect.execute("Delete from tblSchedules where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Src Name] = " & mGlob.Quotes(strDName) & " And [RLevel] = " & mGlob.Quotes(strLevel))
								objConnect1.Close()
							End If
						End If
					End If
					objRecordSet2.movenext()
				Loop
				objRecordSet2.Close()
			End If
			' Every row with a non-null Option ends up "Selected" with RLevel "Reports". Rows with
			' a null Option and RLevel other than 'Domains' get 'D' prepended to Src Name by Jet's
			' & operator.
			objConnect.execute("Update tblSchedules set [Option] = " & mGlob.Quotes("Selected") & " where [Option] is not null", , adExecuteNoRecords)
			objConnect.execute("Update tblSchedules Set [Rlevel] = " & mGlob.Quotes("Reports") & " Where [Option] is not null", , adExecuteNoRecords)
			objConnect.execute("Update tblSchedules Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", , adExecuteNoRecords)
			objConnect.Close()
		End If
CleanUp:
		objRecordSet2 = Nothing
		objRecordSet1 = Nothing
		objConnect = Nothing
		objConnect1 = Nothing
		Exit Sub
ErrHandler:

		' Any runtime error shows its text and skips the remaining steps. Statements already
		' executed stay in the database, since no transaction wraps them.
		MsgBox(Err.Description)
		Resume CleanUp

	End Sub


  Private Sub GenerateServerFiles(ByRef DomainName As String)

    Dim objSQLCon As Object
    Dim objSQLRs As Object

    objSQLCon = Nothing
    objSQLRs = Nothing

    Dim bRetVal As Boolean
    bRetVal = False

    Dim bFoundDmnTbl As Boolean
    bFoundDmnTbl = False

    Dim objRegARK As Object
    objRegARK = CreateObject("NTFSSecSuiteSupport.ARKInfo")

    objRegARK.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

    ' Access backends only set IsMDB. For SQL Server, the query's 1=2 condition returns no rows
    ' but still gives the helper a recordset that has the table's columns.
    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then  'ADOX

      objRegARK.IsMDB = True

    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL

      objRegARK.IsMDB = False

      ' On failure this jumps to the empty ErrHandler label and the sub ends, so no servers are
      ' fetched for the domain.
      If mGlob.GetSQLRecordSet(objSQLCon, objSQLRs, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
        GoTo ErrHandler
      End If

      objRegARK.rsSQLConnct = objSQLRs

    End If

    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      mGlob.CloseRecordsetEx(objSQLRs)
      mGlob.CloseDBConnectionEx(objSQLCon)
    End If

    ' The helper receives the domain and the server list path. OpenDatabase afterwards reads
    ' tblServers for the same domain from that database.
    objRegARK.GetComputersInDomain(DomainName, DbName("ServerList"))

    objRegARK = Nothing

' This label is also reached on the normal path. It holds no statements, so both routes simply end
' the sub.
ErrHandler:

  End Sub

End Class
