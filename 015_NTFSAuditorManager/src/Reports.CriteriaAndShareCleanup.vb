' The Reports class builds report SQL from the entries in tblReportConfig, records finished
' reports in a status table, and deletes collected share and status rows for chosen servers or
' domains. Most routines read objDataHandler.GStr_Tab with the "Reports-" prefix removed, so the
' current tab must be set before they are called. ADConnectionManager.BackEndDatabase chooses
' between a Jet ADODB connection opened here and the shared OpenDBConnectionEx/CloseDBConnectionEx
' helpers. The delete routines act only when the backend is SQL Server. Errors in status writing
' and deletion are passed to WriteToLog and are not raised to the caller.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Reports

#Region "Report"

    ''//Set the TabIndex
    Private intTabIndex As Integer

    ''' <summary>
    ''' Returns True only when the ID is exactly "Report114", using a plain string comparison. Every
    ''' other ID, including Nothing or an empty string, gives False.
    ''' </summary>
    Public Function IsCriteriaRequiredToCollect(ByVal strReportID As String) As Boolean
        IsCriteriaRequiredToCollect = False

        If strReportID = "Report114" Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' A new ConnectionManager is created as a field initializer, so each Reports instance gets its
    ''' own one when it is constructed.
    ''' </summary>
    Private objConnectionMGR As New NTFSSecurityManagementSuiteCommon.ConnectionManager

    Private FCzop As String = String.Empty

    Private WsMNu As New System.Collections.Generic.List(Of String)
    Private cr As New System.Collections.Generic.List(Of String)

    Private cs As New System.Collections.Generic.List(Of String)
    Private kNPQXZ As New System.Collections.Generic.List(Of String)

    Private wc933 As String = String.Empty
    Private C6Ev5 As Boolean = False
    ''//Flag to indicate to load build in or report specific option in Lookup
    Private blnLoadBuiltinOption As Boolean = False
    Private cu As Boolean = False
    ''//Column index
    Private intColumnIndex As Integer = 0
    ''//Selected server list
    Private NKTM6Z As New System.Collections.Generic.List(Of String)

    ''//Connected servers
    Private P9cdAZ As New System.Collections.Generic.List(Of String)
    Private b660eZ As String = String.Empty
    Private da As String = String.Empty
    Private eTw13Z As Boolean = False
    Private TYRjlZ As Boolean = False
    Private iGEgCZ As Boolean = False
    Private db As Boolean = False
    Private dc As Boolean = False
    Private dd As Boolean = False
    Private de As Boolean = False
    Private BwPhVZ As Boolean = False
    Private df As Boolean = False
    Private Jze6mZ As Boolean = False
    Private CJ2Ih As Boolean = False
    Private dg As Boolean = False
    Private dh As Boolean = False
    Private dm As String = String.Empty

    ''' <summary>
    ''' Writes one row to the status table marking a report as done: the status is the literal 'D',
    ''' along with the source, report name and date. Under Access, varDBPath is used as the Jet data
    ''' source path. Under SQL Server, varDBPath is passed to OpenDBConnectionEx and nothing is
    ''' written if that call returns False.
    ''' </summary>
    Private Sub SetReportStatus(ByRef varSource As Object, ByRef strReportName As String, ByRef varDBPath As Object, Optional ByRef varExtra As Object = Nothing, Optional ByVal strReportDate As String = Nothing)
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strTemp As String
        Dim strReport As String = String.Empty
        strTemp = String.Empty

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & varDBPath)
                strReport = strReportName
                ' Each value has its single quotes doubled so it stays inside its SQL string
                ' literal; for example, a source written O'Neil is sent as O''Neil.
                ' adExecuteNoRecords tells ADO that no recordset needs to be built for the insert.
                objConn.Execute("insert into tblstatus ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(Convert.ToString(varSource), "'", "''") & "','" & Replace(strReport, "'", "''") & "','D','" & Replace(strReportDate, "'", "''") & "')", , adExecuteNoRecords)
                objConn.Close()
                objConn = Nothing
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(objConn, varDBPath) Then
                    strReport = strReportName
                    ' The SQL Server table name is the GetSQLTablesName prefix, then
                    ' Gstr_TableTimeStamp, then "tblstatus", all in brackets. Each timestamp
                    ' therefore writes to its own status table.
                    objConn.Execute("insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblstatus] ([Src], [ReportName], [ReportStatus],[ReportDate]) values('" & Replace(Convert.ToString(varSource), "'", "''") & "','" & Replace(strReport, "'", "''") & "','D','" & Replace(strReportDate, "'", "''") & "')", , adExecuteNoRecords)
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(objConn)
                End If
            End If
        Catch ex As Exception
            ' The log entry is labelled "SetStatus", not with this method's name, so search the
            ' log for that label.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Auditor-modglob", "SetStatus")
        Finally
            ' Under SQL Server, CloseDBConnectionEx runs here on every path. That includes after
            ' the close inside the Try block and after OpenDBConnectionEx has failed. Under
            ' Access, this only drops the reference.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = Nothing
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(objConn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns strFields with one bracketed column added for each criterion that exists in
    ''' tblReportConfig. Tabs Report1 and Report2 match GetCriteria1 against the Name column, and
    ''' tabs Report5 and Report6 match GetCriteria2 against the Detail column. For example, with
    ''' strFields "ServerName", criteria {"A","B"}, and only B stored, the result is "ServerName,
    ''' [B]".
    ''' </summary>
    Private Function AppendCriteriaColumns(ByRef strFields As String, Optional ByRef varCaptions As Object = Nothing) As String
        Dim intIndex As Short
        Dim arrCriteria() As String = Nothing
        Dim strColumn As String
        Dim strResult As String
        Dim strTab As String = ""
        strResult = ""
        strColumn = ""
        strResult = strFields
        With objDataHandler
            ' Strips the "Reports-" prefix so that a tab such as "Reports-Report5" matches the
            ' bare report IDs in the cases below.
            strTab = Replace(.GStr_Tab, "Reports-", "")
            Select Case strTab
                Case "Report1", "Report2"
                    arrCriteria = VB6.CopyArray(GetCriteria1)
                    strColumn = "Name"
                Case "Report5", "Report6"
                    arrCriteria = VB6.CopyArray(GetCriteria2)
                    strColumn = "Detail"
            End Select
            ' Only the four tabs above give arrCriteria a value for this loop to walk.
            For intIndex = 0 To UBound(arrCriteria)
                ' Runs one HasData lookup per criterion against the database that DbName(".")
                ' returns. A criterion is added only when at least one config row holds that exact
                ' value.
                If HasData("Select " & strColumn & " from tblReportConfig where " & strColumn & " = '" & Replace(arrCriteria(intIndex), "'", "''") & "'", .DbName(".")) Then
                    If IsNothing(varCaptions) Then
                        strResult = strResult & ", [" & arrCriteria(intIndex) & "]"
                    Else
                        ' varCaptions is read at the same index as arrCriteria, so it must have at
                        ' least as many entries as the criteria array. When it is given, its
                        ' caption is put in brackets instead of the raw criterion text.
                        strResult = strResult & ", [" & varCaptions(intIndex) & "]"
                    End If
                End If
            Next intIndex
        End With
        arrCriteria = Nothing
        AppendCriteriaColumns = strResult
    End Function

    ''' <summary>
    ''' Uses the same tab selection and config check as AppendCriteriaColumns but adds tab-separated
    ''' plain text. Called with the same captions, the two functions produce a header line that
    ''' matches the column list entry for entry. For example, "Server" with stored criterion B gives
    ''' "Server" &amp; vbTab &amp; "B".
    ''' </summary>
    Private Function AppendCriteriaHeaders(ByRef strFields As String, Optional ByRef varCaptions As Object = Nothing) As String
        Dim intIndex As Short
        Dim arrCriteria() As String = Nothing
        Dim strColumn As String = String.Empty
        Dim strResult As String = String.Empty
        strResult = strFields
        Dim strTab As String
        With objDataHandler
            strTab = Replace(.GStr_Tab, "Reports-", "")
            Select Case strTab
                Case "Report1", "Report2"
                    arrCriteria = VB6.CopyArray(GetCriteria1)
                    strColumn = "Name"
                Case "Report5", "Report6"
                    arrCriteria = VB6.CopyArray(GetCriteria2)
                    strColumn = "Detail"
            End Select
            For intIndex = 0 To UBound(arrCriteria)
                If HasData("Select " & strColumn & " from tblReportConfig where " & strColumn & " = '" & Replace(arrCriteria(intIndex), "'", "''") & "'", .DbName(".")) Then
                    If IsNothing(varCaptions) Then
                        strResult = strResult & vbTab & arrCriteria(intIndex)
                    Else
                        strResult = strResult & vbTab & varCaptions(intIndex)
                    End If
                End If
            Next intIndex
            arrCriteria = Nothing
        End With
        AppendCriteriaHeaders = strResult
    End Function

    ''//Function to retrieve the Filter condition to retrieve the records from the selected reports
    Private Function GetAccountFilter() As String
        ' Opens the database that DbName("Reports") returns through Jet and reads every non-null
        ' detail value with a forward-only, read-only cursor. It ORs together one AccountName LIKE
        ' test per value, and the whole condition is wrapped in parentheses. If no detail values
        ' exist, the result is " ()".
        Dim rsConfig As Object = CreateObject("ADODB.Recordset")
        Dim objConn As Object = CreateObject("ADODB.Connection")
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objDataHandler.DbName("Reports"))
        rsConfig.Open("Select detail from tblReportConfig where detail is not null", objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        Dim strFilter As String = " ("
        Do Until rsConfig.EOF
            ' The IIf checks whether the filter is still the bare " (" so that the first test gets
            ' no leading " or ". The pattern %\value matches any account name ending in a
            ' backslash followed by that value, whatever text comes before the backslash.
            strFilter &= IIf(strFilter = " (", "", " or ") & "(AccountName like " & Quotes("%\" & rsConfig("detail").Value) & ")"
            rsConfig.MoveNext()
        Loop
        strFilter &= ")"
        GetAccountFilter = strFilter
        ' The recordset and connection are closed only after the loop has finished.
        rsConfig.Close()
        objConn.Close()
        objConn = Nothing
        rsConfig = Nothing
    End Function


    ''' <summary>
    ''' Returns True when the current tab is Report16, Report114, Report17 or Report318, and False
    ''' for every other tab.
    ''' </summary>
    Public Function MergeColumn2() As Boolean
        With objDataHandler
            Select Case Replace(.GStr_Tab, "Reports-", "")
                Case "Report16", "Report114", "Report17", "Report318"
                    Return True
                Case Else
                    Return False
            End Select
        End With
    End Function

    ''' <summary>
    ''' Resets the tab index to zero. The constructor calls this so each new instance starts from
    ''' the first tab.
    ''' </summary>
    Private Sub InitializeVariables()
        intTabIndex = 0
    End Sub

    Public Sub New()
        InitializeVariables()
    End Sub

#Region "v3.4 related"

    ''------------------------------------------------------------------------------------------------------------------
    '' Routine Name : GetADFromQuery
    '' Input Parameter :
    '' Output Parameter :
    '' Global variables used : None
    '' Functions Used :
    '' Purpose of the routine: Builds the From Query for AD.
    ''------------------------------------------------------------------------------------------------------------------

    Public Sub GetADFromQuery(ByRef From As String)
        ' Sets From to a FROM/WHERE fragment for tabs Report2, Report3, Report5, Report6 and
        ' Report7. On any other tab, the caller's From value is left as it was. Every fragment
        ' limits servers to the detail1 values in tblReportConfig. Where a detail table is joined
        ' to tblDomainMaster, it is joined on both DomainName and ServerName.
        If String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report2") Then
            From = ""
            From = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
            " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
            " And tblOSDetails.ServerName in " & _
            " (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report3") Then
            From = ""
            ' For Report3, rows are kept if OSType is one of the configured names, and also if
            ' OSType starts with "Error". Failed collections therefore still appear in the report.
            From = " From tblDomainMaster Where ServerName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null) " & _
                    "And ( OSType in (select name from tblReportConfig where name is not null) " & _
                    "or OSType like 'Error%')"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report5") Then
            From = ""
            ' The OSType check is in parentheses so that its OR does not override the ANDed join
            ' and server conditions. The Report6 fragment below follows the same pattern.
            From = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
            " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
            " And ( OSType in (Select Name from tblReportConfig Where Name is not null)" & _
            " or OSType like 'Error%')" & _
            " And tblAppServers.ServerName in " & _
            " (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report6") Then
            From = ""
            From = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName " & _
            " And tblService.ServerName = tblDomainMaster.ServerName" & _
            " And ( OSType in (Select Name from tblReportConfig Where Name is not null)" & _
            " or OSType like 'Error%')" & _
            " And tblService.ServerName in" & _
            " (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report7") Then
            From = ""
            ' For Report7, audit status must be one of the configured detail values, unless
            ' AuditStatus or OSType starts with "Error". OSType must be one of the configured
            ' names, unless it starts with "Error".
            From = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName" & _
            " And tblAudit.ServerName = tblDomainMaster.ServerName" & _
            " And tblAudit.ServerName in" & _
            " (Select detail1 from tblReportConfig Where detail1 is not null)" & _
            " And (Auditstatus in (Select detail from tblreportconfig where detail is not null)" & _
            " Or AuditStatus like 'Error%' or ostype like 'Error%')" & _
            " And (OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"
        End If
    End Sub

#End Region


    ''------------------------------------------------------------------------------------------------------------------
    '' Routine Name : DeleteShareCollection
    '' Input Parameter : Object of Selected server , Report time stamp
    '' Output Parameter :
    '' Global variables used : None
    '' Functions Used :
    '' Purpose of the routine: To delete the share and Status information of server specified
    ''------------------------------------------------------------------------------------------------------------------
    Public Sub DeleteShareCollection(ByVal varServers() As Object, ByVal strReportID As String)
        ' SQL Server only. For each non-blank server, deletes the matching rows from every table
        ' in Tables, limited to rows whose DomainName is a single space and narrowed by
        ' ReportIdCondition. It also deletes BRtblStatus rows whose Src equals the server and
        ' whose ReportName starts with strReportID.
        Dim lngCount As Long
        Dim lngShareCount As Long
        Dim strCriteria As String
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' IsArray returns False for Nothing, so a missing array skips the loop. VB's And
                ' evaluates both operands.
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    For lngCount = 0 To UBound(varServers)
                        If Not Trim$(varServers(lngCount)) = "" Then
                            For lngShareCount = 0 To UBound(Tables)
                                ' Backslashes are removed before the server name is compared, so
                                ' "\\SRV01" is matched as SRV01. The BRtblStatus delete below
                                ' quotes the original value, with its backslashes kept.
                                strCriteria = ("DomainName = ' ' And ServerName = " & Quotes(Replace$(varServers(lngCount), "\", "")) & ReportIdCondition(strReportID))
                                ZapSQLTable(Tables(lngShareCount), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), strCriteria)
                                ' This status delete sits inside the table loop, so it runs once
                                ' for each entry in Tables.
                                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(varServers(lngCount)) & " And ReportName Like " & Quotes(strReportID & "%"))
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure ends the whole loop at that point, so servers later in the array are not
            ' processed.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Auditor-modglob", "DeleteShareCollection")
        End Try
    End Sub

    ''------------------------------------------------------------------------------------------------------------------
    '' Routine Name : DeleteDomainShareCollection
    '' Input Parameter :  Selected domain ,Report time stamp
    '' Output Parameter :
    '' Global variables used : None
    '' Functions Used :
    '' Purpose of the routine: To delete the share and Status information of server specified
    ''------------------------------------------------------------------------------------------------------------------
    Public Sub DeleteDomainShareCollection(ByVal varServers() As Object, ByVal strReportID As String)

        Dim lngCount As Long
        Dim lngShareCount As Long
        Dim strCriteria As String
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    For lngCount = 0 To UBound(varServers)
                        If Not Trim$(varServers(lngCount)) = "" Then
                            For lngShareCount = 0 To UBound(Tables)
                                ' This is the domain variant: the array entries are treated as
                                ' domain names, with backslashes removed, and matched against
                                ' DomainName. ReportIdCondition is still appended to the criteria.
                                strCriteria = ("DomainName = " & Quotes(Replace$(varServers(lngCount), "\", "")) & ReportIdCondition(strReportID))
                                ZapSQLTable(Tables(lngShareCount), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), strCriteria)
                                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(varServers(lngCount)) & " And ReportName Like " & Quotes(strReportID & "%"))
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' A failure here also stops processing of the remaining domains.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Auditor-modglob", "DeleteDomainShareCollection")
        End Try

    End Sub


    ''------------------------------------------------------------------------------------------------------------------
    '' Routine Name : DeleteShareSecurityData
    '' Input Parameter : Object of Selected server , Report time stamp
    '' Output Parameter :
    '' Global variables used : None
    '' Functions Used :
    '' Purpose of the routine: To delete the share and Status information of server specified
    ''------------------------------------------------------------------------------------------------------------------

    Public Sub DeleteShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)

        Dim lngCount As Long
        Dim strWkgGrpCriteria As String

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    For lngCount = 0 To UBound(varServers)
                        If Not Trim$(varServers(lngCount)) = "" Then
                            ' Matches rows whose DomainName is a single space and whose ServerName
                            ' equals the entry with backslashes removed.
                            strWkgGrpCriteria = ("DomainName = ' ' And ServerName = " & Quotes(Replace$(varServers(lngCount), "\", "")))
                            ' Targets the tblShare table for the current Gstr_TableTimeStamp, so
                            ' rows from other timestamps stay untouched.
                            ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), strWkgGrpCriteria)
                            ' Status rows are matched on the unstripped entry and on a ReportName
                            ' that starts with the fixed prefix "Report16".
                            ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(varServers(lngCount)) & " And ReportName Like " & Quotes("Report16%"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Auditor-modglob", "DeleteShareSecurityData")
        End Try
    End Sub


    ''------------------------------------------------------------------------------------------------------------------
    '' Routine Name : DeleteDomainShareSecurityData
    '' Input Parameter : Object of Selected Domain , Report time stamp
    '' Output Parameter :
    '' Global variables used : None
    '' Functions Used :
    '' Purpose of the routine: To delete the share and Status information of domain specified
    ''------------------------------------------------------------------------------------------------------------------

    Public Sub DeleteDomainShareSecurityData(ByVal varServers() As Object, ByVal strReportID As String)
        Dim lngCount As Long

        Dim strDomCriteria As String

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    For lngCount = 0 To UBound(varServers)
                        If Not Trim$(varServers(lngCount)) = "" Then
                            ' This is the domain variant of the share cleanup: it deletes tblShare
                            ' rows for the whole domain, whatever their ServerName.
                            strDomCriteria = ("DomainName = " & Quotes(Replace$(varServers(lngCount), "\", "")))
                            ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), strDomCriteria)
                            ' As in the server variant, status rows are matched on the raw entry
                            ' and on ReportName starting with "Report16".
                            ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(varServers(lngCount)) & " And ReportName Like " & Quotes("Report16%"))
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' Any error stops the loop, so domains after the failing one are not cleaned.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Auditor-modglob", "DeleteDomainShareSecurityData")
        End Try

    End Sub

#End Region


End Class
