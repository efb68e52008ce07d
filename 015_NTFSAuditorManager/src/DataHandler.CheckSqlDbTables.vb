' Makes sure the SQL Server database and the tables behind one named resource exist, creating the
' database, any missing tables and a few missing columns. CheckSQLDBTables runs in two phases. For
' a fixed list of resources whose database already exists, it opens lObj_ADODBConHnd, runs
' ManageOldFunctionsTable and, for the filter group, AlterFilterTable, and may return at that
' point. Otherwise it creates the database if it is absent, opens lObj_ADODBConHnd1 and runs the
' Create Table and Alter Table statements chosen by the resource name. Table names join
' ADConnectionManager.GetSQLTablesName(), the name from GetTableResName and a fixed suffix. Errors
' go to WriteToLog.
Imports System.IO
Imports System.Windows
Imports System.ComponentModel

Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommonUX
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSAuditor.Collector

Partial Public Class DataHandler


#Region " Functions "

#Region "Functions for AuditLog"

    ''' <summary>
    ''' AStr_Resource picks both the database, through SingleSQLDbName, and the Select Case branch
    ''' that decides which tables to build. The result is True only when the database already
    ''' existed and the method never reached the second phase. That happens when the first
    ''' connection could not be opened, when the filter group finished its upgrade and returned, or
    ''' when an exception was raised in the first phase. Once the second phase starts, the flag is
    ''' reset to False and nothing sets it again, so a completed creation pass returns False.
    ''' </summary>
    Public Function CheckSQLDBTables(AStr_Resource As String) As Boolean

        ' Holds the answer from CheckSQLdbExistence through the first phase and also serves as the
        ' return value. Early exits therefore return what the existence check said, and later
        ' paths return the False written before the second phase.
        Dim lBln_CheckResExist As Boolean
        Dim lBln_tblCheck As Boolean
        ' Declared as Object, so Close and Execute are late-bound calls, resolved at run time on
        ' whatever OpenDBConnectionEx stores. This needs Option Strict Off. A misspelled member
        ' only fails when its line runs. VB resolves late-bound names without regard to case,
        ' which is why both Execute and execute work on these handles.
        Dim lObj_ADODBConHnd As Object
        ' The second connection, which runs every Create Table and Alter Table statement in the
        ' second phase. It starts as Nothing so that CloseDBConnectionEx in the Catch block gets a
        ' defined value even when the exception is raised before this connection is opened.
        Dim lObj_ADODBConHnd1 As Object = Nothing
        ' The database identifier returned by SingleSQLDbName. The same value goes to the
        ' existence check, both opens, CreateSQLDatabase, ManageOldFunctionsTable,
        ' MakeDefaultSQLTablesWithRes, and to the helpers that check columns or tables by database
        ' rather than through an open connection.
        Dim lStr_sqlFileName As String
        ' The resource part of nearly every table name, placed between the GetSQLTablesName()
        ' prefix and a fixed suffix such as tblFilter. The Permission Manager, ViewReport and
        ' saved-profile branches do not use it.
        Dim lStr_tblresname As String = String.Empty
        ' Declared ahead so that the Catch clause can name it without an As clause. The handler
        ' logs through the Err object, which VB fills when it catches the exception, so ex itself
        ' is not read.
        Dim ex As Exception

        lBln_tblCheck = True
        ' The first connection is only opened in the first phase, and only for the listed
        ' resources when their database already exists; on every other path it stays Nothing.
        lObj_ADODBConHnd = Nothing

        Try
            ' A resource of "." is shorthand for the current global resource GStr_Resource. The
            ' substitution must come before the lookups below, so that SingleSQLDbName,
            ' GetTableResName and both Select Case statements see the real name rather than the
            ' dot.
            If (AStr_Resource = ".") Then
                AStr_Resource = GStr_Resource
            End If

            ' Maps the resource to its database. Several resources may share one database; the
            ' per-resource table-name part is what keeps their tables apart inside it.
            lStr_sqlFileName = SingleSQLDbName(AStr_Resource)
            ' Checked before any connection is opened. This flag decides whether the first phase
            ' runs at all and, later, whether CreateSQLDatabase is called before the second
            ' connection is opened.
            lBln_CheckResExist = mGlob.CheckSQLdbExistence(lStr_sqlFileName)
            ' Fetched once and reused in every table name below, so a change to GetTableResName
            ' renames every table this method looks for or creates for that resource.
            lStr_tblresname = GetTableResName(AStr_Resource)

            ' The first phase applies only to these fifteen resource names. Any other name, such
            ' as "Domains" or "Enumerator", goes straight to database creation and the second
            ' phase.
            Select Case (AStr_Resource)
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Power Search", "TempScheduleInfo", "Reports", "Manager Power Search", "SavedShareProfile", "SavedUserProfile", "SavedProfiles", "Vulnerabilities"
                    ' The first phase runs only against a database that already exists; a database
                    ' created further down has no older tables for ManageOldFunctionsTable or
                    ' AlterFilterTable to work on.
                    If (lBln_CheckResExist = True) Then
                        ' If the first connection cannot be opened, the method returns at once
                        ' with True, the value from the existence check, and none of the table
                        ' checks or creations below run for this call.
                        If OpenDBConnectionEx(lObj_ADODBConHnd, lStr_sqlFileName) = False Then
                            Return lBln_CheckResExist
                        End If
                        ' VB's Or does not short-circuit, so IsResourceTableExist is called
                        ' whenever this line runs. For TempScheduleInfo, Filter, Reports, Power
                        ' Search and Vulnerabilities the upgrade runs whatever that call returns.
                        ' For the other listed names it runs only when the call returns True. This
                        ' check passes the resource name without the GetSQLTablesName() prefix,
                        ' unlike most checks in the second phase.
                        If (AStr_Resource = "TempScheduleInfo") Or (AStr_Resource = "Filter") Or (AStr_Resource = "Reports") Or (AStr_Resource = "Power Search") Or IsResourceTableExist(lObj_ADODBConHnd, lStr_tblresname) Or (AStr_Resource = "Vulnerabilities") Then
                            ' ManageOldFunctionsTable receives the database identifier and the
                            ' resource name rather than the open connection, so whatever it does
                            ' happens outside lObj_ADODBConHnd.
                            ManageOldFunctionsTable(lStr_sqlFileName, AStr_Resource)
                            Select Case AStr_Resource
                                ' For the five filter-group names, the first phase finishes the
                                ' job: AlterFilterTable runs, the connection is closed, and the
                                ' method returns True without reaching the per-table creation in
                                ' the second phase. For example, "Filter" with an existing
                                ' database ends here, while "Reports" falls through to the second
                                ' phase.
                                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                    If (lBln_CheckResExist = True) Then
                                        AlterFilterTable(lObj_ADODBConHnd, lStr_tblresname)
                                        ' The connection is closed and cleared before the Return
                                        ' because this exit leaves the method without reaching the
                                        ' closing calls at its end, which deal only with the
                                        ' second connection.
                                        lObj_ADODBConHnd.Close()
                                        lObj_ADODBConHnd = Nothing
                                        Return lBln_CheckResExist
                                    End If
                            End Select
                        End If
                    End If

                ' Names outside the list do nothing in the first phase; their handling lies
                ' entirely in the second phase.
                Case Else

            End Select

            ' A missing database is created before the second connection is opened. If
            ' CreateSQLDatabase returns False, the method still tries to open the connection; when
            ' that open fails, the Select Case is skipped, no tables are created, and the result
            ' is False.
            If (lBln_CheckResExist = False) Then
                If (CreateSQLDatabase(lStr_sqlFileName) = True) Then
                    lBln_tblCheck = False
                End If
            End If

            ' From here on the return value is False on every path, including the Catch, whatever
            ' the second phase creates.
            lBln_CheckResExist = False

            ' The call is relied on to assign the opened connection into lObj_ADODBConHnd1, which
            ' every branch below executes against. If it returns False, control jumps past the
            ' Select Case to the close call.
            If OpenDBConnectionEx(lObj_ADODBConHnd1, lStr_sqlFileName) Then
                ' Each branch builds its resource's table set. A name that matches no Case creates
                ' nothing, and the method simply closes the connection and returns False.
                Select Case AStr_Resource

                    ' The domain and server list resources share one set of four tables.
                    Case "DomainList", "ServerList"
                        ' The guard tests only the combined prefix and resource name, so the four
                        ' tables are created together in one pass when the check reports False; a
                        ' database for which the check reports True is left as it is.
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            ' Example of how a name is built: with a prefix of "P_" and a resource
                            ' name of "RES", this creates [P_REStblDomains]. The & operator binds
                            ' more loosely than +, so prefix + resource name is joined first, with
                            ' the same string result. The brackets make the name a T-SQL delimited
                            ' identifier, which is what allows the hyphens and spaces used in
                            ' names further down. adExecuteNoRecords tells ADO that the statement
                            ' returns no rows, so no Recordset is built.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomains]([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblServers and tblADServers have identical columns; they differ only
                            ' in name, so code reading either one can expect the same three
                            ' fields.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                            ' tblADDomains adds a Forest Name column limited to 100 characters
                            ' alongside the domain name.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)

                        End If

                    ' For the filter group, each table has its own existence check and is created
                    ' alone. Rerunning the method on a database that already has some of them adds
                    ' only the missing ones. The order matters in one place:
                    ' tblFolderPermReportLevelOptions must be created before the column upgrade
                    ' that follows it.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        ' IsTableExist takes the full table name, prefix plus resource name plus
                        ' suffix, without brackets, while the Create Table statement wraps the
                        ' same name in brackets.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFilter") Then
                            ' tblFilter stores one row per filter entry, with Sno as an Integer
                            ' sequence column and Conditions as nvarchar(max), so condition text
                            ' has no fixed length limit.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        ' tblCustomView holds the same level, domain, host and tab keys as
                        ' tblFilter, with SFields as unbounded text in place of the sequence and
                        ' conditions.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCustomView") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , adExecuteNoRecords)
                        End If

                        ' Domain and host names here are limited to 25 characters. SQL Server
                        ' rejects longer values with a truncation error unless ANSI_WARNINGS is
                        ' off.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFavorites") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                        End If

                        ' tblSchedules stores Host Input Option as an Integer next to text columns
                        ' for level, tab and option.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSchedules") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , adExecuteNoRecords)
                        End If

                        ' tblScheduleMast has the same delivery columns as tblScheduledReports
                        ' (export, print, e-mail, SMTP, zip and display name), but keys them by
                        ' Src Name where tblScheduledReports uses Report Name.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduleMast") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        ' tblScheduleMain pairs each TaskName with a TaskType of up to 50
                        ' characters.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduleMain") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , adExecuteNoRecords)
                        End If

                        ' tblTipSetting has a single one-character column, so any value stored
                        ' there is at most one character.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblTipSetting") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblTipSetting] ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                        End If

                        ' tblUsefulKeys is a one-column list of key names.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUsefulKeys") Then
                            lObj_ADODBConHnd1.Execute("create table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        ' Property names and values in tblCustomPropertySettings are each limited
                        ' to 50 characters.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCustomPropertySettings") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)
                        End If

                        ' tblCriteria1 and tblCriteria2 have the same shape, TaskName plus
                        ' ReportID plus one criteria column, and differ only in that column's
                        ' name.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria1") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria1] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                        End If

                        ' The second criteria table is checked separately, so a database that has
                        ' only tblCriteria1 gains tblCriteria2 here.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria2") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria2] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                        End If

                        ' The tbltCustomList name is used exactly as written; code that reads it
                        ' must use the same spelling, including the Nodenvarchar column.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tbltCustomList") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tbltCustomList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                        End If

                        ' tblDomSummaryHostsList and tblDomainSummaryHostsList further down are
                        ' distinct tables. This one has no Report Name column and limits domain
                        ' and host to 25 characters.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomSummaryHostsList") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomSummaryHostsList] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                        End If

                        ' tblDomScanOption stores an Integer Option Number per task and domain,
                        ' next to the wider tblDomainScanOption created further down.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomScanOption") Then
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomScanOption] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , adExecuteNoRecords)
                        End If

                        ' The four-column tblDomainSummaryHostsList carries a Report Name column.
                        ' The "Domains" branch creates a two-column table under the same suffix,
                        ' so its shape depends on which branch created it.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainSummaryHostsList") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        ' tblDomainScanOption adds Report Name and a 255-character domain to the
                        ' Integer scan option.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainScanOption") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                        End If

                        ' tblHostsListForObjectEnum stores an Integer HostOption and a ProfileName
                        ' per host and report. The same shape appears in most later branches.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        ' SQL Server bit columns such as Include subFolders and IsEnumerateShare
                        ' come back through ADO as Boolean values. Folder Path is unbounded, while
                        ' ServerName is limited to 255 characters.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                        End If

                        ' tblAccountsList pairs accounts with a task, report and server. In this
                        ' branch ReportID comes second, while later branches place it last, so
                        ' only inserts that name their columns work against both layouts.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList]([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        ' Options are stored as short strings, nvarchar(3) or nvarchar(6), rather
                        ' than as bit. A freshly created table already has all six columns checked
                        ' below, so on that path the upgrade block adds nothing.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3),[CanValidate] nvarchar(6),[SkipCollection] nvarchar(6),[ValdSMTPServer] nvarchar(50),[ValdMailBody]nvarchar(max),[ValdMailSubject]nvarchar(255),[ValdFromAddress] nvarchar(max),[ValdToAddress] nvarchar(max),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max),[PermissionDetails] varchar(max),[AccountDetails] varchar(max),[ExcludeInheritance] nvarchar(6),[FilterConditions] nvarchar(max),[CustomFields] nvarchar(max),[Include Member] nvarchar(3), [Unknown] nvarchar(15), [Disabled] nvarchar(15), [Expired] nvarchar(15),[Include Files] nvarchar(3), [IsGridGrouping] nvarchar(3))", , adExecuteNoRecords)
                        End If

                        ' The upgrade runs whenever the table exists, including straight after it
                        ' was created above. CheckColumnExist is given the database identifier and
                        ' bracketed table and column names, not the open connection.
                        If IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions") Then
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[CustomFields]") Then
                                ' Each column has its own existence check and its own Alter Table,
                                ' so a table that lacks only some of these columns gains exactly
                                ' those, in any combination.
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [CustomFields] varchar(max)", , adExecuteNoRecords)
                            End If
                            ' Unknown, Disabled and Expired are each added as 15-character text
                            ' when missing.
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[Unknown]") Then
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [Unknown] varchar(15)", , adExecuteNoRecords)
                            End If
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[Disabled]") Then
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [Disabled] varchar(15)", , adExecuteNoRecords)
                            End If
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[Expired]") Then
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [Expired] varchar(15)", , adExecuteNoRecords)
                            End If
                            ' Include Files is added as a three-character flag, the same width as
                            ' the other yes/no options in this table.
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[Include Files]") Then
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [Include Files] varchar(3)", , adExecuteNoRecords)
                            End If
                            ' IsGridGrouping is the last column in the fresh schema, and this is
                            ' its upgrade counterpart.
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions]", "[IsGridGrouping]") Then
                                lObj_ADODBConHnd.execute("alter Table [" & ADConnectionManager.GetSQLTablesName() & lStr_tblresname & "tblFolderPermReportLevelOptions] add [IsGridGrouping] nvarchar(3)", , adExecuteNoRecords)
                            End If
                        End If

                        ' This copy of tblReportHostInputSettings includes TaskName. The Reports
                        ' and Comparison branches create the same suffix without it.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        End If

                        ' tblConfigSettings pairs a server name with an e-mail address.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblConfigSettings") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        ' tblScheduledReports uses the same delivery columns as tblScheduleMast,
                        ' keyed by Report Name.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduledReports") Then
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        ' In the second phase AlterFilterTable runs on the second connection when
                        ' the resource check reports False. In the first phase it runs on the
                        ' first connection, after the check has passed.
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            AlterFilterTable(lObj_ADODBConHnd1, lStr_tblresname)
                        End If

                        ' Level selection is stored as four bit flags plus an Integer depth and a
                        ' short suffix. The same layout appears as tblFolderLevelsBR and
                        ' tblVulnerabilitiesFolderLevels in other branches.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermSpecificLevels") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermSpecificLevels] ([TaskName] nvarchar(255), [Folder Path] nvarchar(max), [ReportID] nvarchar(50),  [Include Upto] bit,[Include OnlyOn] bit,[Include After] bit,[Include LeafNodes] bit,[Sub-Folder Levels] Int,[Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                        End If

                    ' TempScheduleInfo creates its scheduling tables as one batch under a single
                    ' guard, so they are created together or not at all. Only
                    ' tblFolderPermSpecificLevels has its own check.
                    Case "TempScheduleInfo"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            ' Same schema as the filter group's tblScheduledReports. The extra
                            ' spaces inside the statement are ignored by SQL Server.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , adExecuteNoRecords)
                            ' Column names without spaces, such as TaskName and ReportID, need no
                            ' brackets. Brackets are only required for names that contain spaces
                            ' or collide with reserved words.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ' Same full option layout as the filter group, including
                            ' IsGridGrouping, so this path needs no column upgrade.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3),[CanValidate] nvarchar(6),[SkipCollection] nvarchar(6),[ValdSMTPServer] nvarchar(50),[ValdMailBody]nvarchar(max),[ValdMailSubject]nvarchar(255),[ValdFromAddress] nvarchar(max),[ValdToAddress] nvarchar(max),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max), [PermissionDetails] varchar(max), [AccountDetails] varchar(max),[ExcludeInheritance] nvarchar(6),[FilterConditions] nvarchar(max),[CustomFields] nvarchar(max),[Include Member] nvarchar(3), [Unknown] nvarchar(15), [Disabled] nvarchar(15), [Expired] nvarchar(15),[Include Files] nvarchar(3), [IsGridGrouping] nvarchar(3))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        End If
                        ' Checked outside the batch guard, so a database whose scheduling tables
                        ' already exist still gains this table when it is missing.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermSpecificLevels") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermSpecificLevels] ([TaskName] nvarchar(255), [Folder Path] nvarchar(max), [ReportID] nvarchar(50),  [Include Upto] bit,[Include OnlyOn] bit,[Include After] bit,[Include LeafNodes] bit,[Sub-Folder Levels] Int,[Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                        End If

                    ' For Domains, MakeDefaultSQLTablesWithRes runs first, with the connection,
                    ' database identifier and resource name, before the domain-scoped tables are
                    ' added.
                    Case "Domains"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            MakeDefaultSQLTablesWithRes(lObj_ADODBConHnd1, lStr_sqlFileName, lStr_tblresname)
                            ' tblDomainSummary stores free-form attribute text per domain and
                            ' host.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblDomainSummaryHostsList has only domain and host, unlike the
                            ' four-column table of the same suffix created in the filter group and
                            ' TempScheduleInfo branches.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers is narrower than the DomainList copy: 25, 65 and 15
                            ' characters in place of 255. Longer values raise a truncation error
                            ' under default SQL Server settings.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            ' tblDisk here leads with Domain Name. The Resources branch creates
                            ' the same suffix without it, so column positions differ between the
                            ' two.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            ' tblDiskSecurity names its host column Server Name, while most other
                            ' tables in this branch use Host Name.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            ' tblOther keeps usage and resource type as text, with paths
                            ' unbounded.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            ' Profile Type is an Integer; the profile name is limited to 150
                            ' characters, as in the other profile tables.
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblShares uses the column names Shares Name and Shares Path, which
                            ' queries must match exactly.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            ' Each folder row carries its share, sub-folder text, full path and
                            ' owner.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' tblFolderSecurity holds one row per permission entry on a folder.
                            ' Inherited is stored as up-to-six-character text rather than bit.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ' SNo is stored as text of up to ten characters here. The Reports
                            ' branch's user-group file tables store SNo as Int, so sorting by it
                            ' differs between them.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            ' The file security table mirrors tblFolderSecurity, with columns
                            ' named for folders or files.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' Both names share this table set, which has no Domain Name column and adds
                    ' printer, session and open-file tables.
                    Case "Resources", "Shares and Resources"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            MakeDefaultSQLTablesWithRes(lObj_ADODBConHnd1, lStr_sqlFileName, lStr_tblresname)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            ' tblPrinter keeps Location as unbounded text and the other printer
                            ' fields as 255-character text.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)
                            ' Time and Idle Time are bigint, so durations beyond the 32-bit range
                            ' still fit.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
                            ' Read, Write and Create are three-character text flags; Locks is
                            ' bigint.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ' Same schema as the Domains copy of tblProfileComputerList.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' EvalSettings needs only tblEvalInfo. The short domain name is limited to 32
                    ' characters, the DNS name to 255.
                    Case "EvalSettings"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            lObj_ADODBConHnd1.Execute("Create Table   [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' Enumerator creates its account tables before calling
                    ' MakeDefaultSQLTablesWithRes, the reverse of the Domains and Resources
                    ' branches.
                    Case "Enumerator"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            ' tblDCAllAccounts differs from tblAllAccounts only in that Account
                            ' Name is unbounded.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            MakeDefaultSQLTablesWithRes(lObj_ADODBConHnd1, lStr_sqlFileName, lStr_tblresname)
                        End If
                        ' Checked separately, so an Enumerator database whose other tables already
                        ' exist still gains tblDCAllAccounts when it is missing. On a fresh
                        ' database the batch above has already created it.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname + "tblDCAllAccounts") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' Reports builds its whole table set under a single guard. The separate checks
                    ' after the batch add tables to databases where the guard found the set
                    ' already present.
                    Case "Reports"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            ' ErrorNumber is bigint, so any 32-bit error code, including negative
                            ' HRESULT values, fits.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                            ' ReportStatus holds at most two characters. The window handle and the
                            ' report date are kept as text, so any date handling happens in the
                            ' code that reads them.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ' This tblDomains has one 255-character column, the same as the
                            ' DomainList copy.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers has no Server Type column, unlike the DomainList and
                            ' Domains copies.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Access Type] nvarchar(255) , [Security] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)
                            ' The user-group tables come in pairs: a folder table of rows keyed by
                            ' host, share and path, and a matching security table of permission
                            ' entries for those folders.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' The security half carries SID, account type and membership columns
                            ' as unbounded text, along with FullFolderPath for joining back to
                            ' folder rows.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' In the SOX folder table Folder Path is limited to 255 characters,
                            ' where the other folder tables use nvarchar(max).
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-SOXUserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-SOXUserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)

                            ' tblFolders-SOXPermissions stores a group's managing DN as unbounded
                            ' text next to its e-mail and folder manager.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-SOXPermissions]([Folder Path] nvarchar(255), [Folder Name] nvarchar(255), [Group Name] nvarchar(255), [ManagedBy(Dn)] nvarchar(max), [E-mail] nvarchar(255), [FolderManager] nvarchar(255))", , adExecuteNoRecords)

                            ' ReportID sits after Include subFolders here, while the filter-group
                            ' copy places it second. Only inserts that name their columns work
                            ' against both layouts.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            ' Same column order as the Vulnerabilities and Power Search copies,
                            ' with ReportID last.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' The permissions security table keeps the inherited-or-explicit type
                            ' as unbounded text in a column whose name includes parentheses and an
                            ' ampersand, which the brackets allow.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' The effective-permission tables name the account column User/Group
                            ' Name and the rights column Effective Permissions, not User Name and
                            ' Security.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max),[Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' The file effective-permission table pairs with the security table
                            ' that follows, keyed by host, share and file path.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255),[Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max),[Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' tblServers1 repeats the narrow 25, 65 and 15 widths of the Domains
                            ' copy of tblServers.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            ' Reports gets the full option layout, including IsGridGrouping.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3),[CanValidate] nvarchar(6),[SkipCollection] nvarchar(6),[ValdSMTPServer] nvarchar(50),[ValdMailBody]nvarchar(max),[ValdMailSubject]nvarchar(255),[ValdFromAddress] nvarchar(max),[ValdToAddress] nvarchar(max),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max),[PermissionDetails] varchar(max),[AccountDetails] varchar(max),[ExcludeInheritance] nvarchar(6),[FilterConditions] nvarchar(max),[CustomFields] nvarchar(max),[Include Member] nvarchar(3), [Unknown] nvarchar(15), [Disabled] nvarchar(15), [Expired] nvarchar(15),[Include Files] nvarchar(3), [IsGridGrouping] nvarchar(3))", , adExecuteNoRecords)
                            ' SNo is Int in the user-group file tables, unlike the text SNo in the
                            ' Domains and Resources tblFiles.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] Int, [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] Int, [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' tblDomains1 limits domain names to 25 characters.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                            ' This tblReportHostInputSettings has no TaskName column, so rows here
                            ' are keyed by domain and report only.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        ' The tables checked one by one after the batch guard reach databases
                        ' whose Reports set already exists. On a fresh database, those that the
                        ' batch has already created are found and left alone.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AppliedPolicy") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AppliedPolicy]    ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Applied Policy] nvarchar(255),[Owner] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Users-DACFolderPermissions") Then
                            ' The DAC folder table has the same seven columns as the other folder
                            ' halves.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-Users-DACFolderPermissions]    ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255),[Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                        End If
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-User-DACFolderPermissionsSecurity") Then
                            ' The DAC security table records the applied policy and what limited
                            ' access, in place of membership columns.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-User-DACFolderPermissionsSecurity]    ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[Applied Policy] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Access Limited by] nvarchar(255) ,[Account Type] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCAPDetails") Then
                            ' tblCAPDetails keeps one rule value per policy and domain.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCAPDetails]    ([Domain Name] nvarchar(255), [Policy Name] nvarchar(255),[Rule Value] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCARDetails") Then
                            ' tblCARDetails keeps rule conditions as unbounded text per user and
                            ' access type.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCARDetails]    ([Rule Name] nvarchar(255), [Rule Condition] nvarchar(max),[User Name] nvarchar(255), [Access Type] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        ' Only runs when the table is absent. A table created here has every
                        ' option column except IsGridGrouping, unlike the one the batch creates.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions") Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3),[CanValidate] nvarchar(6),[SkipCollection] nvarchar(6),[ValdSMTPServer] nvarchar(50),[ValdMailBody]nvarchar(max),[ValdMailSubject]nvarchar(255),[ValdFromAddress] nvarchar(max),[ValdToAddress] nvarchar(max),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max),[PermissionDetails] varchar(max),[AccountDetails] varchar(max),[ExcludeInheritance] nvarchar(6),[FilterConditions] nvarchar(max),[CustomFields] nvarchar(max),[Include Member] nvarchar(3), [Unknown] nvarchar(15), [Disabled] nvarchar(15), [Expired] nvarchar(15),[Include Files] nvarchar(3))", , adExecuteNoRecords)
                        End If
                        ' Folder Path here is limited to 255 characters, while
                        ' tblFolderPermSpecificLevels uses nvarchar(max) for the same column.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderLevelsBR") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderLevelsBR] ([TaskName] nvarchar(255),[Folder Path] nvarchar(255), ReportID nvarchar(50), [Include Upto] bit, [Include OnlyOn] bit, [Include After] bit, [Include LeafNodes] bit, [Sub-Folder Levels] Int, [Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                        End If

                    ' Comparison builds its own status, comparison, option and level tables under
                    ' a single guard.
                    Case "Comparison"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCompare-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' Each comparison row records a Change Type and a Color Type as text,
                            ' with an int S No for ordering.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCompare-FolderSecurity] ([Host Name] nvarchar(255), [Share Name] nvarchar(255),[Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [User Name] nvarchar(255), [Permissions] nvarchar(max),[Access Type] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Change Type] nvarchar(max),[Color Type] nvarchar(255),[S No] int)", , adExecuteNoRecords)
                            ' This tblFolderPermReportLevelOptions has only four columns, so code
                            ' written against the fuller layout in other branches does not fit a
                            ' Comparison database.
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [ExcludeInheritance] nvarchar(6), [Include Sub-Folders] nvarchar(6))", , adExecuteNoRecords)
                            ' The level table uses Task Name with a space and Compare-prefixed
                            ' flags, unlike TaskName and Include-prefixed flags elsewhere.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCompareFolderLevels] ([Task Name] nvarchar(255), [Server Name] nvarchar(255), [Folder Path] nvarchar(max),[Compare Upto] bit,[Compare OnlyOn] bit, [Compare After] bit, [Compare LeafNodes] bit, [Sub-Folder Levels] int, [Suffix Value] nvarchar(6),[Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCompareExportFile-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' The export security table leads with Folder Path and has no host or
                            ' share columns.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblCompareExportFile-FolderSecurity] ([Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255), [User Name] nvarchar(255), [Access Type] nvarchar(255), [Inherited] nvarchar(6), [Permissions] nvarchar(max), [Apply To] nvarchar(255), [Change Type] nvarchar(max), [Color Type] nvarchar(255), [S No] int)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' Vulnerabilities creates one folder table and one security table per check
                    ' type, plus options, status and level tables, under a single guard.
                    Case "Vulnerabilities"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table  [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' A shorter option layout with Show Exact Permissions, which none of
                            ' the filter-group columns cover.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3), [Include Member] nvarchar(3),[Show Exact Permissions] nvarchar(3),[CanHighlight] nvarchar(15),[ErrorDetails] nvarchar(max),[IncludeErrors] nvarchar(15))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] int)", , adExecuteNoRecords)
                            ' This tblStatus adds a leading TaskName, unlike the Reports and
                            ' Comparison copies.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblExplicit-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            ' The security tables in this branch add an Object Type column of up
                            ' to ten characters, alongside FullFolderPath.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblExplicit-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblBrokenInheritance-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblBrokenInheritance-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOrphaned-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblOrphaned-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDisabledAccount-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDisabledAccount-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDestructiveAccess-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDestructiveAccess-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDenyAccess-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblDenyAccess-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblEffectivePermissions-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' In this security table Account Type comes before Effective
                            ' Permissions, which differs from the Reports layout.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblEffectivePermissions-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Account Type] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblIndirectInherited-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' The indirect-inheritance security table adds Inherited From as
                            ' unbounded text and has no membership columns.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblIndirectInherited-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Inherited From] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHiddenGroup-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar (255), [Folder Path] nvarchar(max), [Owner] nvarchar (255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHiddenGroup-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' tblVulnerabilitiesFolderLevels uses the same flags as
                            ' tblFolderPermSpecificLevels.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblVulnerabilitiesFolderLevels] ([TaskName] nvarchar(255), [Folder Path] nvarchar(max), ReportID nvarchar(50), [Include Upto] bit,[Include OnlyOn] bit,[Include After] bit,[Include LeafNodes] bit,[Sub-Folder Levels] Int,[Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFiles] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255), [Full Path] nvarchar(max))", adExecuteNoRecords)
                            ' In the parent-folder security table the membership columns are
                            ' limited to 255 characters, not unbounded as in the other security
                            ' tables here.
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFilesSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(255),[Member Type] nvarchar(255),[Sub-Group Members] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                        End If
                        ' These two checks use IsTableExistInDB with the database identifier
                        ' rather than the connection. They add the parent-folder pair to databases
                        ' where the batch guard skipped creation; on a fresh database the batch
                        ' has already made both.
                        If Not IsTableExistInDB(lStr_sqlFileName, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFiles") Then
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFiles] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255), [Full Path] nvarchar(max))", adExecuteNoRecords)
                        End If
                        If Not IsTableExistInDB(lStr_sqlFileName, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFilesSecurity") Then
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblParentFolder-FoldersFilesSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(255),[Member Type] nvarchar(255),[Sub-Group Members] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                        End If
                        ' Adds IsEnumerateShare as a bit column when an existing
                        ' tblSharedFoldersList lacks it. Tables created by the batch above already
                        ' have the column.
                        If IsTableExist(lObj_ADODBConHnd, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList") Then
                            If Not CheckColumnExist(lStr_sqlFileName, "[" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList]", "[IsEnumerateShare]") Then
                                lObj_ADODBConHnd1.execute("alter table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] Add [IsEnumerateShare] bit", , adExecuteNoRecords)
                            End If
                        End If

                    ' Power Search creates a batch under one guard, then checks further tables one
                    ' by one so that existing databases gain them.
                    Case "Power Search"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname) Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ' tblError stores an int error number with the item name and an
                            ' unbounded message.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            ' The selected-type tables hold one name per row for a task; the
                            ' permission variants add a five-character Type.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255), [Full Path] nvarchar(max))", , adExecuteNoRecords)
                            ' Permissions, extra permissions and special permissions are each
                            ' unbounded text columns in the search security table.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            ' Account enumeration stores a domain controller and a workstation
                            ' source, each with an Integer option.
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                            ' Start and end strings for folder searches are limited to 255
                            ' characters each.
                            lObj_ADODBConHnd1.execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblPowerSearchFolderSearchoption]([TaskName] nvarchar(255),[SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        ' The Power Search option layout adds Exact and Not Exact flags and
                        ' CustomFields, but has no validation or e-mail columns.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max),[PermissionDetails] varchar(max),[AccountDetails] varchar(max), [Exact] nvarchar(3), [Not Exact] nvarchar(3), [CustomFields] varchar(max))", , adExecuteNoRecords)
                        End If
                        ' Each account-selection choice is stored as a three-character flag.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblExactAccountsList") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblExactAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),   [All Account] nvarchar(3), [Account Type] nvarchar(3), [Select Account] nvarchar(3), [User Account] nvarchar(3), [Group Account] nvarchar(3), [ExactAccount] nvarchar(3), [NotExactAccount] nvarchar(3), [ShowExactAccount] nvarchar(3), ReportID nvarchar(50))", , adExecuteNoRecords)
                        End If
                        ' Inheritance Mode is an Integer; the account-kind selections are
                        ' five-character text.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSearchReports") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , adExecuteNoRecords)
                        End If
                        ' The audit tables are added one by one, so a Power Search database
                        ' created before them gains them here.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedAuditTypes") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblSelectedAuditTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                        End If
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAuditSelectedPermissions") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblAuditSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                        End If

                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Property") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Security") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Additional Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)
                        End If

                        ' On a fresh database the batch has already created this table, so this
                        ' check only matters where the batch guard was skipped.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Property") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Security") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Property") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255), [Full Path] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Security") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolders-AuditPowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Additional Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                        End If

                        ' Same layout as the Reports branch's tblFolderLevelsBR.
                        If Not IsTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderLevelsBR") Then
                            lObj_ADODBConHnd1.Execute("Create Table [" & ADConnectionManager.GetSQLTablesName() + lStr_tblresname & "tblFolderLevelsBR] ([TaskName] nvarchar(255),[Folder Path] nvarchar(255), ReportID nvarchar(50), [Include Upto] bit, [Include OnlyOn] bit, [Include After] bit, [Include LeafNodes] bit, [Sub-Folder Levels] Int, [Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                        End If

                    ' Unlike the branches above, names here have no GetSQLTablesName() prefix: the
                    ' guard and every table use the resource name alone.
                    Case "Manager Power Search"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, lStr_tblresname) Then
                            ' This tblSharedFoldersList has no IsEnumerateShare column, and no
                            ' upgrade in this branch adds it.
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' A three-column option layout, smaller than the Power Search one.
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create table [" & lStr_tblresname & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , adExecuteNoRecords)
                            ' The property table here has Full Path but no Share Path, unlike the
                            ' Power Search copy.
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Full Path] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.Execute("Create Table [" & lStr_tblresname & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                            lObj_ADODBConHnd1.execute("Create Table [" & lStr_tblresname & "tblPowerSearchFolderSearchoption]([TaskName] nvarchar(255),[SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                        End If

                        'Manager Reports

                    Case "Permission Manager"


                        ' The Permission Manager statements have no existence checks and use fixed
                        ' names without any prefix. If a table already exists, Execute raises an
                        ' error, control passes to the Catch, which logs it and closes the
                        ' connection, the remaining statements do not run, and the method returns
                        ' False.
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        ' ACE type names are limited to 25 characters in the Grant, Revoke and
                        ' Replace selections.
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)

                        ' Apply-onto options store a name with a three-character Mode.
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                        ' Apply rules are five separate three-character flags per task.
                        lObj_ADODBConHnd1.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3))", , adExecuteNoRecords)

                        lObj_ADODBConHnd1.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)

                        ' Grant search reports keep profile and account-kind choices but no
                        ' Inheritance Mode.
                        lObj_ADODBConHnd1.Execute("Create Table [tblGrantSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)

                        lObj_ADODBConHnd1.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)

                        ' tblManagerReports stores each result as path, account, security,
                        ' inheritance, apply-to and access type, all as 255-character text.
                        lObj_ADODBConHnd1.execute("Create Table [tblManagerReports] ([Path] nvarchar(255),[AccountName] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(255), [ApplyTo] nvarchar(255),[AccessType] nvarchar(255))", , adExecuteNoRecords)

                        'Revoke 
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeoptions] ([TaskName] nvarchar(255),[Revokemode] nvarchar(3), [ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3), [ReplacePermissions] nvarchar(3))", , adExecuteNoRecords)
                        ' The Revoke tables repeat the Grant layout, plus orphaned SIDs, search
                        ' strings and level options.
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeSelectedOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                        ' Revoke and Replace folder lists add an Include Files bit to the usual
                        ' folder list columns.
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeFolderSearch]  ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                        ' Revoke levels are stored as three-character flags with an Integer depth,
                        ' rather than the bit flags of tblFolderPermSpecificLevels.
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)

                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                        ' Revoke and Replace search reports add a ShareProfile column that the
                        ' Grant version lacks.
                        lObj_ADODBConHnd1.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                        'Copy 
                        lObj_ADODBConHnd1.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        ' The Copy tables hold separate source and target folder lists, share and
                        ' account indexes, and the accounts chosen for copying.
                        lObj_ADODBConHnd1.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblCopySourceFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        ' Copy search reports keep both a source and a target share profile.
                        lObj_ADODBConHnd1.Execute("Create Table [tblCopySearchReports] ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[SourceShareProfile] nvarchar(255),[TargetShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)

                        ' Copy apply rules extend the Grant flags with inheritance and selection
                        ' flags, all three-character text.
                        lObj_ADODBConHnd1.execute("Create Table [tblCopySelectedApplyRules] ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3), [SelectAll] nvarchar(3), [SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3), [SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , adExecuteNoRecords)

                        ' tblCopyShareIndex and tblCopyAccountIndex have identical columns, both
                        ' with a ShareIndex Integer.
                        lObj_ADODBConHnd1.execute("Create Table [tblCopyShareIndex] ([TaskName] nvarchar(255), [ReportID] nvarchar(255), ServerName nvarchar(255), [ShareIndex] Integer, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblCopyAccountIndex] ([TaskName] nvarchar(255), [ReportID] nvarchar(255), ServerName nvarchar(255), [ShareIndex] Integer, [DomainName] nvarchar(255))", , adExecuteNoRecords)

                        ' Selected accounts carry SID and two flag columns as 50-character text.
                        lObj_ADODBConHnd1.execute("Create Table [tblCopySelectedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50),[AccountSID] nvarchar(255),[IFlg] nvarchar(50),[PFlg] nvarchar(50))", , adExecuteNoRecords)
                        ' Checked accounts carry an Integer Index and a ReportID instead of SID
                        ' and flags.
                        lObj_ADODBConHnd1.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [Index] Integer, [ReportID] nvarchar(50))", , adExecuteNoRecords)
                        'Replace Permissions 
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceoptions] ([TaskName] nvarchar(255),[ReplaceExistAccount] nvarchar(3), [ReplaceNewAccount] nvarchar(3))", , adExecuteNoRecords)
                        ' The Replace tables mirror the Revoke tables, with separate lists for
                        ' existing and replacement user accounts.
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] Integer, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                        ' Replace levels use the same flag-and-depth layout as the Revoke levels.
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceLevels]  ([TaskName] nvarchar(255),[ReplaceUpto] nvarchar(3),[ReplaceOnlyon] nvarchar(3),[ReplaceAfter] nvarchar(3),[ReplaceLeafnodes] nvarchar(3),[SubFolderLevel] Integer,[ReplaceSuffix] nvarchar(3))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSearchStringlist]  ([TaskName] nvarchar(255), [StartStrings] nvarchar(255), [EndStrings] nvarchar(255))", , adExecuteNoRecords)
                        'CAP
                        lObj_ADODBConHnd1.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[ShareProfile] nvarchar(255))", , adExecuteNoRecords)
                        ' The CAP tables pair search reports with a list of the selected central
                        ' policies per task.
                        lObj_ADODBConHnd1.execute("Create Table [tblCentralPolicyDetails] ([TaskName] nvarchar(255), [Policy Name] nvarchar(255), [Selected Policy] nvarchar(255))", , adExecuteNoRecords)
                        ' In the CAP folder lists Include subFolders and Include Files are
                        ' three-character text, not bit.
                        lObj_ADODBConHnd1.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        'CAP Revoke options
                        lObj_ADODBConHnd1.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[ShareProfile] nvarchar(255))", , adExecuteNoRecords)
                        ' The CAP revoke tables mirror the CAP apply tables, with two revoke
                        ' option flags.
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] nvarchar(255), [Policy Name] nvarchar(255), [Selected Policy] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , adExecuteNoRecords)
                        ' Both columns of tblManagerCAPReports are unbounded text.
                        lObj_ADODBConHnd1.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] nvarchar(max), [CAP Name] nvarchar(max))", , adExecuteNoRecords)

                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                        ' The old permissions of each selected entry are kept as 255-character
                        ' text.
                        lObj_ADODBConHnd1.execute("Create Table [tblReplaceSelectedEntries]  (TaskName nvarchar(255), [User Name] nvarchar(255), [Share Path] nvarchar(255), [Old Permissions] nvarchar(255))", , adExecuteNoRecords)

                    ' Like Permission Manager, ViewReport creates fixed-name tables without
                    ' checks, so on a database that already has them the first Create Table raises
                    ' an error and the Catch handles it.
                    Case "ViewReport"

                        ' In tblViewReport the Date column is text of up to 50 characters, so
                        ' dates are stored in whatever string form the writer produces.
                        lObj_ADODBConHnd1.execute("Create Table [tblViewReport] ([TaskName] nvarchar(max), [Account Name] nvarchar(max), [Date] nvarchar(50), [Share Path] nvarchar(max),[Permissions] nvarchar(max),[AccessType] nvarchar(255),[ApplyOnTo] nvarchar(255), [Action Performed] nvarchar(max), [Task Status] nvarchar(max))", , adExecuteNoRecords)
                        ' In tblCAPHistory Date is a SQL Server date column, so values must
                        ' convert to a date on insert, unlike tblViewReport.
                        lObj_ADODBConHnd1.execute("Create Table [tblCAPHistory] ([TaskName] nvarchar(max), [Date] Date, [Share Path] nvarchar(max),[Policy Name] nvarchar(255), [Action Performed] nvarchar(max), [Task Status] nvarchar(max))", , adExecuteNoRecords)

                    ' The saved-profile branches use fixed suffixes after the prefix, not
                    ' lStr_tblresname, so their table names do not depend on GetTableResName.
                    Case "SavedShareProfile"
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + "SCPRSHAREtblShareSavedProfileDetails") Then
                            ' Execute is called with the command alone, so ADO uses its default
                            ' options and may build a Recordset for a statement that returns no
                            ' rows.
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + "SCPRSHAREtblShareSavedProfileDetails] ([Profile Name] nvarchar(150), [Share Path] nvarchar(255), [Domain Name] nvarchar(255))")
                        End If

                    Case "SavedUserProfile"
                        ' The guard checks only tblUserSavedProfiles, and both user-profile tables
                        ' are created together when it reports False.
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + "SCPRUSERtblUserSavedProfiles") Then
                            ' Account-kind selections are bit columns here, unlike the
                            ' five-character text used by the search report tables.
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + "SCPRUSERtblUserSavedProfiles] ([Profile Name] nvarchar(255), [Profile Type] Integer,[Scan Profile Name] nvarchar(255), [Version] nvarchar(20),[Is UserAccount] Bit,[Is LocalGroup] bit ,[Is GlobalGroup] bit,[Host Name] nvarchar(255),[Domain Name] nvarchar(255))")
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + "SCPRUSERtblUserSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Scan Profile Name] nvarchar(255), [Account Name] nvarchar(255) ,[Account Type] nvarchar(150),[Host Name] nvarchar(255))")
                        End If

                    Case "SavedProfiles"
                        ' As with user profiles, the guard checks only the first table and creates
                        ' both.
                        If Not IsResourceTableExist(lObj_ADODBConHnd1, ADConnectionManager.GetSQLTablesName() + "SCPRCOMPtblSavedProfiles") Then
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + "SCPRCOMPtblSavedProfiles] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Version] nvarchar(20), [Obsolete] bit)")
                            ' OS Type Mask is an Integer, stored per host together with its
                            ' domain, IP address and data source.
                            lObj_ADODBConHnd1.Execute("Create table [" & ADConnectionManager.GetSQLTablesName() + "SCPRCOMPtblSavedProfileDetails] ([Profile Name] nvarchar(150), [Profile Type] Integer, [OS Type Mask] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [IP Address] nvarchar(100), [Data Source] nvarchar(255))")
                        End If

                End Select

            End If
            ' Closes the second connection on the normal path. It is also reached when the open
            ' failed, so CloseDBConnectionEx receives whatever the open call left in the handle.
            CloseDBConnectionEx(lObj_ADODBConHnd1)

        Catch ex
            ' The log entry carries the number and description from the Err object, the module
            ' name and this method's name. The function then falls through to return the flag's
            ' value at the time of the error.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDBTables")
            ' Closes the second connection on the error path, since the normal close call is
            ' skipped once an exception is raised.
            CloseDBConnectionEx(lObj_ADODBConHnd1)
        End Try

        ' Returns False for every run that reached the second phase, and the existence-check value
        ' for the early exits and for errors raised before that phase.
        Return lBln_CheckResExist

    End Function

#End Region

#End Region

End Class
