' Builds the FROM/WHERE part of a report query for whichever report tab is active, returning text
' that begins at its FROM keyword and has no column list. The tab name held by the data handler,
' minus its "Reports-" prefix, picks one branch. The first group of reports filters fixed tables
' by the selections stored in tblReportConfig. The folder, file and share reports join a property
' table to its matching security table. On a SQL Server back end every table is written as a
' database-qualified name built from connection and data-handler settings; on the other back end
' it is written by bare name. An optional path argument narrows most folder and file reports, and
' in one mode the finished text is also handed to GetADFromQuery.
Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Pelvera.NTFSAuditor.Common
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditor.Utilities
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO.BinaryWriter
Imports Pelvera.NTFSAuditor.DynamicAccessControl.Common
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Partial Public Class Reports

    ''' <summary>
    ''' Returns the clause starting at FROM, so a SELECT list must be put in front of it to make a
    ''' full query. The optional argument e is the path text that the path-filtered branches use;
    ''' with the default "" those branches still run, and what they append depends on what
    ''' GetUNCFolderPathNameSQLCondition returns for an empty path. A tab name that matches no
    ''' branch, while IsSearchReport is False, gives an empty string. The result is assigned through
    ''' the function name, so each branch overwrites or extends the same value.
    ''' </summary>
    Friend Function GetSQL(Optional ByVal e As String = "") As String
        Dim DataHandler As DataHandler
        ' A local alias for the shared objDataHandler. Several branches below read objDataHandler
        ' directly instead, so both names refer to the same settings throughout the call.
        DataHandler = objDataHandler
        Dim Sqlstr As String
        ' Removes every "Reports-" occurrence from the tab name to get the report key; for
        ' example, "Reports-Report16" becomes "Report16". The key is compared exactly against the
        ' literals below, so a tab name with a different prefix or suffix falls through to the
        ' search-report test or to the empty result.
        Sqlstr = Replace(DataHandler.GStr_Tab, "Reports-", "")
        ' Used only by the Report10 branch, where it wraps the comma-separated list of type names
        ' in parentheses so it can serve as an SQL IN list.
        Dim strTable As String = ""
        ' Used only by Report8 to hold the column name ("UserName" or "GroupName") whose error
        ' rows should also be shown for the current criterion.
        Dim strUsrDefCriteria As String = ""
        ' Accumulates extra WHERE text for Report8 and Report10. It starts empty, and the IIf
        ' tests on "" decide whether a separator is needed and whether anything is added to the
        ' query at all.
        Dim strADcreteria As String = ""
        ' Receives a copy of the array from GetCriteria1 for the Report8 and Report10 loops, so
        ' the loops work on their own copy of the criteria.
        Dim CriteriaArr() As String
        ' Short loop index, so the criteria array's upper bound must stay within the Short range
        ' for the loops to run without overflow.
        Dim i As Short
        ' Most of the early reports read the user's choices from tblReportConfig. Its detail1
        ' column is matched against domain and server names, name against OS, account or share
        ' types, and detail against a secondary attribute that differs by report. Each subquery
        ' drops NULLs so that unused columns in a config row do not affect the IN tests.
        If Sqlstr = "Report1" Then
            ' Trusts are listed only for domains chosen in detail1; no type or error filter
            ' applies here.
            GetSQL = " From tblTrust Where DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf Sqlstr = "Report2" Then
            ' tblOSDetails is joined to tblDomainMaster on both domain and server name, so an OS
            ' row appears only when a matching master row exists. The rows are then limited to the
            ' configured domains.
            GetSQL = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName  And tblOSDetails.ServerName = tblDomainMaster.ServerName  And tblOSDetails.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf Sqlstr = "Report3" Then
            ' A host is kept if its domain is configured and either its OSType is one of the
            ' chosen names or its OSType starts with "Error", so failed collections stay visible
            ' next to the selected OS types.
            GetSQL = " From tblDomainMaster Where DomainName in (Select detail1 from tblReportConfig where detail1 is not null) And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"
        ElseIf Sqlstr = "Report4" Then
            ' Precedence here: the server type AND the OS type must both match the config, OR the
            ' server name starts with "Error". The domain restriction applies to both alternatives
            ' because it sits outside the parentheses.
            GetSQL = " From tblDomainMaster Where DomainName in (Select detail1 from tblReportConfig where detail1 is not null) And ((servertype in (select detail from tblReportConfig where detail is not null) And  ostype in (select name from tblReportConfig where name is not null)) or servername like 'Error%')"
        ElseIf Sqlstr = "Report5" Then
            ' Application servers are joined to tblDomainMaster so that OSType from the master
            ' table can be filtered; hosts whose OSType begins with "Error" pass even when that
            ' type is not selected.
            GetSQL = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName  And tblAppServers.ServerName = tblDomainMaster.ServerName  And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblAppServers.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf Sqlstr = "Report6" Then
            ' Same pattern as the application-server report, applied to tblService: it joins on
            ' domain and server, keeps selected OS types or error rows, and restricts to
            ' configured domains.
            GetSQL = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName  And tblService.ServerName = tblDomainMaster.ServerName And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblService.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null)"
        ElseIf Sqlstr = "Report7" Then
            ' The audit status must be in the detail selections, or the row is an error in either
            ' AuditStatus or OSType. Separately, the OSType must be selected or be an error. A
            ' host whose OSType starts with "Error" therefore passes both groups whatever its
            ' audit status is.
            GetSQL = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName And tblAudit.ServerName = tblDomainMaster.ServerName And tblAudit.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null) And (Auditstatus in (Select detail from tblreportconfig where detail is not null) Or AuditStatus like 'Error%' or ostype like 'Error%') And (OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"
        ElseIf Sqlstr = "Report8" Then
            ' Report8 adds error-row alternatives according to which criteria from GetCriteria1
            ' are actually saved in tblReportConfig.
            CriteriaArr = VB6.CopyArray(GetCriteria1)
            ' With an empty criteria array UBound is -1, so the loop body never runs,
            ' strADcreteria stays empty and no error alternative is added.
            For i = 0 To UBound(CriteriaArr)
                ' A criterion counts only if a tblReportConfig row has exactly that value in name;
                ' criteria that were not saved are skipped.
                If mGlob.HasData("Select name from tblreportconfig where name = " & mGlob.Quotes(CriteriaArr(i)), DataHandler.DbName(".")) Then
                    ' The criterion text decides the column: text containing "User" maps to
                    ' UserName, otherwise text containing "Group" maps to GroupName. The "User"
                    ' test comes first, so text containing both words picks UserName.
                    If InStr((CriteriaArr(i)), "User") Then
                        strUsrDefCriteria = "UserName"
                    ElseIf InStr((CriteriaArr(i)), "Group") Then
                        strUsrDefCriteria = "GroupName"
                    End If
                    ' strUsrDefCriteria is not cleared between iterations, so a criterion with
                    ' neither word reuses the previous column. The InStr guard then stops the same
                    ' "like 'Error:%'" test from being added twice. For example, criteria "Local
                    ' Users" and "Domain Groups" both configured give "UserName like 'Error:%' or
                    ' GroupName like 'Error:%'".
                    If strUsrDefCriteria <> "" AndAlso InStr(strADcreteria, strUsrDefCriteria) = 0 Then strADcreteria = strADcreteria & IIf(strADcreteria = "", strUsrDefCriteria & " like 'Error:%'", " or " & strUsrDefCriteria & " like 'Error:%'")
                End If
            Next
            ' The type test and any error alternatives sit in one parenthesised OR group. After
            ' that, rows must belong to Report8 and pass the location test. In that test AND binds
            ' tighter than OR, so a row matches if its domain is selected, or if its server is
            ' selected and its DomainName is a single space.
            GetSQL = " From tbluser where (type in (Select name from tblReportConfig where name is not null)" & IIf(strADcreteria = "", "", " or " & strADcreteria) & ") And ReportID = 'Report8' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
        ElseIf Sqlstr = "Report9" Then
            ' Rows are the selected account types, or rows whose UserName begins with "Error:",
            ' tagged Report9, and filtered by the same domain-or-standalone-server rule as the
            ' other tbluser reports.
            GetSQL = " From tbluser where (type in (Select name from tblReportConfig where name is not null) or UserName like 'Error:%') And ReportID = 'Report9' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
        ElseIf Sqlstr = "Report10" Then
            ' Report10 turns each configured criterion into a type name by appending " Info." and
            ' collects these names into an IN list used only for error rows.
            CriteriaArr = VB6.CopyArray(GetCriteria1)
            For i = 0 To UBound(CriteriaArr)
                ' The lookup is the same as in Report8: only criteria saved in
                ' tblReportConfig.name contribute.
                If mGlob.HasData("Select name from tblreportconfig where name = " & mGlob.Quotes(CriteriaArr(i)), DataHandler.DbName(".")) Then
                    ' Each name passes through mGlob.Quotes before joining, with a comma only
                    ' between items. For criteria A and B this gives the quoted form of "A Info.",
                    ' a comma, and the quoted form of "B Info.".
                    strADcreteria = strADcreteria & IIf(strADcreteria = "", mGlob.Quotes(CriteriaArr(i) & " Info."), "," & mGlob.Quotes(CriteriaArr(i) & " Info."))
                End If
            Next
            ' If nothing matched this becomes "()". It is never used in that case, because the IIf
            ' that follows adds the error clause only when strADcreteria is non-empty.
            strTable = "(" & strADcreteria & ")"
            ' Error rows, meaning GroupName beginning with "Error", are shown only for the "...
            ' Info." types gathered above, so an error logged under an unselected type stays
            ' hidden.
            GetSQL = " From tbluser where (type in (Select name from tblReportConfig where name is not null)" & IIf(strADcreteria = "", "", " or (GroupName like 'Error%' and Type in " & strTable & ")") & ") And ReportID = 'Report10' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
        ElseIf Sqlstr = "Report11" Then
            ' Inside the second group AND binds first: rows need both a selected type and a
            ' selected Status, or else a UserName beginning with "Error". Error rows still must
            ' pass the location test and carry ReportID Report11.
            GetSQL = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') and (type in (Select name from tblReportConfig where name is not null) And Status in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report11'"
        ElseIf Sqlstr = "Report12" Then
            ' Same structure as Report11, with detail matched against AccountStatus instead of
            ' Status.
            GetSQL = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And (type in (Select name from tblReportConfig where name is not null) And AccountStatus in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report12'"
        ElseIf Sqlstr = "Report13" Then
            ' Two alternatives are ORed together. One is error rows for Report13 in a selected
            ' location. The other is selected-location rows of a selected type whose PwdStatus is
            ' in the detail list. Each alternative carries its own ReportID test, so no row from
            ' another report can pass.
            GetSQL = " From tbluser where (UserName like 'Error%' and ReportID = 'Report13' and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or ((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And type in (Select name from tblReportConfig where name is not null) And (PwdStatus in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report13'))"
        ElseIf Sqlstr = "Report114" Then
            ' The key is "Report114". Three alternatives share the location test and a trimmed
            ' GroupName that must be in detail: rows whose UserName is the literal "No members
            ' found", error rows, and rows of a selected type. Trimming GroupName lets stored
            ' names with surrounding spaces still match the detail values.
            GetSQL = " From tbluser where (UserName = 'No members found' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or (UserName like 'Error%' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or ((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And type in (Select name from tblReportConfig where name is not null) And (trim(GroupName) in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report114'))"
        ElseIf Sqlstr = "Report15" Then
            ' Same shape as the Status and AccountStatus reports, with detail compared to
            ' Privilege.
            GetSQL = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And (type in (Select name from tblReportConfig where name is not null) And Privilege in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report15'"
        ElseIf Sqlstr = "Report16" Then
            ' From the share reports on, table names depend on the back end. SQL Server needs
            ' names qualified with a database, while the other back end addresses tables by bare
            ' name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' Every table, including tblReportConfig inside the subqueries, is qualified as
                ' [database].dbo.[prefix + timestamp + base name]. No task-name part is used,
                ' unlike the folder and file reports. Shares of a selected type, or whose
                ' ShareName starts with "Error:", pass; the location test keeps the same
                ' AND-over-OR precedence.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare] where ([ShareType] in (Select [name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where name is not null) or ShareName like 'Error:%') And (DomainName in (Select detail1 from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or ServerName in (Select detail1 from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [DomainName] = ' ')"

            Else
                ' The bare-name form of the same share filter, used whenever the back end is not
                ' SQL Server.
                GetSQL = " From tblShare where ([ShareType] in (Select name from tblReportConfig where name is not null) or ShareName like 'Error:%') And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            End If
        ElseIf Sqlstr = "Report17" Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Joins tblShare to tblShareSecurity on domain, server and share name
                ' (SecShareName), so each share row is repeated once per matching security row.
                ' The error prefix here is "Error%" without the colon used by Report16.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity] where ([ShareType] in (Select [name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [name] is not null) or [ShareName] like 'Error%') And ([" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].DomainName in (Select detail1 from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] in (Select detail1 from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName ]= ' ') And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].DomainName =[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[DomainName] And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].ServerName =[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].ServerName And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare].[ShareName] =[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[SecShareName]"
            Else
                ' The bare-name form of the share and security join. Columns shared by both tables
                ' are qualified with tblShare so that the name references are unambiguous.
                GetSQL = " From tblShare,tblShareSecurity where ([ShareType] in (Select name from tblReportConfig where name is not null) or [ShareName] like 'Error%') And (tblShare.DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or tblShare.ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and tblShare.DomainName = ' ') And tblShare.DomainName = tblShareSecurity.DomainName And tblShare.ServerName = tblShareSecurity.ServerName And tblShare.ShareName = tblShareSecurity.SecShareName"
            End If

        ElseIf Sqlstr = "Report222" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' The folder and file reports from here on build an optional path condition from e;
            ' the second argument names the column it should compare. The local reportName equals
            ' the key already held in Sqlstr.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The qualified names here add Gstr_TableTaskName between the tables prefix and
                ' the timestamp, giving [database].dbo.[prefix + task + timestamp + base]. The
                ' folder rows join their security rows on host, sub-folder name, folder path and
                ' share name, and only accounts listed in tblAccountsList for this report are
                ' kept.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                 objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName " & _
                                 " And [User Name] in (Select [Account name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & mGlob.Quotes(reportName) & ")"
            Else
                ' The bare-name join. The restriction to accounts in tblAccountsList is applied by
                ' ReportID, using the key taken from the tab.
                GetSQL = " From [tblUserGroups-Folders], [tblUserGroups-FolderSecurity] Where [tblUserGroups-Folders].[Host Name] = [tblUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName " & _
                         " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & mGlob.Quotes(reportName) & ")"
            End If
            ' The path condition is appended with " And " unless GetUNCFolderPathNameSQLCondition
            ' returned Nothing; an empty string is not Nothing and would still be appended after
            ' "And".
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If
        ElseIf Sqlstr = "Report211" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Builds the path condition on [Share Path] for the folder-to-accounts join below.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Same join shape as Report222, on the folders-to-user-groups tables, but with no
                ' tblAccountsList restriction, so every account row for a matching folder is
                ' returned.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                              objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same folder and security join.
                GetSQL = " From [tblFolders-UserGroups], [tblFolders-UserGroups-FolderSecurity] Where [tblFolders-UserGroups].[Host Name] = [tblFolders-UserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

            End If
            ' Unlike Report222, this branch tests with mGlob.ISEmpty, so the condition is skipped
            ' when that helper reports it as empty rather than only when it is Nothing.
            If Not (mGlob.ISEmpty(sharePath)) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report210" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' A single table with no join, so no WHERE clause exists yet.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                If Not IsNothing(sharePath) Then
                    ' The path condition therefore opens the WHERE clause itself instead of being
                    ' joined with " And ".
                    GetSQL = GetSQL & " Where " & sharePath
                End If
            Else
                ' Bare-name single table; the same rule holds, and the condition follows " Where
                ' ".
                GetSQL = " From [tblFiles-UserGroups]"
                If Not IsNothing(sharePath) Then
                    GetSQL = GetSQL & " Where " & sharePath
                End If
            End If

        ElseIf Sqlstr = "Report219" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This report filters on [Full Path] rather than [Share Path], so the condition
            ' targets a different column of its tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Full Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the folder table to its security table, on host, sub-folder,
                ' folder path and share name.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join, with no account restriction.
                GetSQL = " From [tblFolders-SOXUserGroups], [tblFolders-SOXUserGroups-FolderSecurity] Where [tblFolders-SOXUserGroups].[Host Name] = [tblFolders-SOXUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            ' The path condition is added only when mGlob.ISEmpty reports it as non-empty.
            If Not (mGlob.ISEmpty(sharePath)) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report213" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the folder-permission tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The two base names differ slightly ("Users" against "User"), and the joined
                ' names must match the stored tables exactly.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                              objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name join using the same two differently spelled table names.
                GetSQL = " From [tblFolders-Users-FolderPermissions], [tblFolders-User-FolderPermissionsSecurity] Where [tblFolders-Users-FolderPermissions].[Host Name] = [tblFolders-User-FolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            ' The condition is skipped when mGlob.ISEmpty reports it as empty.
            If Not (mGlob.ISEmpty(sharePath)) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report223" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the accounts-to-files tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' File reports join on [Folder/File Name] and [Folder/File Path] against their Sec
                ' counterparts instead of sub-folder columns. They keep only accounts listed for
                ' this report in tblAccountsList.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                 objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                 objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " & _
                                 " And [User Name] in (Select [Account name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & mGlob.Quotes(reportName) & ")"
            Else

                ' Bare-name version. The join and the account restriction are split across
                ' concatenated lines, and each piece starts with a space so the words do not run
                ' together.
                GetSQL = " From [tblUserGroups-Files], [tblUserGroups-FileSecurity]" &
                       " Where [tblUserGroups-Files].[Host Name] = [tblUserGroups-FileSecurity].[Host Name] " &
                       " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName] " &
                       " And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & mGlob.Quotes(reportName) & ")"
            End If
            ' Appended after " And " unless the path condition is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report212" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the files-to-accounts tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified file and security join with no account-list restriction, matched on
                ' host, file name, file path and share name.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                              objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                              objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            Else
                ' Bare-name version of the same file join.
                GetSQL = " From [tblFiles-UserGroups], [tblFiles-UserGroups-FileSecurity]" &
                         " Where [tblFiles-UserGroups].[Host Name] = [tblFiles-UserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            End If
            ' The path condition is appended unless it is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If


        ElseIf Sqlstr = "Report214" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the effective-permission folder tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the effective-permission folder table to its security table;
                ' the "Users" and "User" spellings differ between the two names.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]" & _
                         " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions].[Host Name] =[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same effective-permission join.
                GetSQL = " From [tblFolders-Users-EffectivePermissions],[tblFolders-User-EffectivePermissionsSecurity]" &
                         " Where [tblFolders-Users-EffectivePermissions].[Host Name] =[tblFolders-User-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            ' The condition is added unless it is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report224" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the specific-effective-permission folder tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join on host, sub-folder, folder path and share name between the
                ' specific effective-permission table and its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblFolders-Specific-EffectivePermissions], [tblFolders-Specific-EffectivePermissionsSecurity] Where [tblFolders-Specific-EffectivePermissions].[Host Name] = [tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            ' The condition is added unless it is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report226" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")

            ' The test here is reversed compared with the other branches: only MSAccess gets bare
            ' names, and every other back-end value gets the SQL Server qualified form. The SQL
            ' Server names here leave out the task-name part.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Bare-name join of the DAC folder-permission table to its security table.
                GetSQL = " From [tblFolders-Users-DACFolderPermissions], [tblFolders-User-DACFolderPermissionsSecurity] Where [tblFolders-Users-DACFolderPermissions].[Host Name] = [tblFolders-User-DACFolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

            Else


                ' Qualified names built from database, tables prefix and timestamp only.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]" & _
                                        " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

            End If
            If Not IsNothing(sharePath) Then
                ' sharePath is never reassigned in this branch, so it stays "", which is not
                ' Nothing, and this filter is appended every time. It matches e anywhere inside
                ' [Folder Path]: e = "Finance" gives a like pattern of "%Finance%", and e = ""
                ' gives "%%", which accepts every non-null path.
                GetSQL = GetSQL & " And ([Folder Path] like " & mGlob.Quotes("%" & e & "%") & ")"
            End If

        ElseIf Sqlstr = "Report216" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")

            ' Same back-end test as Report226: any back end other than MSAccess takes the
            ' qualified SQL Server form.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' The same DAC tables and join as Report226, under a different report key.
                GetSQL = " From [tblFolders-Users-DACFolderPermissions], [tblFolders-User-DACFolderPermissionsSecurity] Where [tblFolders-Users-DACFolderPermissions].[Host Name] = [tblFolders-User-DACFolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

            Else


                ' Qualified form without the task-name part, identical to Report226.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]" & _
                                        " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "

            End If
            If Not IsNothing(sharePath) Then
                ' As in Report226, sharePath stays "", so the contains-match on [Folder Path] is
                ' always appended.
                GetSQL = GetSQL & " And ([Folder Path] like " & mGlob.Quotes("%" & e & "%") & ")"
            End If

        ElseIf Sqlstr = "Report217" Then
            Dim reportName As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")

            ' Only MSAccess gets bare names; every other back end uses qualified names.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Pairs each central access policy row with the rule whose name equals the
                ' policy's Rule Value. No path filter applies, so e is ignored.
                GetSQL = " From [tblCAPDetails], [tblCARDetails] Where [tblCAPDetails].[Rule Value] = [tblCARDetails].[Rule Name]"

            Else


                ' Qualified form of the same policy-to-rule join, without the task-name part.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCAPDetails],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCARDetails]" & _
                                        " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCAPDetails].[Rule Value] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCARDetails].[Rule Name]"

            End If

        ElseIf Sqlstr = "Report218" Then
            Dim reportName As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")

            ' A single table with no join and no filter; e is not used.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Bare-name form; the text begins with a space like most branches.
                GetSQL = " From [tblFolders-AppliedPolicy]"

            Else

                ' This text begins with "from" and has no leading space, so whatever is placed in
                ' front of it must end with whitespace.
                GetSQL = "from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-AppliedPolicy]"

            End If

        ElseIf Sqlstr = "Report215" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the file effective-permission tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified file join on host, file name, file path and share name, with the
                ' task-name part included.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            Else
                ' Bare-name version of the same file join.
                GetSQL = " From [tblFiles-Users-EffectivePermissions], [tblFiles-User-EffectivePermissionsSecurity] Where [tblFiles-Users-EffectivePermissions].[Host Name] = [tblFiles-User-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            End If
            ' The condition is appended unless it is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If

        ElseIf Sqlstr = "Report225" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the specific effective-permission file tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the specific effective-permission file table to its security
                ' table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblFiles-Specific-EffectivePermissions], [tblFiles-Specific-EffectivePermissionsSecurity] Where [tblFiles-Specific-EffectivePermissions].[Host Name] = [tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
            End If


            ' The condition is appended unless it is Nothing.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If
        ElseIf Sqlstr = "Report257" Then
            Dim reportName As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The comparison table is read whole, with no join and no path filter. The text
                ' has no leading space, so the part placed before it must end with whitespace.
                GetSQL = "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompare-FolderSecurity]"
            Else
                GetSQL = "From [tblCompare-FolderSecurity] "
            End If
        ElseIf Sqlstr = "Report258" Then
            Dim reportName As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Same layout as the folder comparison report, reading the export-file comparison
                ' table whole.
                GetSQL = "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompareExportFile-FolderSecurity]"
            Else
                GetSQL = "From [tblCompareExportFile-FolderSecurity]"
            End If

        ElseIf Sqlstr = "Report231" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Path condition on [Share Path] for the explicit-permission folder tables.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of explicit-permission folders to their security rows on host,
                ' sub-folder, folder path and share name.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblExplicit-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblExplicit-Folder], [tblExplicit-FolderSecurity] Where [tblExplicit-Folder].[Host Name] = [tblExplicit-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            ' The condition is appended only when mGlob.ISEmpty reports it as non-empty.
            If Not (mGlob.ISEmpty(sharePath)) Then
                GetSQL = GetSQL & " And " & sharePath
            End If
        ElseIf Sqlstr = "Report232" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Here the condition is built against [Folder Path], but it is used only to decide
            ' whether to filter; the filter added below compares [Share Path] with e directly.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the broken-inheritance folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblBrokenInheritance-Folder], [tblBrokenInheritance-FolderSecurity] Where [tblBrokenInheritance-Folder].[Host Name] = [tblBrokenInheritance-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Exact match of [Share Path] with e, with each single quote doubled so the value
                ' stays one SQL literal. For example, e = Q'3 becomes 'Q''3'. Rows under sub-paths
                ' of that share path do not match, because this is an equality test.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If

        ElseIf Sqlstr = "Report233" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' As in the broken-inheritance report, the [Folder Path] condition only decides
            ' whether the [Share Path] equality is added.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of orphaned-folder rows to their security rows.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblOrphaned-Folder], [tblOrphaned-FolderSecurity] Where [tblOrphaned-Folder].[Host Name] = [tblOrphaned-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Exact [Share Path] match on e with single quotes doubled, added only when the
                ' condition computed above is not empty.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If
        ElseIf Sqlstr = "Report234" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the disabled-account folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblDisabledAccount-Folder], [tblDisabledAccount-FolderSecurity] Where [tblDisabledAccount-Folder].[Host Name] = [tblDisabledAccount-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If

            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If
        ElseIf Sqlstr = "Report235" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the destructive-access folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblDestructiveAccess-Folder], [tblDestructiveAccess-FolderSecurity] Where [tblDestructiveAccess-Folder].[Host Name] = [tblDestructiveAccess-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If

        ElseIf Sqlstr = "Report236" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the deny-access folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblDenyAccess-Folder], [tblDenyAccess-FolderSecurity] Where [tblDenyAccess-Folder].[Host Name] = [tblDenyAccess-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If

        ElseIf Sqlstr = "Report237" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the indirect-inherited folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblIndirectInherited-Folder], [tblIndirectInherited-FolderSecurity] Where [tblIndirectInherited-Folder].[Host Name] = [tblIndirectInherited-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If

        ElseIf Sqlstr = "Report238" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the effective-permissions folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblEffectivePermissions-Folder], [tblEffectivePermissions-FolderSecurity] Where [tblEffectivePermissions-Folder].[Host Name] = [tblEffectivePermissions-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If
        ElseIf Sqlstr = "Report239" Then
            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' This condition only gates the [Share Path] equality that follows.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Qualified join of the hidden-group folder table to its security table.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & _
                                          objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-Folder], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-FolderSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-Folder].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & _
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name version of the same join.
                GetSQL = " From [tblHiddenGroup-Folder], [tblHiddenGroup-FolderSecurity] Where [tblHiddenGroup-Folder].[Host Name] = [tblHiddenGroup-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If
            If Not (mGlob.ISEmpty(sharePath)) Then
                ' Same exact-match share filter, with single quotes escaped.
                GetSQL = GetSQL & " And ([Share Path] = '" & Replace(e, "'", "''") & "')"
            End If
        ElseIf Sqlstr = "Report240" Then

            Dim reportName As String = ""
            Dim sharePath As String = ""
            ' Get the active link 
            reportName = Replace(DataHandler.GStr_Tab, "Reports-", "")
            ' Unlike the reports just before it, this one builds its condition on [Share Path] and
            ' appends it unchanged.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Share Path]")


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' These lines continue with implicit line continuation after "&" rather than " _";
                ' the resulting text is the same qualified join on host, sub-folder, folder path
                ' and share name.
                GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName &
                                          objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFiles], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() &
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFilesSecurity] Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() &
                                          objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFiles].[Host Name] = [" & ADConnectionManager.GetSQLDBName() &
                                          "].dbo.[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFilesSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            Else
                ' Bare-name join of parent-folder contents to their security rows.
                GetSQL = " From [tblParentFolder-FoldersFiles], [tblParentFolder-FoldersFilesSecurity] Where [tblParentFolder-FoldersFiles].[Host Name] = [tblParentFolder-FoldersFilesSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
            End If

            ' The condition is appended only when mGlob.ISEmpty reports it as non-empty.
            If Not (mGlob.ISEmpty(sharePath)) Then
                GetSQL = GetSQL & " And " & sharePath
            End If
        ElseIf IsSearchReport = True Then
            Dim sharePath As String = ""
            ' Search results are filtered on [Folder Path], and the condition is appended at the
            ' end of this branch.
            sharePath = GetUNCFolderPathNameSQLCondition(e, "[Folder Path]")
            ' IsAuditReport chooses between the plain power-search tables and the audit
            ' power-search tables; the join and filter shape is the same in both.
            If IsAuditReport = False Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' Security rows are limited to the task named by ReportName. That name is not
                    ' a local of this branch, so it resolves to a member of Reports, not to the
                    ' reportName locals declared in the branches above. Property rows then join on
                    ' task, host, file name, file path and share name. The qualified names leave
                    ' out the task-name part.
                    GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security]" & _
                                         " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]=" & mGlob.Quotes(ReportName) & _
                                         " And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[TaskName] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName] And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" & _
                                         " And [Share Name]=SecShareName "
                Else
                    ' Bare-name version: the task filter is applied to the security table, and the
                    ' property table follows it through the TaskName equality.
                    GetSQL = " From [tblFolders-PowerSearch-Property],[tblFolders-PowerSearch-Security]" & _
                                    " Where [tblFolders-PowerSearch-Security].[TaskName]=" & mGlob.Quotes(ReportName) & _
                                    " And [tblFolders-PowerSearch-Property].[TaskName] = [tblFolders-PowerSearch-Security].[TaskName] And [tblFolders-PowerSearch-Property].[Host Name] = [tblFolders-PowerSearch-Security].[Host Name] " & _
                                    " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" & _
                                    " And [Share Name]=SecShareName "
                End If

            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' Audit search tables in qualified form, with the same task filter and
                    ' five-column join as the plain search.
                    GetSQL = " From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security]" & _
                                         " Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]=" & mGlob.Quotes(ReportName) & _
                                         " And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[TaskName] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName] And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & DataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" & _
                                         " And [Share Name]=SecShareName "
                Else

                    ' Bare-name version of the audit search join.
                    GetSQL = " From [tblFolders-AuditPowerSearch-Property],[tblFolders-AuditPowerSearch-Security]" & _
                                     " Where [tblFolders-AuditPowerSearch-Security].[TaskName]=" & mGlob.Quotes(ReportName) & _
                                     " And [tblFolders-AuditPowerSearch-Property].[TaskName] = [tblFolders-AuditPowerSearch-Security].[TaskName] And [tblFolders-AuditPowerSearch-Property].[Host Name] = [tblFolders-AuditPowerSearch-Security].[Host Name] " & _
                                  " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath]" & _
                                  " And [Share Name]=SecShareName "

                End If

            End If

            ' The [Folder Path] condition is appended unless it is Nothing, for both the audit and
            ' the plain search.
            If Not IsNothing(sharePath) Then
                GetSQL = GetSQL & " And " & sharePath
            End If
        Else
            ' Returning an empty string gives callers no FROM clause for an unknown key.
            GetSQL = ""
        End If
        ' Clears only the local alias; objDataHandler is unchanged.
        DataHandler = Nothing
        ' In this mode the finished fragment is also passed to GetADFromQuery. That happens even
        ' when the fragment is empty, because nothing checks for "" first.
        If EnumMode = 1 Then
            GetADFromQuery(GetSQL)
        End If
    End Function

End Class
