' Collects the built-in domain, server and account reports into the report tables, and answers
' per-report questions for the grid and the selection UI: column headers, which lists must be
' chosen, whether a second criterion is needed, and whether the report covers domains only.
' CollectBuiltinReports first clears earlier rows for the chosen sources when a rerun is forced.
' It then hands the shares reports and the DAC report to their own collectors. The remaining
' reports go to late-bound COM report objects. Sources are collected only when tblStatus has no
' row for them, and each collected source then gets a status row, so deleting those rows is what
' forces a fresh collection.
Imports NTFSSecurityManagementSuiteCommon
Imports System
Imports NTFSAuditorDataCom
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class Reports


    ''' <summary>
    ''' Returns a tab-delimited list of column titles, each title preceded by a tab, for the report
    ''' named by the current tab. Unknown reports get an empty string.
    ''' </summary>
    Public ReadOnly Property GetGridHeader() As String
        Get
            Dim ReportHeader As String
            Dim strGridHeaderOptions() As String
            ' GStr_Tab carries a "Reports-" prefix, which is removed so that, for example,
            ' "Reports-Report3" matches Case "Report3".
            Select Case Replace(objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report1"
                    ReportHeader = ApplyTranslationByChecking("	Domain Name	Domain Name(T)")
                Case "Report2"
                    strGridHeaderOptions = New String() {"OS Type", "Server Type", "Service Pack", "Build Number"}
                    ' For some reports the extra column titles go to ApplyTranslationByChecking as
                    ' a separate array rather than being written into the header string.
                    ReportHeader = ApplyTranslationByChecking("	Domain	Server Name", strGridHeaderOptions)
                    Erase strGridHeaderOptions
                Case "Report3"
                    ReportHeader = "	Domain	Server Name	OS Type"
                Case "Report4"
                    ReportHeader = "	Domain	DC Name	DC Type	OS Type"
                Case "Report5"
                    ' New String(3) makes a four-element array (bounds 0 to 3), so the fourth
                    ' entry is Nothing.
                    strGridHeaderOptions = New String(3) {"IIS Server", "Exchange Server", "SQL Server", Nothing}
                    ReportHeader = ApplyTranslationByChecking("	Domain	Server Name	OS Type", strGridHeaderOptions)
                    Erase strGridHeaderOptions
                Case "Report6"
                    strGridHeaderOptions = New String() {"TCP/IP Service", "TELNET Service", "FTP Service"}
                    ReportHeader = ApplyTranslationByChecking("	Domain	Server Name	OS Type", strGridHeaderOptions)
                    Erase strGridHeaderOptions
                Case "Report7"
                    ReportHeader = "	Domain	Server Name	OS Type	Audit Enabled"
                Case "Report9"
                    ReportHeader = "	Domain/Server	User Name	Description"
                Case "Report11", "Report12", "Report13"
                    ReportHeader = "	Domain/Server	User Name	Description	Status"
                Case "Report10", "Report8"
                    ReportHeader = "	Domain/Server	Account Name	Description"
                Case "Report114"
                    ReportHeader = "	Domain/Server	Group Name	Member Name	Member Type"
                Case "Report15"
                    ReportHeader = "	Domain/Server	Account Name	Type	Privilege"
                Case "Report16"
                    ReportHeader = "	Domain/Server	Share Name	Path	maximum uses	Comment"
                Case "Report17"
                    ReportHeader = "	Domain/Server	Share Name	Path	User Name	Access Type	Security	maximum uses	Comment"
                Case "Report304"
                    ReportHeader = "	Domain/Server	Task Name	Application	Run As	Schedule Description	Status"
                Case "Report305"
                    ReportHeader = "	Domain/Server	Application Name	Version	Path	Installed Date"
                Case "Report318"
                    ReportHeader = "	Privilege	Domain/Server	Account Name"
                Case Else
                    ReportHeader = ""
            End Select
            GetGridHeader = ReportHeader
        End Get
    End Property

    ''' <summary>
    ''' True only for the four account-and-share reports 222 to 225. Every other id, including an
    ''' empty one, gives False.
    ''' </summary>
    Public Function IsUsersListSelectionRequired(ByVal strReportID As String) As Boolean
        IsUsersListSelectionRequired = strReportID = "Report222" Or strReportID = "Report223" Or
                                        strReportID = "Report224" Or strReportID = "Report225"
    End Function

    ''' <summary>
    ''' The Or operators evaluate every comparison, and the result is True when the id equals any of
    ''' the eleven listed ids.
    ''' </summary>
    Public Function IsSharesListSelectionRequired(ByVal strReportID As String) As Boolean
        IsSharesListSelectionRequired = strReportID = "Report222" Or strReportID = "Report223" Or
                                           strReportID = "Report211" Or strReportID = "Report212" Or
                                            strReportID = "Report213" Or strReportID = "Report214" Or
                                           strReportID = "Report215" Or strReportID = "Report210" Or
                                           strReportID = "Report224" Or strReportID = "Report225" Or
                                           strReportID = "Report219"
    End Function

    ''' <summary>
    ''' Same test as IsUsersListSelectionRequired, but for the security-vulnerability report ids.
    ''' </summary>
    Public Function IsUsersListSelectionRequiredForSecurityVulnerabilities(ByVal strReportID As String) As Boolean
        IsUsersListSelectionRequiredForSecurityVulnerabilities = strReportID = "Report231" Or strReportID = "Report235" Or
                                     strReportID = "Report236" Or strReportID = "Report238"

    End Function
    Public Function IsSharesListSelectionRequiredForSecurityVulnerabilities(ByVal strReportID As String) As Boolean
        IsSharesListSelectionRequiredForSecurityVulnerabilities = strReportID = "Report231" Or strReportID = "Report232" Or
                                 strReportID = "Report233" Or strReportID = "Report234" Or
                                 strReportID = "Report235" Or strReportID = "Report236" Or
                                 strReportID = "Report237" Or strReportID = "Report238" Or
                                 strReportID = "Report239" Or strReportID = "Report240"

    End Function
    'Criteria 2 Is Required To Specify The Operation '?','contains','Like'
    Public Function IsCriteria2Required(ByVal strReportID As String) As Boolean
        Dim lbCriteria2 As Boolean
        ' Negated list: any id not named here, including unknown ids, needs the second criterion.
        ' For example, "Report4" gives True and "Report16" gives False.
        lbCriteria2 = Not (strReportID = "Report1" Or strReportID = "Report2" Or strReportID = "Report3" Or
                           strReportID = "Report8" Or
                           strReportID = "Report9" Or strReportID = "Report10" Or strReportID = "Report16" Or
                           strReportID = "Report17" Or
                           strReportID = "Report301" Or strReportID = "Report302" Or strReportID = "Report303" Or
                           strReportID = "Report300" Or
                           strReportID = "Report301" Or strReportID = "Report318" Or
                           strReportID = "Report222" Or strReportID = "Report211" Or strReportID = "Report223" Or
                           strReportID = "Report212" Or strReportID = "Report214" Or
                           strReportID = "Report215" Or strReportID = "Report210" Or strReportID = "Report224" Or strReportID = "Report225" Or strReportID = "Report219")

        IsCriteria2Required = lbCriteria2
    End Function


    ''' <summary>
    ''' Reports 1 to 7 describe domains and their servers, which matches the domain-only collection
    ''' paths in CollectBuiltinReports.
    ''' </summary>
    Public Function IsOnlyDomainReport(ByRef strReportID As String) As Boolean
        IsOnlyDomainReport = strReportID = "Report1" Or strReportID = "Report2" Or
                             strReportID = "Report3" Or strReportID = "Report4" Or
                              strReportID = "Report5" Or strReportID = "Report6" Or
                               strReportID = "Report7"
    End Function

    ''' <summary>
    ''' Builds the extra filter appended to a flush condition. For the user and group reports it
    ''' limits the delete to rows of this ReportID, so flushing "Report9" for a server leaves rows
    ''' of Report10 in the same table. Other ids get an empty string, so every row for the server is
    ''' removed.
    ''' </summary>
    Private Function AddConditionToFlushTable(ByRef strReportID As String) As String
        Dim strTemp As String = ""
        Select Case strReportID
            Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15"
                strTemp = " And ReportID = " & mGlob.Quotes(strReportID)
        End Select
        AddConditionToFlushTable = strTemp
    End Function


#Region "CollectBuiltinReports Function will collect all built in reports "
    ''' <summary>
    ''' Arrays arrive as late-bound Objects, may be Nothing, and blank entries are skipped
    ''' throughout. The server arrays and the domain arrays are read in separate passes.
    ''' </summary>
    Public Sub CollectBuiltinReports(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, _
                                Optional ByRef varDomainsUserName As Object = Nothing, Optional ByRef VarDomainPassword As Object = Nothing, _
                                    Optional ByRef varServers As Object = Nothing, Optional ByRef varServerUserName As Object = Nothing, Optional ByRef VarServerPassword As Object = Nothing)

        Dim intCtr As Short
        Dim aryTemp() As Object = Nothing
        Dim intErrCount As Short
        Dim bClassObj As BuiltinReports
        Dim strSQL As String
        Dim intReportValidationCtr As Short, intNoDomains As Short, B As Short
        Dim strNowString As String, strFileServerName As String

        ' A cloned copy of Tables. The Report217 path reads its first two entries, so Tables needs
        ' at least two names for that report.
        Dim strTables() As String
        Dim B114_varDomains(), B114_varDomainsUserName(), B114_VarDomainPassword() As Object
        ' From here on, a failing statement is passed over and execution continues with the next
        ' one, so a failed delete or COM call does not stop the remaining sources.
        On Error Resume Next
        strTables = DirectCast(Tables.Clone(), String())
        ' The grid loses its columns before collection, so the caller has to rebuild them, for
        ' example from GetGridHeader.
        objDataHandler.GGrid.ColumnCount = 0
        intReportValidationCtr = 0
        intErrCount = 0
        ' Report114 and Report217 skip the per-source flush; Report217 instead empties its two
        ' tables completely below.
        If Not (strReportID = "Report114" Or strReportID = "Report217") Then
            ' Old rows are removed only when a rerun is forced. Otherwise the status check further
            ' down already skips sources that have been collected.
            If ABForced Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        For intCtr = 0 To UBound(varServers)
                            If Not Trim(varServers(intCtr)) = "" Then
                                For B = 0 To UBound(Tables) ' MDB Tables
                                    strFileServerName = String.Empty
                                    strFileServerName = varServers(intCtr)
                                    ' Normalises a UNC source. "\\FS01" becomes "FS01", and the
                                    ' Replace on the next statement removes any remaining
                                    ' backslashes, so the stored ServerName has none.
                                    If strFileServerName.StartsWith("\\") Then
                                        strFileServerName = strFileServerName.Replace("\\", "").Trim
                                    End If
                                    ' Server-level rows are stored with a single-space DomainName,
                                    ' so this condition targets only rows collected from that
                                    ' server.
                                    strSQL = "DomainName = ' ' And ServerName = " & mGlob.Quotes(Replace(strFileServerName, "\", "")) & AddConditionToFlushTable(strReportID)

                                    mGlob.Zap(Tables(B), objDataHandler.DbName("."), strSQL)
                                    ' The status delete uses the source string as given, not the
                                    ' stripped name, because tblStatus is looked up by that same
                                    ' raw Src further down. Removing these rows is what makes the
                                    ' source count as uncollected again.
                                    mGlob.Zap("tblStatus", objDataHandler.DbName("."), "Src=" & mGlob.Quotes(varServers(intCtr)) & " And ReportName Like " & mGlob.Quotes(strReportID + "%"))
                                Next
                            End If
                        Next intCtr
                    End If

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        For intCtr = 0 To UBound(varServers)
                            If Not Trim(varServers(intCtr)) = "" Then
                                For B = 0 To UBound(Tables)
                                    strFileServerName = String.Empty
                                    strFileServerName = varServers(intCtr)
                                    If strFileServerName.StartsWith("\\") Then
                                        strFileServerName = strFileServerName.Replace("\\", "").Trim
                                    End If
                                    strSQL = "DomainName = ' ' And ServerName = " & mGlob.Quotes(Replace(strFileServerName, "\", "")) & AddConditionToFlushTable(strReportID)

                                    ' Same flush as the Access branch, run against the SQL Server
                                    ' database, where the status table name carries the configured
                                    ' table prefix.
                                    mGlob.ZapSQLTable(Tables(B), ADConnectionManager.GetSQLDBName(), strSQL)

                                    mGlob.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() & "BRtblStatus]", ADConnectionManager.GetSQLDBName(), "Src=" & mGlob.Quotes(varServers(intCtr)) & " And ReportName Like " & mGlob.Quotes(strReportID + "%"))
                                Next
                            End If
                        Next intCtr
                    ElseIf Not IsNothing(varDomains) And IsArray(varDomains) Then
                        ' Domain sources are flushed only on SQL Server and only when no server
                        ' array was passed.
                        DeleteDomainShareCollection(varDomains, strReportID)
                    End If
                End If
            End If
        ElseIf strReportID = "Report217" Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' An empty condition empties the whole table in the Access file before the DAC
                ' report refills it.
                mGlob.Zap(strTables(0), mGlob.CurrentPath("NTFSSABR.ark", True), "")
                mGlob.Zap(strTables(1), mGlob.CurrentPath("NTFSSABR.ark", True), "")
            Else
                ' On SQL Server the table is qualified with the database name and the dbo schema.
                mGlob.ZapSQLTable("[" + ADConnectionManager.GetSQLDBName() & "].dbo." + strTables(0), ADConnectionManager.GetSQLDBName(), "")
                mGlob.ZapSQLTable("[" + ADConnectionManager.GetSQLDBName() & "].dbo." + strTables(1), ADConnectionManager.GetSQLDBName(), "")
            End If
        End If

        If strReportID = "Report16" Or strReportID = "Report17" Then
            strNowString = String.Empty
            ' Timestamp text with a leading space, built from today's date and the current time,
            ' for the shares collector.
            strNowString = Support.Format(Today, " dd mmm yyyy") & " " & TimeOfDay()
            mGlob.LockWindowUpdate(0)
            ' Shares reports are fully handled by CollectShares. The Exit Sub means they neither
            ' get status rows nor go through the error tally below.
            CollectShares(strReportID, WndHandle, strNowString, varDomains, varServers, varDomainsUserName, VarDomainPassword, varServerUserName, VarServerPassword)
            Exit Sub
        ElseIf strReportID = "Report217" Then
            ' The DAC report object gets the paths, connection, log file and option flags before
            ' GetDACpoliciesandRules runs, because that call reads them.
            bClassObj = New BuiltinReports
            bClassObj.AppPath = mGlob.GStr_AppPath
            bClassObj.ReportId = strReportID
            bClassObj.ConnectionMGRObject = objConnectionMGR
            bClassObj.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            bClassObj.MainWindowHandle = PermissionsReportFolderNameWindowHandle
            bClassObj.TimeStampName = objDataHandler.Gstr_TableTimeStamp
            bClassObj.IncludeErrorDetails = IncludeErrorDetails
            bClassObj.IncludeMembership = IncludeMembership
            bClassObj.IncludeSID = IncludeSID
            bClassObj.ExcludeInheritance = ExcludeInheritance
            bClassObj.ValidatorInfo = ValidatorInfo

            ' Any non-zero handle counts as True and selects interactive mode with the form's text
            ' boxes and cancel control. A zero handle selects the export text boxes instead.
            If WndHandle Then
                bClassObj.IsInteractive = "Y"
                bClassObj.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                bClassObj.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                bClassObj.PermissionReportCancel = PermissionReportCancel
            Else
                bClassObj.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                bClassObj.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                bClassObj.IsInteractive = "N"
            End If
            bClassObj.IsDACReport = True
            ' After this call the sub carries on. Because no COM report object is created for
            ' Report217, only the error tally below still applies.
            bClassObj.GetDACpoliciesandRules(strReportID, WndHandle, strTables(0), strTables(1), varDomains, varServers, Nothing, Nothing, Nothing, Nothing)
        End If

        ' The domain, server and account reports are collected by the auditor's report components,
        ' as the manager's twin (019 Reports.Collect) calls them, for the sources with no status row
        ' of the report yet, which then get one; in AD enumeration a server entry is "DOMAIN\SERVER".
        Dim mHDb As Object = Nothing
        ' lstServers and lstDomains hold only the sources without a status row, while strADServers
        ' and strADDomains hold parallel entries split from "DOMAIN\SERVER" names.
        Dim lstServers As New List(Of Object), lstDomains As New List(Of Object)
        Dim strADServers As New List(Of Object), strADDomains As New List(Of Object)
        For Each varSource As Object In IIf(IsArray(varServers), varServers, New Object() {})
            ' The status row is checked before collection, so sources already collected are
            ' skipped unless a forced flush removed their rows.
            If Trim(varSource) <> "" AndAlso Not mGlob.HasData("Select ReportStatus from tblStatus Where Src=" & mGlob.Quotes(varSource) & "And ReportName=" & mGlob.Quotes(strReportID), objDataHandler.DbName(".")) Then lstServers.Add(varSource)
            ' Example: "CORP\FS01" adds "\\FS01" to strADServers and "CORP" to strADDomains at the
            ' same index. These entries are added whether or not a status row exists.
            If EnumMode = 1 And InStr(varSource, "\") Then strADServers.Add("\\" & Mid(varSource, InStr(varSource, "\") + 1)) : strADDomains.Add(Mid(varSource, 1, InStr(varSource, "\") - 1))
        Next
        For Each varSource As Object In IIf(IsArray(varDomains), varDomains, New Object() {})
            If Trim(varSource) <> "" AndAlso Not mGlob.HasData("Select ReportStatus from tblStatus Where Src=" & mGlob.Quotes(varSource) & "And ReportName=" & mGlob.Quotes(strReportID), objDataHandler.DbName(".")) Then lstDomains.Add(varSource)
        Next
        Dim varServerList() As Object = lstServers.ToArray(), varDomainList() As Object = lstDomains.ToArray()
        ' Reports not listed here, such as Report114 or Report217, leave mHDb as Nothing, so the
        ' whole collection block is skipped for them.
        Select Case strReportID
            Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
            Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report15"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                ' The users-and-groups object serves several reports, so it needs the id to know
                ' which one it is filling.
                mHDb.ReportID = strReportID
        End Select
        If Not IsNothing(mHDb) Then
            mHDb.WndHandle = WndHandle
            mHDb.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            ' The report objects write into the local database file named here.
            mHDb.DBFileName = objDataHandler.DbName(".")
            Select Case strReportID
                Case "Report1"
                    If lstDomains.Count > 0 Then mHDb.GetTrustDetails(varDomainList)
                Case "Report2"
                    ' The AD methods take the server and domain arrays as index-aligned pairs.
                    ' Their third argument is False for every report here.
                    If strADServers.Count > 0 Then mHDb.GetADHostInfo(strADServers.ToArray(), strADDomains.ToArray(), False)
                    If lstDomains.Count > 0 Then mHDb.GetHostsInfo(varDomainList)
                Case "Report3"
                    If strADServers.Count > 0 Then mHDb.GetADOSType(strADServers.ToArray(), strADDomains.ToArray(), False)
                    If lstDomains.Count > 0 Then mHDb.GetOSType(varDomainList)
                Case "Report4"
                    If lstDomains.Count > 0 Then mHDb.GetDomainInfo(varDomainList)
                Case "Report5"
                    If strADServers.Count > 0 Then mHDb.GetADApplicationServers(strADServers.ToArray(), strADDomains.ToArray(), False)
                    If lstDomains.Count > 0 Then mHDb.GetApplicationServers(varDomainList)
                Case "Report6"
                    If strADServers.Count > 0 Then mHDb.GetADServiceInfo(strADServers.ToArray(), strADDomains.ToArray(), False)
                    If lstDomains.Count > 0 Then mHDb.GetServiceInfo(varDomainList)
                Case "Report7"
                    If strADServers.Count > 0 Then mHDb.GetADAuditStatus(strADServers.ToArray(), strADDomains.ToArray(), False)
                    If lstDomains.Count > 0 Then mHDb.GetAuditStatus(varDomainList)
                Case "Report8", "Report9", "Report11", "Report12"
                    ' The second argument marks the kind of source: False for the server list and
                    ' True for the domain list.
                    If lstServers.Count > 0 Then mHDb.GetServerUsers(varServerList, False)
                    If lstDomains.Count > 0 Then mHDb.GetServerUsers(varDomainList, True)
                    ' Report8 lists both accounts and groups, so groups are collected in addition
                    ' to users.
                    If strReportID = "Report8" And lstServers.Count > 0 Then mHDb.GetServerGroups(varServerList, False)
                    If strReportID = "Report8" And lstDomains.Count > 0 Then mHDb.GetServerGroups(varDomainList, True)
                Case "Report10"
                    If lstServers.Count > 0 Then mHDb.GetServerGroups(varServerList, False)
                    If lstDomains.Count > 0 Then mHDb.GetServerGroups(varDomainList, True)
                Case "Report13"
                    If lstServers.Count > 0 Then mHDb.GetPasswordSettings(varServerList, False)
                    If lstDomains.Count > 0 Then mHDb.GetPasswordSettings(varDomainList, True)
                Case "Report15"
                    If lstServers.Count > 0 Then mHDb.GetSplLogonUsers(varServerList, False)
                    If lstDomains.Count > 0 Then mHDb.GetSplLogonUsers(varDomainList, True)
            End Select
            ' The COM object is released before the status rows are written.
            mHDb = Nothing
            ' Every source passed to the report object gets a status row, so the next run skips
            ' it. The target is the Access file or the single SQL database, depending on the back
            ' end.
            For Each varSource As Object In varServerList.Concat(varDomainList)
                SetReportStatus(varSource, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("."), objDataHandler.SingleSQLDbName(".")), Nothing, Nothing)
            Next
        End If

        ' Sources that still lack a status row are counted and gathered into aryTemp.
        If Not IsNothing(varServers) And IsArray(varServers) Then
            For intCtr = 0 To UBound(varServers)
                If Not Trim(varServers(intCtr)) = "" Then
                    If Not mGlob.HasData("Select ReportStatus from tblStatus Where Src=" & mGlob.Quotes(varServers(intCtr)) & "And ReportName=" & mGlob.Quotes(strReportID), objDataHandler.DbName(".")) Then
                        intErrCount = intErrCount + 1

                        ' ReDim Preserve to intErrCount leaves one spare slot. With two such
                        ' servers, aryTemp has bounds 0 to 2 and holds them at 0 and 1.
                        ReDim Preserve aryTemp(intErrCount)

                        aryTemp(intErrCount - 1) = varServers(intCtr)
                    End If
                End If
            Next intCtr
        End If


        ' The gathered list and the B114 arrays are released here and nothing is returned from
        ' them.
        aryTemp = Nothing
        B114_VarDomainPassword = Nothing
        B114_varDomainsUserName = Nothing


    End Sub
#End Region
End Class
