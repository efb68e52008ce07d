' Records report completion status, builds column lists and SQL FROM clauses from the criteria in
' tblReportConfig, and deletes collected data per server or per domain for the Reports class. Most
' methods take the report ID from m_objDataHandler.GStr_Tab with the "Reports-" prefix removed, so
' the tab must be set before they are called. SetStatus writes to either an Access file through
' ADO/Jet or SQL Server through OpenDBConnectionEx, chosen by ADConnectionManager.BackEndDatabase.
' The delete routines act only when the back end is SQL Server and hand each filter to
' ZapSQLTable. Errors in these routines go to WriteToLog and are not rethrown.
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.Windows.Application
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    ''' <summary>
    ''' Set back to zero by ResetCounter, which the constructor calls.
    ''' </summary>
    Private intTabIndex As Integer
    Private objConnectionMGR As New ConnectionManager
    Private FCzop As String = String.Empty
    Private WsMNu As New List(Of String)
    Private en As New List(Of String)
    Private eo As New List(Of String)
    Private kNPQXZ As New List(Of String)
    Private wc933 As String = String.Empty
    Private C6Ev5 As Boolean = False
    Private blnLoadBuiltinOption As Boolean = False
    Private eq As Boolean = False
    Private intColumnIndex As Integer = 0
    Private NKTM6Z As List(Of String) = New List(Of String)
    Private P9cdAZ As List(Of String) = New List(Of String)

    Public Sub New()
        ResetCounter()
    End Sub

#Region "Private Sub"

    ''' <summary>
    ''' Inserts one tblstatus row marking the report for this source as 'D' with the given date.
    ''' Single quotes in each value are doubled so the value stays inside its SQL string literal.
    ''' The reserved argument is not read.
    ''' </summary>
    Private Sub SetStatus(ByRef source As Object, ByRef reportTitle As String, ByRef dbPath As Object, Optional ByRef reserved As Object = Nothing, Optional ByVal reportDate As String = Nothing)
        Dim conn As Object = Nothing
        Dim recordset As Object = Nothing
        Dim statusText As String
        Dim statusName As String = String.Empty
        statusText = String.Empty
        Try

            ' The Access path opens a Jet connection straight on the file in dbPath. The SQL
            ' Server path treats dbPath as the name passed to OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conn = CreateObject("ADODB.Connection")
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbPath)
                statusName = reportTitle
                conn.Execute("insert into tblstatus ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(CStr(source), "'", "''") & "','" & Replace(statusName, "'", "''") & "','D','" & Replace(reportDate, "'", "''") & "')", , adExecuteNoRecords)
                conn.Close()
                conn = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If OpenDBConnectionEx(conn, CStr(dbPath)) Then
                    statusName = reportTitle
                    ' The table name is prefixed with Gstr_TableTimeStamp, so the row lands in the
                    ' status table for the current timestamp set.
                    conn.Execute("insert into [" & m_objDataHandler.Gstr_TableTimeStamp & "tblstatus] ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(CStr(source), "'", "''") & "','" & Replace(statusName, "'", "''") & "','D','" & Replace(reportDate, "'", "''") & "')", , adExecuteNoRecords)
                    CloseDBConnectionEx(conn)
                End If
            End If

        Catch ex As Exception
            ' Inside a Catch block the Err object carries the caught exception, so its number and
            ' description describe this failure.
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "SetStatus")
        Finally
            ' This runs even when Execute throws. On SQL Server that means the connection is
            ' closed on failure too. It is closed a second time after a successful insert.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conn = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseDBConnectionEx(conn)
            End If
        End Try
    End Sub

#End Region

#Region "Private Function"
    ''' <summary>
    ''' Adds ", [name]" to columns for each criterion that also appears in tblReportConfig. For
    ''' example, with columns "A", criteria {"X","Y"} and only "Y" in the config table, the result
    ''' is "A, [Y]". When captions is given, captions(index) replaces the criterion name, so
    ''' captions must be in the same order as the criteria.
    ''' </summary>
    Private Function AppendCriteriaColumns(ByRef columns As String, Optional ByRef captions As Object = Nothing) As String
        Dim result As String
        Dim index As Short
        Dim criteria() As String = Nothing
        Dim columnName As String
        Dim text As String
        Dim reportId As String = ""
        Dim handler As DataHandler
        text = ""
        columnName = ""
        text = columns
        handler = m_objDataHandler
        reportId = Replace(handler.GStr_Tab, "Reports-", "")
        ' Only Report1/Report2 (criteria from GetCriteria1, checked against Name) and
        ' Report5/Report6 (GetCriteria2, checked against Detail) set criteria. On any other tab
        ' criteria stays Nothing and UBound raises an error.
        Select Case (reportId)
            Case "Report1", "Report2"
                criteria = Support.CopyArray(GetCriteria1)
                columnName = "Name"
            Case "Report5", "Report6"
                criteria = Support.CopyArray(GetCriteria2)
                columnName = "Detail"
        End Select
        For index = 0 To UBound(criteria)
            ' Each criterion costs one HasData query against the database named by DbName("."). A
            ' criterion is kept only if the config table holds an exact match.
            If HasData("Select " & columnName & " from tblReportConfig where " & columnName & " = '" & Replace(criteria(index), "'", "''") & "'", handler.DbName(".")) Then
                If IsNothing(captions) Then
                    text = text & ", [" & criteria(index) & "]"
                Else
                    text = text & ", [" & captions(index) & "]"
                End If
            End If
        Next
        handler = Nothing
        criteria = Nothing
        result = text
        Return result
    End Function

    ''' <summary>
    ''' Builds the same selection as AppendCriteriaColumns but joins plain names with tabs. With the
    ''' same inputs it returns "A" &amp; vbTab &amp; "Y", so header text and bracketed column lists
    ''' stay aligned.
    ''' </summary>
    Private Function AppendCriteriaTabbed(ByRef columns As String, Optional ByRef captions As Object = Nothing) As String
        Dim result As String
        Dim index As Short
        Dim criteria() As String = Nothing
        Dim columnName As String = String.Empty
        Dim text As String = String.Empty
        text = columns
        Dim reportId As String
        Dim handler As DataHandler
        handler = m_objDataHandler
        reportId = Replace(handler.GStr_Tab, "Reports-", "")
        Select Case (reportId)
            Case "Report1", "Report2"
                criteria = Support.CopyArray(GetCriteria1)
                columnName = "Name"
            Case "Report5", "Report6"
                criteria = Support.CopyArray(GetCriteria2)
                columnName = "Detail"
        End Select
        For index = 0 To UBound(criteria)
            If HasData("Select " & columnName & " from tblReportConfig where " & columnName & " = '" & Replace(criteria(index), "'", "''") & "'", handler.DbName(".")) Then
                If IsNothing(captions) Then
                    text = text & vbTab & criteria(index)
                Else
                    text = text & vbTab & captions(index)
                End If
            End If
        Next
        criteria = Nothing
        handler = Nothing
        result = text
        Return result
    End Function

    ''' <summary>
    ''' Builds a parenthesised OR list with one AccountName LIKE test per non-null detail in
    ''' tblReportConfig of the Reports database. Each pattern is "%\" followed by the detail, so it
    ''' matches names ending in a backslash and that detail. If no rows are found, the result is "
    ''' ()".
    ''' </summary>
    Private Function GetAccountCriteria() As String
        Dim rs As Object
        Dim conn As Object
        Dim criteria As String
        rs = CreateObject("ADODB.Recordset")
        conn = CreateObject("ADODB.Connection")
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_objDataHandler.DbName("Reports"))
        rs.Open("Select detail from tblReportConfig where detail is not null", conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        criteria = " ("
        Do While Not rs.EOF
            ' The IIf leaves out " or " only while criteria still equals the opening " (", which
            ' means only for the first term.
            criteria = criteria & IIf(criteria = " (", "", " or ") & "(AccountName like " & Quotes("%\" & rs.Fields("detail").Value) & ")"
            rs.MoveNext()
        Loop
        criteria = criteria & ")"
        GetAccountCriteria = criteria
        rs.Close()
        conn.Close()
        conn = Nothing
        rs = Nothing
    End Function

    ''' <summary>
    ''' Only Report114 needs criteria before collection.
    ''' </summary>
    Public Function IsCriteriaRequiredToCollect(ByVal strReportID As String) As Boolean
        Return strReportID = "Report114"
    End Function

    ''' <summary>
    ''' Returns True only for Report318, Report114, Report16 and Report17, judged from the current
    ''' tab.
    ''' </summary>
    Public Function MergeColumn2() As Boolean
        Dim result As Boolean
        Dim handler As DataHandler
        handler = m_objDataHandler
        Select Case Replace(handler.GStr_Tab, "Reports-", "")
            Case "Report318", "Report114", "Report16", "Report17"
                result = True
            Case Else
                result = False
        End Select
        handler = Nothing
        Return result
    End Function

    Private Sub ResetCounter()
        intTabIndex = 0
    End Sub
#End Region

#Region "Public Sub"


    ''' <summary>
    ''' Overwrites From with a FROM/WHERE clause for Report2, 3, 5, 6 or 7. Each clause keeps only
    ''' servers listed in tblReportConfig.detail1. Report3, 5 and 6 also keep only OS types listed
    ''' in Name, or those starting with "Error". On any other tab From is left as the caller passed
    ''' it.
    ''' </summary>
    Public Sub GetADFromQuery(ByRef From As String)
        If String.Equals(Replace(m_objDataHandler.GStr_Tab, "Reports-", ""), "Report2") Then
            From = ""
            From = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
                    " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
                    " And tblOSDetails.ServerName in " & _
                    " (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(m_objDataHandler.GStr_Tab, "Reports-", ""), "Report3") Then
            From = ""
            From = " From tblDomainMaster Where ServerName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null)" & _
                    " And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"
        ElseIf String.Equals(Replace(m_objDataHandler.GStr_Tab, "Reports-", ""), "Report5") Then
            From = ""
            From = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
                    " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
                    " And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblAppServers.ServerName in " & _
                    " (Select detail1 from tblReportConfig Where detail1 is not null)"

        ElseIf String.Equals(Replace(m_objDataHandler.GStr_Tab, "Reports-", ""), "Report6") Then
            From = ""
            From = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName " & _
                    " And tblService.ServerName = tblDomainMaster.ServerName" & _
                    " And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblService.ServerName in" & _
                    " (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(m_objDataHandler.GStr_Tab, "Reports-", ""), "Report7") Then
            From = ""
            ' Report7 also keeps only audit statuses listed in the detail column, but rows whose
            ' audit status or OS type starts with "Error" still pass.
            From = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName And" & _
                    " tblAudit.ServerName = tblDomainMaster.ServerName" & _
                    " And tblAudit.ServerName in (Select detail1 from tblReportConfig Where detail1 is not null) And" & _
                    " (Auditstatus in (Select detail from tblreportconfig where detail is not null) Or AuditStatus like 'Error%' or ostype like 'Error%') And" & _
                    " (OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"
        End If
    End Sub

    ''' <summary>
    ''' For each non-blank server, deletes rows from every table in Tables where DomainName is a
    ''' single space and ServerName matches, with ReportIDFilter appended. It also deletes status
    ''' rows whose ReportName starts with the report ID. Backslashes are stripped only for the
    ''' ServerName match: "\\SRV1" gives ServerName = Quotes("SRV1") but Src = Quotes("\\SRV1").
    ''' </summary>
    Public Sub DeleteShareCollection(ByVal varServers As Object(), ByVal strReportID As String)
        Dim serverIndex As Long
        Dim tableIndex As Long
        Dim criteria As String

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' And evaluates both sides, and IsArray(Nothing) is False, so a Nothing array
                ' simply skips the loop.
                If Not (IsNothing(varServers)) And IsArray(varServers) Then
                    For serverIndex = 0 To UBound(varServers)
                        If Trim(varServers(serverIndex)) <> "" Then
                            For tableIndex = 0 To UBound(Tables)
                                criteria = "DomainName = ' ' And ServerName = " & Quotes(Replace(varServers(serverIndex), "\", "")) _
                                & ReportIDFilter(strReportID)
                                ZapSQLTable(Tables(tableIndex), NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, criteria)
                                ' This sits inside the table loop, so the same tblStatus delete
                                ' runs once for each entry in Tables.
                                ZapSQLTable("tblStatus", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & Quotes(varServers(serverIndex)) & " And ReportName Like " & Quotes(strReportID & "%"))
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteShareCollection")
        End Try
    End Sub

    ''' <summary>
    ''' Domain version of DeleteShareCollection: rows are matched on DomainName instead of
    ''' ServerName. Status rows are removed from [BRtblStatus], a name with no timestamp prefix.
    ''' </summary>
    Public Sub DeleteDomainShareCollection(ByVal varServers() As Object, ByVal strReportID As String)
        Dim serverIndex As Long
        Dim tableIndex As Long
        Dim criteria As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not (IsNothing(varServers)) And IsArray(varServers) Then
                    For serverIndex = 0 To UBound(varServers)
                        If Trim(varServers(serverIndex)) <> "" Then
                            For tableIndex = 0 To UBound(Tables)
                                criteria = "DomainName = " & Quotes(Replace(varServers(serverIndex), "\", "")) & ReportIDFilter(strReportID)
                                ZapSQLTable(Tables(tableIndex), NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, criteria)
                                ZapSQLTable("[BRtblStatus]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & Quotes(varServers(serverIndex)) & " And ReportName Like " & Quotes(strReportID & "%"))
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteDomainShareCollection")
        End Try
    End Sub

    ''' <summary>
    ''' Per server, removes rows from the timestamp-prefixed tblShare where DomainName is a single
    ''' space and ServerName matches with backslashes removed. It also removes status rows whose Src
    ''' is the raw server string and whose ReportName starts with "Report16".
    ''' </summary>
    Public Sub DeleteShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)
        Dim serverIndex As Long
        Dim criteria As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not (IsNothing(varServers)) And IsArray(varServers) Then
                    For serverIndex = 0 To UBound(varServers)
                        If Trim(varServers(serverIndex)) <> "" Then
                            criteria = "DomainName = ' ' And ServerName = " & Quotes(Replace(varServers(serverIndex), "\", ""))
                            ZapSQLTable("[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, criteria)
                            ZapSQLTable("[" & m_objDataHandler.Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & Quotes(varServers(serverIndex)) & " And ReportName Like " & Quotes("Report16" & "%"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteShareSecurityData")
        End Try
    End Sub

    ''' <summary>
    ''' Same as DeleteShareSecurityData, but the tblShare rows are matched on DomainName, using the
    ''' entry with backslashes removed.
    ''' </summary>
    Public Sub DeleteDomainShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)
        Dim serverIndex As Long
        Dim criteria As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not (IsNothing(varServers)) And IsArray(varServers) Then
                    For serverIndex = 0 To UBound(varServers)
                        If Trim(varServers(serverIndex)) <> "" Then
                            criteria = "DomainName = " & Quotes(Replace(varServers(serverIndex), "\", ""))
                            ZapSQLTable("[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, criteria)
                            ZapSQLTable("[" & m_objDataHandler.Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & Quotes(varServers(serverIndex)) & " And ReportName Like " & Quotes("Report16" & "%"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Failures for one entry end the loop, so later domains in the array are not
            ' processed.
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "DeleteDomainShareSecurityData")
        End Try
    End Sub


#End Region

End Class
