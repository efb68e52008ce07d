' Builds the FROM and WHERE tail of each report's SQL query from the current report tab name, so a
' caller only has to put a column list in front of it. Most report types filter their rows through
' tblReportConfig: detail1 holds the chosen domains or servers, name holds the chosen types, and
' detail holds the chosen status, privilege or group values. Rows whose key column begins with
' 'Error' are usually let through beside the selected values, so rows recorded as errors still
' show. Share, folder, file and search reports have two forms. On SQL Server each table is named
' inside a database formed from mGlob.NTFS_AUDITOR, a hyphen and the computer name, and the table
' name is prefixed with Gstr_TableTimeStamp; on other back ends bare table names are used. Folder,
' file and search reports also add a path condition built from FilterCriteria, and when EnumMode
' is 1 the finished clause is passed to GetADFromQuery.
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text.RegularExpressions
Imports NTFSSecurityManagementSuiteCommon.DBAccess
Imports NTFSSecurityManagementSuiteCommon
Imports Dhs.CacheManagement
Imports NTFSSecurityManagementSuiteCommon.ActiveDirectory

Partial Public Class Reports

    ''' <summary>
    ''' Returns only the FROM and WHERE part of a report query, always starting with " From" or
    ''' empty, so the caller must put the column list in front. FilterCriteria is read only by the
    ''' folder, file and search branches. Which branch runs depends on m_objDataHandler.GStr_Tab,
    ''' ADConnectionManager.BackEndDatabase, IsSearchReport, IsAuditReport, InheritanceMode and
    ''' EnumMode.
    ''' </summary>
    Friend Function SelectClause(Optional ByVal FilterCriteria As String = "") As String


        ' Loop index over the Criteria array in the Report8 and Report10 branches, walking from 0
        ' to UBound(Criteria).
        Dim IncVarCons As Short
        ' Holds the copy of GetCriteria1 made by VB6.CopyArray; each entry is a criterion name
        ' that is checked against tblReportConfig before it adds anything to the query.
        Dim Criteria As String()
        ' Extra SQL text for error rows. In Report8 it is a chain of "column like 'Error:%'" tests
        ' joined by " or ". In Report10 it is the parenthesised IN list of type values.
        Dim FldStrDetail As String = ""
        ' Working string that the two criteria loops share. In Report8 it is the column name
        ' picked for the current criterion. In Report10 it collects the comma-separated list of
        ' quoted type values.
        Dim SecStr As String = ""
        ' Path condition from GetUNCFolderPathNameSQLCondition, used by the folder, file and
        ' search branches. In the search branch it only decides whether the [Share Path] test is
        ' added.
        Dim FilCrit As String = ""
        ' Exclusion condition on [Permissions]. Only the search branch assigns it, and only when
        ' InheritanceMode is 2.
        Dim ADStr As String
        ' Report ID with the 'Reports-' prefix removed. Report222 and Report223 use it to select
        ' the rows of tblAccountsList that belong to this report.
        Dim rpName As String = ""

        ADStr = ""
        ' Inside this With block, .GStr_Tab and .DbName refer to m_objDataHandler. The SQL Server
        ' branches still write m_objDataHandler.Gstr_TableTimeStamp out in full.
        With m_objDataHandler
        ' The tab name without its 'Reports-' prefix picks the branch, so 'Reports-Report8'
        ' becomes 'Report8'. A name that lacks the prefix is compared as it stands, and any name
        ' not listed below goes to Case Else.
        Select Case Replace(.GStr_Tab, "Reports-", "")
            ' Trust rows are kept only for domains whose name appears among the non-null detail1
            ' values of tblReportConfig.
            Case "Report1"
                SelectClause = " From tblTrust Where DomainName in " & _
                    " (Select detail1 from tblReportConfig Where detail1 is not null)"
            ' OS detail rows are joined to tblDomainMaster on both domain and server name. A
            ' server therefore appears only if the master list also holds it, and its domain must
            ' be one of the chosen detail1 values.
            Case "Report2"
                SelectClause = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
                " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
                " And tblOSDetails.DomainName in " & _
                " (Select detail1 from tblReportConfig Where detail1 is not null)"
            ' Servers in the chosen domains are kept when their OSType is one of the selected name
            ' values or begins with 'Error'. The parentheses make that OR apply inside the domain
            ' test rather than beside it.
            Case "Report3"
                SelectClause = " From tblDomainMaster Where DomainName in " & _
                            "(Select detail1 from tblReportConfig where detail1 is not null)" & _
                                " And ( OSType in (select name from tblReportConfig where name is not null)" & _
                                " or OSType like 'Error%')"
            Case "Report4"
                ' Error rows carry no server type, so "or servername like 'Error%'" is grouped
                ' with the server type and OS type tests; error rows stay within the chosen domains.
                SelectClause = " From tblDomainMaster Where DomainName in " & _
                                "(Select detail1 from tblReportConfig where detail1 is not null)" & _
                                " And ((servertype in " & _
                                "(select detail from tblReportConfig where detail is not null)" & _
                                " And " & _
                                " ostype in (select name from tblReportConfig where name is not null))" & _
                                " or servername like 'Error%')"
            ' Same two-column join as Report2, but over tblAppServers. The OSType group is
            ' parenthesised because SQL applies AND before OR; without the parentheses, error rows
            ' from any domain would pass the domain test that follows.
            Case "Report5"
                SelectClause = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
                " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
                " And ( OSType in (Select Name from tblReportConfig Where Name is not null)" & _
                " or OSType like 'Error%')" & _
                " And tblAppServers.DomainName in " & _
                " (Select detail1 from tblReportConfig Where detail1 is not null)"
            ' Services are joined to tblDomainMaster on domain and server name. OSType must be
            ' selected or begin with 'Error', and the domain test is applied to
            ' tblService.DomainName.
            Case "Report6"
                SelectClause = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName " & _
                " And tblService.ServerName = tblDomainMaster.ServerName" & _
                " And ( OSType in (Select Name from tblReportConfig Where Name is not null)" & _
                " or OSType like 'Error%') And tblService.DomainName in " & _
                "(Select detail1 from tblReportConfig Where detail1 is not null)"
            ' Audit rows must satisfy two groups. In the first, AuditStatus is selected, or
            ' AuditStatus or OSType begins with 'Error'. In the second, OSType is selected or
            ' begins with 'Error'. A row whose OSType is 'Error...' therefore passes both groups
            ' whatever its AuditStatus is.
            Case "Report7"
                SelectClause = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName" & _
                " And tblAudit.ServerName = tblDomainMaster.ServerName" & _
                " And tblAudit.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null)" & _
                " And (Auditstatus in (Select detail from tblreportconfig where detail is not null)" & _
                " Or AuditStatus like 'Error%' or ostype like 'Error%')" & _
                " And (OSType in (Select name from tblreportconfig where name is not null)" & _
                " or ostype like 'Error%')"
            ' Builds extra OR terms so that error rows under UserName or GroupName are shown, but
            ' only for criteria that are present as a name in tblReportConfig.
            Case "Report8"
                ' CopyArray gives the loop its own String array, so indexing it does not depend on
                ' what GetCriteria1 hands back afterwards.
                Criteria = CType(VB6.CopyArray(GetCriteria1), String())
                For IncVarCons = 0 To UBound(Criteria)
                    ' HasData runs a query for a tblReportConfig row whose name equals this
                    ' criterion against the database from .DbName("."). Only criteria found there
                    ' can add an error term.
                    If HasData("Select name from tblreportconfig where name = " & Quotes(Criteria(IncVarCons)), .DbName(".")) = True Then
                        ' A criterion containing 'User' maps to UserName, and one containing
                        ' 'Group' maps to GroupName. A criterion that contains neither leaves
                        ' SecStr holding the value from the previous pass.
                        If InStr(Criteria(IncVarCons), "User") <> 0 Then
                            SecStr = "UserName"
                        ElseIf InStr(Criteria(IncVarCons), "Group") <> 0 Then
                            SecStr = "GroupName"
                        End If
                        ' The InStr test on FldStrDetail adds each column at most once. For
                        ' example, if two found criteria contain 'User' and one contains 'Group',
                        ' the result is "UserName like 'Error:%' or GroupName like 'Error:%'".
                        If SecStr <> "" And InStr(FldStrDetail, SecStr) = 0 Then
                            FldStrDetail = FldStrDetail & IIf(FldStrDetail = "", SecStr & " like 'Error:%'", " or " & SecStr & " like 'Error:%'")
                        End If
                    End If
                Next
                ' A row qualifies when its type is selected or it matches one of the error terms,
                ' and its ReportID is Report8. SQL applies AND before OR, so the scope test reads
                ' as "DomainName in list, or (ServerName in list and DomainName = ' ')". For
                ' example, a row with DomainName ' ' and a listed server matches, while a row with
                ' an unlisted domain and a listed server does not.
                SelectClause = " From tbluser where (type in (Select name from tblReportConfig where name is not null)" & _
                               IIf(FldStrDetail = "", "", " or " & FldStrDetail) & ") And ReportID = 'Report8' And (DomainName in " & _
                               "(Select detail1 from tblReportConfig where detail1 is not null) or ServerName in " & _
                               "(Select detail1 from tblReportConfig where detail1 is not null)" & _
                               " and DomainName = ' ')"
            ' Same filter as Report8, except that the error test is always UserName like 'Error:%'
            ' instead of being built from the criteria.
            Case "Report9"
                SelectClause = " From tbluser where (type in (Select name from tblReportConfig where name is not null) or UserName like 'Error:%') And ReportID = 'Report9' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null)" & _
                                   " and DomainName = ' ')"
            ' Builds an IN list of '<criterion> Info.' type values for the criteria found in
            ' tblReportConfig. An error row is then kept only when its Type names one of those
            ' criteria.
            Case "Report10"
                Criteria = CType(VB6.CopyArray(GetCriteria1), String())
                For IncVarCons = 0 To UBound(Criteria)
                    If HasData("Select name from tblreportconfig where name = " & Quotes(Criteria(IncVarCons)), .DbName(".")) = True Then
                        ' Each found criterion has ' Info.' appended, is passed through Quotes,
                        ' and is joined to the others by commas. Two found criteria A and B give
                        ' Quotes("A Info.") & "," & Quotes("B Info.").
                        SecStr = SecStr & IIf(SecStr = "", Quotes(Criteria(IncVarCons) & " Info."), "," & Quotes(Criteria(IncVarCons) & " Info."))
                    End If
                Next
                ' When no criterion was found, the list becomes (Null). In SQL, Type in (Null)
                ' matches no row, so in that case only the selected-type test can let rows
                ' through.
                FldStrDetail = CStr(IIf(SecStr = "", "(Null)", "(" & SecStr & ")"))
                ' The error term needs both a GroupName starting with 'Error' and a Type from the
                ' built list. The scope test uses the same AND-before-OR grouping as Report8.
                SelectClause = " From tbluser where (type in (Select name from tblReportConfig where name is not null) or (GroupName like 'Error%' and Type in " & FldStrDetail & ")" & _
                    ") And ReportID = 'Report10' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null)" & _
                                   " and DomainName = ' ')"


            ' In the second group, AND binds first. Rows pass when both type and Status are
            ' selected, or when UserName starts with 'Error' whatever its type or status. The
            ' ReportID test then applies to every row.
            Case "Report11"
                SelectClause = " From tbluser where (DomainName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null) or ServerName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')" & _
                    " and (type in (Select name from tblReportConfig where name is not null) " & _
                    "And Status in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%')" & _
                    " And ReportID = 'Report11'"
            ' Same shape as Report11, with AccountStatus tested against the detail values in place
            ' of Status.
            Case "Report12"
                SelectClause = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                    "or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') " & _
                    "And (type in (Select name from tblReportConfig where name is not null) " & _
                    "And AccountStatus in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') " & _
                    "And ReportID = 'Report12'"

            ' Two OR'd groups, each carrying its own ReportID and scope test. The first keeps
            ' error rows by UserName. The second keeps rows whose type and PwdStatus are both
            ' selected.
            Case "Report13"
                SelectClause = " From tbluser where (UserName like 'Error%' and ReportID = 'Report13' and " & _
                    "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' '))" & _
                    " or ((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in" & _
                    " (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')" & _
                    " And type in (Select name from tblReportConfig where name is not null)" & _
                    " And (PwdStatus in (Select detail from tblReportConfig where detail is not null)" & _
                    " And ReportID = 'Report13'))"
            ' Three OR'd groups, each limited to Report114, to the chosen scope, and to rows whose
            ' trimmed GroupName is among the detail values. They keep rows marked 'No members
            ' found', error rows, and rows whose type is selected. The trim lets stored group
            ' names with surrounding spaces still match the configured names.
            Case "Report114"
                SelectClause = " From tbluser where (UserName = 'No members found' and ReportID = 'Report114' " & _
                                "And trim(GroupName) in " & _
                                "(Select detail from tblReportConfig where detail is not null) and " & _
                             "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                             "or ServerName in " & _
                             "(Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) " & _
                             "or (UserName like 'Error%' and ReportID = 'Report114' " & _
                             "And trim(GroupName) in " & _
                             "(Select detail from tblReportConfig where detail is not null) and " & _
                             "(DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                             "or ServerName in " & _
                             "(Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) " & _
                             "or ((DomainName in" & _
                             " (Select detail1 from tblReportConfig where detail1 is not null)" & _
                             " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                             "and DomainName = ' ') And type " & _
                             "in (Select name from tblReportConfig where name is not null) " & _
                             "And (trim(GroupName) in (Select detail from tblReportConfig where detail is not null)" & _
                             " And ReportID = 'Report114'))"
            ' Same shape as Report11, with Privilege tested against the detail values.
            Case "Report15"
                SelectClause = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                    "or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')" & _
                    " And (type in (Select name from tblReportConfig where name is not null) " & _
                    "And Privilege in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%')" & _
                    " And ReportID = 'Report15'"
            ' Shares are kept when ShareType is selected or ShareName starts with 'Error:'. The
            ' scope test follows the rule "domain chosen, or server chosen with DomainName equal
            ' to a single space".
            Case "Report16"
                ' On SQL Server every table, including tblReportConfig inside each subquery, is
                ' written as database.dbo.table. The database name is NTFS_AUDITOR, a hyphen and
                ' the computer name, and the table name carries the Gstr_TableTimeStamp prefix.
                ' Other back ends read the bare table names.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare] where ([ShareType] in (Select [name] from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where name is not null) or ShareName like 'Error:%')" & _
                                " And (DomainName in (Select detail1 from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or ServerName in (Select detail1 from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [DomainName] = ' ')"

                Else
                    SelectClause = " From tblShare where ([ShareType] in (Select name from tblReportConfig where name is not null) or ShareName like 'Error:%')" & _
                               " And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null)" & _
                               " and DomainName = ' ')"
                End If
            ' Joins each share to its tblShareSecurity rows on domain, server and share name, with
            ' SecShareName as the share column on the security side. It first applies the same
            ' type-or-error and scope filters as Report16.
            Case "Report17"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare]," & _
                                "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity] where ([ShareType] in (Select [name] from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [name] is not null) or " & _
                                "[ShareName] like 'Error%') And " & _
                                "([" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].DomainName in " & _
                                "(Select detail1 from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or " & _
                                "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] in " & _
                                "(Select detail1 from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and" & _
                                " [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName ]= ' ') And" & _
                                " [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].DomainName =" & _
                                "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[DomainName] And [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].ServerName =" & _
                                "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].ServerName And" & _
                                " [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[ShareName] =" & _
                                "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[SecShareName]"
                Else
                    ' Plain form for the other back ends. The scope and join columns carry table
                    ' prefixes because both tables hold DomainName and ServerName.
                    SelectClause = " From tblShare,tblShareSecurity where ([ShareType] in (Select name from tblReportConfig where name is not null) or [ShareName] like 'Error%') And " & _
                                "(tblShare.DomainName in " & _
                                "(Select detail1 from tblReportConfig where detail1 is not null) or tblShare.ServerName in " & _
                                "(Select detail1 from tblReportConfig where detail1 is not null) and" & _
                                " tblShare.DomainName = ' ') And" & _
                                " tblShare.DomainName = tblShareSecurity.DomainName And" & _
                                " tblShare.ServerName = tblShareSecurity.ServerName And" & _
                                " tblShare.ShareName = tblShareSecurity.SecShareName"
                End If
            ' Joins folder rows to their security rows on host, folder name, path and share. Only
            ' users listed in tblAccountsList under this report's ID are kept.
            Case "Report222"
                ' For this branch rpName is 'Report222', the key compared with
                ' tblAccountsList.ReportID.
                rpName = Replace(.GStr_Tab, "Reports-", "")
                ' Folder reports pass [Folder Path] to GetUNCFolderPathNameSQLCondition, and file reports pass
                ' [Folder/File Path].
                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                ' Both forms keep the same join and account filter and differ only in how the
                ' table names are qualified.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName " & _
                                   " And [User Name] in (Select [Account name] from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(rpName) & ")"
                Else
                    SelectClause = " From [tblUserGroups-Folders], [tblUserGroups-FolderSecurity]" & _
                                   " Where [tblUserGroups-Folders].[Host Name] = [tblUserGroups-FolderSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName " & _
                                   " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(rpName) & ")"
                End If
                ' The condition from GetUNCFolderPathNameSQLCondition is added as one more AND term on the path column.
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' Same folder-to-security join as Report222, over the tblFolders-UserGroups tables,
            ' with no filter on tblAccountsList.
            Case "Report211"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "


                Else
                    SelectClause = " From [tblFolders-UserGroups], [tblFolders-UserGroups-FolderSecurity]" & _
                                   " Where [tblFolders-UserGroups].[Host Name] = [tblFolders-UserGroups-FolderSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "


                End If
                ' In this branch the condition is appended only when ISEmpty reports FilCrit as
                ' not empty; Report222 tests IsNothing instead.
                If Not ISEmpty(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit

            ' Folder permission rows are joined to their security rows on host, folder name, path
            ' and share, and the [Folder Path] condition is appended when present.
            Case "Report213"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

                Else
                    SelectClause = " From [tblFolders-Users-FolderPermissions], [tblFolders-User-FolderPermissionsSecurity]" & _
                                   " Where [tblFolders-Users-FolderPermissions].[Host Name] = [tblFolders-User-FolderPermissionsSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

                End If
                If Not ISEmpty(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' File counterpart of Report222. The join matches [Folder/File Name] and [Folder/File
            ' Path] against their Sec columns, and the path condition is built on [Folder/File
            ' Path].
            Case "Report223"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity].[Host Name] " & _
                                   " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " & _
                                   " And [User Name] in (Select [Account name] from [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & Quotes(rpName) & ")"

                Else
                    SelectClause = " From [tblUserGroups-Files], [tblUserGroups-FileSecurity]" & _
                                   " Where [tblUserGroups-Files].[Host Name] = [tblUserGroups-FileSecurity].[Host Name] " & _
                                   " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " & _
                                   " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & Quotes(rpName) & ")"
                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' File rows are joined to their security rows as in Report223, but without the
            ' tblAccountsList filter on users.
            Case "Report212"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity].[Host Name] " & _
                                   " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    SelectClause = " From [tblFiles-UserGroups], [tblFiles-UserGroups-FileSecurity]" & _
                                 " Where [tblFiles-UserGroups].[Host Name] = [tblFiles-UserGroups-FileSecurity].[Host Name] " & _
                                 " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"

                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' Effective-permission rows for folders are joined to their security table on host,
            ' folder name, path and share.
            Case "Report214"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]," & _
                                   "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]" & _
                                   " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions].[Host Name] =" & _
                                   "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity].[Host Name] " & _
                                   " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                Else
                    SelectClause = " From [tblFolders-Users-EffectivePermissions],[tblFolders-User-EffectivePermissionsSecurity]" & _
                                " Where [tblFolders-Users-EffectivePermissions].[Host Name] =[tblFolders-User-EffectivePermissionsSecurity].[Host Name] " & _
                                " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "


                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' Same folder join and path condition as Report214, over the
            ' tblFolders-Specific-EffectivePermissions tables.
            Case "Report224"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]," & _
                                    "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]" & _
                                    " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                                    " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

                Else
                    SelectClause = " From [tblFolders-Specific-EffectivePermissions], [tblFolders-Specific-EffectivePermissionsSecurity]" & _
                                 " Where [tblFolders-Specific-EffectivePermissions].[Host Name] = [tblFolders-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                                 " And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' File effective permissions. File name and path are matched against
            ' [SecFolder/FileName] and [SecFolder/FilePath], and the path condition is built on
            ' [Folder/File Path].
            Case "Report215"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]" & _
                                " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity].[Host Name] " & _
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    SelectClause = " From [tblFiles-Users-EffectivePermissions], [tblFiles-User-EffectivePermissionsSecurity]" & _
                                " Where [tblFiles-Users-EffectivePermissions].[Host Name] = [tblFiles-User-EffectivePermissionsSecurity].[Host Name] " & _
                                " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"

                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' Same as Report215, over the tblFiles-Specific-EffectivePermissions tables.
            Case "Report225"
                rpName = Replace(.GStr_Tab, "Reports-", "")

                FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions], [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]" & _
                                    " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                                    " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    SelectClause = " From [tblFiles-Specific-EffectivePermissions], [tblFiles-Specific-EffectivePermissionsSecurity]" & _
                                        " Where [tblFiles-Specific-EffectivePermissions].[Host Name] = [tblFiles-Specific-EffectivePermissionsSecurity].[Host Name] " & _
                                        " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                End If
                If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And " & FilCrit
            ' This branch and the next five apply only the scope test. A row matches when its
            ' domain is chosen, or when its server is chosen and its DomainName is a single space.
            Case "Report301"
                SelectClause = " From tblLoggedOnUsers where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                            " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report302"
                SelectClause = " From tblPrinter where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                        " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report303"
                SelectClause = " From tblDrive where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                       " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report304"
                SelectClause = " From tblScheduledTasks where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                    " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report305"
                SelectClause = " From tblInstalledApps where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                    " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report318"
                SelectClause = " From tblPrivileges where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) " & _
                   " or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            ' Any other tab is handled as a power-search report when IsSearchReport is set;
            ' otherwise the result is an empty string.
            Case Else
                If IsSearchReport = True Then
                    ' FilCrit is computed before the table choice, so both the normal and the
                    ' audit search forms share it.
                    FilCrit = GetUNCFolderPathNameSQLCondition(FilterCriteria, "[Folder Path]")
                    ' IsAuditReport picks the AuditPowerSearch tables instead of the PowerSearch
                    ' tables. Both forms join property rows to security rows on TaskName, host,
                    ' name, path and share, and keep only the task whose name is ReportName.
                    If IsAuditReport = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property]," & _
                                            "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security]" & _
                                            " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) & _
                                            " And [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[TaskName] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]" & _
                                            " And [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[Host Name] " & _
                                            " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "

                        Else
                            SelectClause = " From [tblFolders-PowerSearch-Property],[tblFolders-PowerSearch-Security]" & _
                                    " Where [tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) & " And [tblFolders-PowerSearch-Property].[TaskName] = [tblFolders-PowerSearch-Security].[TaskName]" & _
                                    " And [tblFolders-PowerSearch-Property].[Host Name] = [tblFolders-PowerSearch-Security].[Host Name] " & _
                                    " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        End If
                    Else
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            SelectClause = " From [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property]," & _
                                            "[" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security]" & _
                                            " Where [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]=" & Quotes(ReportName) & _
                                            " And [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[TaskName] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]" & _
                                            " And [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[Host Name] = [" & mGlob.NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[Host Name] " & _
                                            " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "

                        Else
                            SelectClause = " From [tblFolders-AuditPowerSearch-Property],[tblFolders-AuditPowerSearch-Security]" & _
                                   " Where [tblFolders-AuditPowerSearch-Security].[TaskName]=" & Quotes(ReportName) & " And [tblFolders-AuditPowerSearch-Property].[TaskName] = [tblFolders-AuditPowerSearch-Security].[TaskName]" & _
                                   " And [tblFolders-AuditPowerSearch-Property].[Host Name] = [tblFolders-AuditPowerSearch-Security].[Host Name] " & _
                                   " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        End If
                    End If
                    ' FilCrit only decides whether this condition is added. The value compared is
                    ' the raw FilterCriteria, matched exactly against [Share Path], not the path
                    ' condition that GetUNCFolderPathNameSQLCondition built.
                    If Not IsNothing(FilCrit) Then SelectClause = SelectClause & " And ([Share Path] = " & Quotes(FilterCriteria) & ")"
                    ' When InheritanceMode is 2, an exclusion condition on [Permissions] is built
                    ' from ADCriteria by GetUNCFolderPathNameSQLExclusionCondition and appended
                    ' after "And".
                    If InheritanceMode = 2 Then
                        ADStr = GetUNCFolderPathNameSQLExclusionCondition(ADCriteria, "[Permissions]")
                        SelectClause = SelectClause & "And" & ADStr
                    End If
                Else
                    ' A non-search tab that matches no case returns an empty string rather than a
                    ' clause starting with " From".
                    SelectClause = ""
                End If
        End Select
        End With
        ' GetADFromQuery receives the finished clause when EnumMode is 1. This runs after every
        ' branch, including an empty result from Case Else.
        If EnumMode = 1 Then GetADFromQuery(SelectClause)
    End Function
End Class
