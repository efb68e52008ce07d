' Checks that one module's SQL database exists and holds that module's tables, and when it has to
' create the database it runs a fixed list of CREATE TABLE statements chosen by module name. The
' module name flows through SQLDbName to a database name, then through CheckSQLdbExistence. That
' result decides between two paths: CheckNewTablesSQL and RegisterPrimaryKeys for an existing
' list/filter/schedule database, or CreateSQLDatabase followed by the table list for a missing
' one. Option Strict Off is what lets both connections be declared as Object and still call
' Execute and Close through late binding, with no ADO type reference in this file.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler

#Region "Function: Check SQL Database"
    ''' <summary>
    ''' Makes sure the SQL database for one module exists and holds the tables that module expects.
    ''' The module is named by AStr_Resource, and "." means the current global resource. A missing
    ''' database is created and filled with the module's tables. An existing one is only touched for
    ''' the seven list/filter/schedule names. The result is True only when the database was already
    ''' there and the method left the Try before the table-creation step. That covers the early exit
    ''' after RegisterPrimaryKeys, a failed open, and an exception inside the existing-database
    ''' branch. Every path that reaches the table-creation step returns False, including a freshly
    ''' created database, so the result cannot be read as "the tables now exist".
    ''' </summary>
    Public Function CheckSQLDB(ByVal AStr_Resource As String) As Boolean

        ' bln_report starts as the existence result and is reset to False before the
        ' table-creation block, so the one variable also carries the return value. The
        ' table-creation block runs only when bln_NewDBCreated is False, and that happens only
        ' after CreateSQLDatabase reports success.
        Dim bln_report, bln_NewDBCreated As Boolean
        ' The two connections serve separate paths. ado_Connection is opened only in the
        ' existing-database branch. ado_Connection1 is opened only in the creation block.
        Dim ado_Connection, ado_Connection1 As Object
        ' Both connections start as Nothing, so the closing calls at the end of the Try and in the
        ' Catch receive Nothing on every path where ado_Connection1 was never opened.
        ado_Connection = Nothing
        ado_Connection1 = Nothing
        ' Starting True means every path other than a successful CreateSQLDatabase call skips the
        ' table-creation block at the flag test below. That includes an existing database, an
        ' unrecognised module with an existing database, and a creation that returned False.
        bln_NewDBCreated = True
        Dim str_DBName As String
        Dim v_Str As String = String.Empty
        ' One Try covers everything. An exception from the name lookup, the existence check, an
        ' open or any single CREATE TABLE ends the whole method. The statements after the failing
        ' one in that module's branch are never sent, so a new database can be left holding only
        ' the first part of its table set.
        Try
            ' "." is replaced before the database name is derived and before every Select Case, so
            ' all later branching sees the real module name. For example, "." with GStr_Resource =
            ' "Schedule" behaves exactly like passing "Schedule".
            If (AStr_Resource = ".") Then
                AStr_Resource = GStr_Resource
            End If

            ' The database name depends only on SQLDbName applied to the resolved module name. The
            ' existence test and both connection opens use this one value, so any two module names
            ' that SQLDbName maps to the same name would share one database.
            str_DBName = SQLDbName(AStr_Resource)
            ' From here until the reset further down, bln_report holds the existence result. It
            ' picks between the existing-database handling above the flag test and the creation of
            ' a new database below it.
            bln_report = mGlob.CheckSQLdbExistence(str_DBName)

            ' An existing database gets any treatment only for the seven list/filter/schedule
            ' names. For every other module name an existing database falls through this Select
            ' and skips creation because bln_report is True. The method then returns False without
            ' opening any connection.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                    If bln_report Then
                        ' If the open fails, Exit Try jumps to the statement after End Try. This
                        ' skips the reset of bln_report and the closing call. ado_Connection1 is
                        ' still Nothing at this point, so nothing is left unclosed by skipping it.
                        If Not OpenDBConnectionEx(ado_Connection, str_DBName) Then
                            Exit Try
                        End If
                        ' CheckNewTablesSQL is given the database name and module name, not the
                        ' open connection, so whatever it does is independent of ado_Connection.
                        ' It runs for all seven names, DomainList and ServerList included, before
                        ' the split below.
                        CheckNewTablesSQL(str_DBName, AStr_Resource)
                        ' DomainList and ServerList match no case in this inner Select. They
                        ' continue to the existence test with bln_report still True, skip
                        ' creation, and reach the reset. Worked case: an existing "ServerList"
                        ' database has CheckNewTablesSQL run on it and then returns False.
                        Select Case AStr_Resource
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                If (bln_report) Then
                                    ' RegisterPrimaryKeys uses the connection opened above, so it
                                    ' must run before the Close that follows. It runs on every
                                    ' call for an existing filter/schedule database, not only the
                                    ' first. The creation block calls it too, so it runs on both
                                    ' paths.
                                    RegisterPrimaryKeys(ado_Connection)
                                    ' This connection is closed and cleared here because Exit Try
                                    ' jumps past the shared closing call at the end, and that call
                                    ' handles only ado_Connection1 in any case.
                                    ado_Connection.Close()
                                    ado_Connection = Nothing
                                    Exit Try
                                End If
                        End Select
                    End If
            End Select
            ' Reached by existing databases not handled above and by every missing one. Only a
            ' missing database triggers CreateSQLDatabase, which is called on a new instance of
            ' the NTFSAuditorManager DataHandler rather than on this instance.
            If Not bln_report Then
                If (New NTFSAuditorManager.DataHandler().CreateSQLDatabase(str_DBName)) Then
                    ' A False result from CreateSQLDatabase leaves the flag True, so no connection
                    ' is opened and no tables are made. Nothing is logged on that path, because no
                    ' exception was raised.
                    bln_NewDBCreated = False
                End If
            End If
            ' Worked trace: "Domains" with no database and a successful CreateSQLDatabase sets the
            ' flag False and reaches this line. It then opens ado_Connection1, builds the default
            ' tables plus seven more, closes, and returns False. By the result alone, a caller
            ' cannot tell this case from one where creation failed.
            bln_report = False

            ' Within this method, tables are created only for a database made in this same call.
            ' An existing database that lacks some tables gets them only through
            ' CheckNewTablesSQL, and only for the seven list names checked above.
            If (bln_NewDBCreated = False) Then
                ' If ado_Connection1 cannot be opened, the new database stays empty and control
                ' goes straight to the closing call. No error is logged because no exception
                ' occurs.
                If OpenDBConnectionEx(ado_Connection1, str_DBName) Then
                    ' A module name that matches none of these cases still opens and closes the
                    ' connection, but leaves the newly created database with no tables.
                    Select Case AStr_Resource
                        ' DomainList and ServerList build the same four tables, so the database
                        ' holds the same layout whichever of the two names created it.
                        Case "DomainList", "ServerList"
                            ' adExecuteNoRecords tells ADO the command returns no rows, so Execute
                            ' builds no recordset. The omitted middle argument is the optional
                            ' records-affected output, which none of these calls read.
                            ado_Connection1.Execute("Create Table [tblDomains]([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers uses nvarchar(255) for all three columns. The
                            ' Domains branch creates a tblServers of the same name with widths 25,
                            ' 65 and 15, so code writing server rows must match the layout of the
                            ' module database it targets.
                            ado_Connection1.Execute("Create Table [tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [ tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [ tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                        ' The five filter/schedule names share the largest table set: filters,
                        ' views, favorites, schedules, report criteria, primary-key and archive
                        ' lists, and the Manager and RevokeManager task settings. Whichever of the
                        ' five names triggers creation, all of these tables are made together.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                            ado_Connection1.Execute("Create Table [ tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , adExecuteNoRecords)
                            ' SFields is nvarchar(max), so a stored field list has no length
                            ' limit, unlike the nvarchar(255) columns beside it.
                            ado_Connection1.Execute("Create Table [tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , adExecuteNoRecords)
                            ' Both columns here allow only 25 characters, far narrower than the
                            ' 255 used for the same column names in most other tables. A domain or
                            ' host name longer than 25 characters will not fit a favorites row.
                            ado_Connection1.Execute("Create Table  [tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , adExecuteNoRecords)
                            ' Export and Print are one-character text columns, and Email and Is
                            ' Zip are six-character text columns, rather than bit columns. Any
                            ' flag text callers store must fit those widths. Address, body and
                            ' display-name fields are nvarchar(max).
                            ado_Connection1.Execute("Create Table  [tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , adExecuteNoRecords)
                            ' A single one-character column, created empty like every table here.
                            ' Code reading the tip setting must cope with no row existing yet in a
                            ' freshly created database.
                            ado_Connection1.Execute("Create Table  [tblTipSetting] ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                            ado_Connection1.Execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)
                            ' tblCriteria1 and tblCriteria2 have the same shape, keyed by TaskName
                            ' plus ReportID, and differ only in the name of their value column.
                            ado_Connection1.Execute("Create Table  [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                            ' tblDomSummaryHostsList and tblDomScanOption hold rows shaped like
                            ' tblDomainSummaryHostsList and tblDomainScanOption below. They have
                            ' 25-character domain and host columns and no Report Name. Both pairs
                            ' are created, so writers and readers must agree on which pair they
                            ' use.
                            ado_Connection1.Execute("Create Table  [tblDomSummaryHostsList] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblDomScanOption] (TaskName nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ' [Include subFolders] is a bit column here, so it stores 0 or 1.
                            ' ReportID is the second column in this table, while the Reports and
                            ' Power Search branches place it after the folder columns. That
                            ' difference matters to any INSERT that supplies values by position.
                            ado_Connection1.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblAccountsList]([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                            ' In this set tblReportHostInputSettings has a TaskName column. The
                            ' Reports branch version has none, so filtering host-input settings by
                            ' task works only in databases built by the branches that include the
                            ' column.
                            ado_Connection1.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'ModuleLevelName Code
                            RegisterPrimaryKeys(ado_Connection1)
                            'ModuleMainLevelName code
                            ado_Connection1.Execute("Create Table  [tblPrimaryKeyList] ([Report Name] nvarchar(255),[Report Category] nvarchar(255),[Key1] nvarchar(255),[Key2] nvarchar(255),[Key3] nvarchar(255),[Key4] nvarchar(255),[Key5] nvarchar(255),[Key6] nvarchar(255),[Key7] nvarchar(255))", , adExecuteNoRecords)
                            ' tblArchiveList keeps ArchivedDate and ArchivedTime as separate
                            ' nvarchar(255) text columns. Archive dates and times are therefore
                            ' stored and ordered as text, not as date values.
                            ado_Connection1.Execute("Create Table  [tblArchiveList] ([ArchiveName] nvarchar(255),[ReportName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportCategory] nvarchar(255),[ArchivedDate] nvarchar(255),[ArchivedTime] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblArchiveHistory] ([ArchiveName] nvarchar(255),[ServerReportName] nvarchar(255),[ExportPath] nvarchar(255),[ReportName] nvarchar(255),[ReportCategory] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , adExecuteNoRecords)
                            ' tblScheduledReports has the same columns as tblScheduleMast, except
                            ' that Report Name nvarchar(55) replaces Src Name. The
                            ' TempScheduleInfo branch creates an identical tblScheduledReports in
                            ' its own database.
                            ado_Connection1.Execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                            ' The Manager tables repeat the shared-folder and account list shapes
                            ' under separate names, so Manager task settings are kept apart from
                            ' report task settings within one database.
                            ado_Connection1.Execute("Create Table  [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerAccountsList]([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerPermissions]([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerAceTypes]([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerApplyontoOption]([TaskName] nvarchar(255),  [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ' Each apply-rule option is its own nvarchar(3) column. The same
                            ' statement appears in the TempScheduleInfo, Reports, Power Search and
                            ' Manager Power Search branches, so adding a column means changing all
                            ' five copies.
                            ado_Connection1.Execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            ' tblRevokeManageroptions holds eight three-character flags per row.
                            ' Like the apply-rule table, it is repeated word for word in five
                            ' branches, so the layouts stay aligned only if every copy is edited
                            ' together.
                            ado_Connection1.Execute("Create Table [tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            ' tblManagerScheduledReports is a reduced form of tblScheduledReports
                            ' that keeps only the export and title columns, with no print or mail
                            ' columns.
                            ado_Connection1.Execute("Create Table [tblManagerScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , adExecuteNoRecords)
                        ' TempScheduleInfo builds a scheduling-only subset of the filter/schedule
                        ' set. It has no filter, view, favorites, master schedule, archive or
                        ' primary-key tables, and RegisterPrimaryKeys is not called for it.
                        Case "TempScheduleInfo"
                            ado_Connection1.Execute("Create Table   [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblManagerScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , adExecuteNoRecords)
                        ' Domains first lets MakeDefaultSQLTables create its standard tables on
                        ' the new connection, so if that call throws, none of the Domains tables
                        ' below are made. The Resources branch uses the same order, while
                        ' Enumerator calls it last.
                        Case "Domains"
                            'ModuleMainLevelName Code
                            MakeDefaultSQLTables(ado_Connection1, str_DBName)
                            ' The Domains tables carry Domain Name as well as Host Name, unlike
                            ' the Resources versions of tblDisk, tblDiskSecurity and tblOther,
                            ' which have Host Name alone.
                            ado_Connection1.Execute("Create Table   [tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table   [tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers uses widths 25, 65 and 15. A host name of 66
                            ' characters or a server type of 16 characters will not fit, even
                            ' though the DomainList/ServerList version of the same table allows
                            ' 255 for each.
                            ado_Connection1.Execute("Create Table  [tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            ' Current Uses and maximum uses are 15-character text, not numbers.
                            ' Ordering by them compares text, so "10" sorts before "9".
                            ado_Connection1.Execute("Create Table   [tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            ' tblDiskSecurity names its host column Server Name, while tblDisk
                            ' beside it uses Host Name. Any join between the two must pair those
                            ' differently named columns.
                            ado_Connection1.Execute("Create Table  [tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            ' tblProfileComputerList has the same columns in the Domains,
                            ' Resources and Reports branches. Reports declares the type as Int
                            ' rather than Integer, which SQL Server treats as the same type.
                            ado_Connection1.Execute("Create Table   [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        ' Both module names build the same tables. These are disk, other-resource
                        ' and profile tables like the Domains set but without Domain Name columns,
                        ' plus printer, tblCurrent, open-file, share, folder and file tables.
                        Case "Resources", "Shares and Resources"
                            'ModuleMainLevelName Code
                            MakeDefaultSQLTables(ado_Connection1, str_DBName)
                            ado_Connection1.Execute("Create Table  [tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)
                            ' Opens, Time and Idle Time are bigint, so these values are stored as
                            ' 64-bit whole numbers. Client allows only 25 characters.
                            ado_Connection1.Execute("Create Table  [tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
                            ' Read, Write and Create are three-character text columns rather than
                            ' bit columns, so open-file flags are stored as short text.
                            ado_Connection1.Execute("Create Table  [tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
                            'ModuleLevelName Code
                            ado_Connection1.Execute("Create Table  [tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            ' tblFolders and tblFolderSecurity are related only through matching
                            ' text columns such as host, share and folder path. No key or
                            ' constraint is declared between them, so deleting folder rows leaves
                            ' their security rows in place.
                            ado_Connection1.Execute("Create Table  [tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ' SNo here is nvarchar(10) text, while the Reports branch declares SNo
                            ' as Int in its Files tables. Ordering this table by SNo compares
                            ' text, so "10" sorts before "2".
                            ado_Connection1.Execute("Create Table  [tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                        ' EvalSettings gets a single table. Its Domain Name column is limited to
                        ' 32 characters, narrower than the 255 used for domain names elsewhere,
                        ' while the DNS name keeps 255.
                        Case "EvalSettings"
                            ado_Connection1.Execute("Create Table   [tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , adExecuteNoRecords)
                        ' Enumerator creates its own two tables before calling
                        ' MakeDefaultSQLTables, the reverse of the Domains and Resources order. A
                        ' failure in either statement therefore leaves the default tables
                        ' uncreated.
                        Case "Enumerator"
                            'ModuleMainLevelName Code
                            ado_Connection1.Execute("Create Table  [tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblShares differs from the Resources version. It has DomainName
                            ' and ServerName columns, and its share columns are named Share Name
                            ' and Share Path rather than Shares Name and Shares Path.
                            ado_Connection1.Execute("Create Table  [tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            'Make package tables
                            MakeDefaultSQLTables(ado_Connection1, str_DBName)

                        ' Reports builds the widest single-module set. It covers domain and OS
                        ' inventory, task configuration and status, share and printer tables,
                        ' paired property/security tables for each report kind, host-input tables,
                        ' and the Manager and RevokeManager task settings.
                        Case "Reports"

                            ado_Connection1.Execute("Create Table  [tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                            ' ReportStatus holds at most two characters, and ReportDate is text of
                            ' up to 100 characters. Status codes must therefore be short, and
                            ' report dates are stored as formatted strings rather than date
                            ' values.
                            ado_Connection1.Execute("Create Table  [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers has only Domain Name and Host Name, with no Server
                            ' Type column, unlike the DomainList and Domains versions of the same
                            ' table.
                            ado_Connection1.Execute("Create Table  [tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblShare and tblShareSecurity use DomainName and ServerName written
                            ' without spaces, while the Domains module's tblDisk family uses
                            ' Domain Name and Host Name with spaces. One column list cannot serve
                            ' queries against both modules.
                            ado_Connection1.Execute("Create Table  [tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)
                            ' Each report kind stores results in a pair of tables, one with folder
                            ' or file properties and one with security entries. The two are
                            ' matched only through the text host, share and path columns.
                            ado_Connection1.Execute("Create Table  [tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)

                            ' Here ReportID is the sixth column and Folder Level is int, whereas
                            ' the filter/schedule version puts ReportID second. INSERT statements
                            ' that supply values by position must follow this database's column
                            ' order.
                            ado_Connection1.Execute("Create Table  [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' Column names with spaces, parentheses and an ampersand, such as
                            ' Type(Inherited & Explicit), are valid only inside brackets, so every
                            ' query naming them needs the same brackets. The EffectivePermissions
                            ' tables put a space before the parenthesis, which makes a different
                            ' column name.
                            ado_Connection1.Execute("Create Table  [tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ' tblServers1 and tblDomains1 repeat the narrow 25/65/15 and
                            ' 25-character widths of the Domains module. They sit beside the wider
                            ' tblServers and tblDomains of this branch, so a Reports database
                            ' holds two server lists of different widths.
                            ado_Connection1.Execute("Create Table  [tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                            ' SNo is Int in both Files tables of this branch, so ordering by it is
                            ' numeric and 2 sorts before 10, unlike the text SNo of the Resources
                            ' tblFiles.
                            ado_Connection1.Execute("Create Table  [tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                            'ModuleLevelName Code
                            ado_Connection1.Execute("Create Table  [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            ' The host-input settings table just above has no TaskName in this
                            ' branch, so those settings cannot be filtered by task.
                            ' tblHostsListForObjectEnum still carries TaskName.
                            ado_Connection1.Execute("Create Table  [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            'Managermain level table
                            ado_Connection1.Execute("Create Table  [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ' The Manager and RevokeManager tables from here on match the
                            ' filter/schedule set. The exception is that the Manager shared-folder
                            ' and account lists place ReportID after the folder or account
                            ' columns, as this branch's report lists do.
                            ado_Connection1.Execute("Create Table  [tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table  [tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                        ' Power Search gives every input and result table a TaskName column,
                        ' including tblStatus and tblError. Status and error rows can therefore be
                        ' filtered by task, unlike the Reports tblStatus, which has no TaskName.
                        Case "Power Search"
                            'ModuleLevelName Code
                            ado_Connection1.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' This tblFolderPermReportLevelOptions ends with Include Files and
                            ' Show Exact Permissions instead of the Include Membership and Include
                            ' SID columns used by the filter/schedule and Reports versions.
                            ado_Connection1.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ' ErrorMessage is nvarchar(max), so a full message text fits, while
                            ' ErrorItemName is capped at 255 characters and ErrorNumber is an int.
                            ado_Connection1.Execute("Create Table [tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            'Code for ACE Types Tables
                            ado_Connection1.Execute("Create Table [tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ado_Connection.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255))", , adExecuteNoRecords)
                            ' Results go into a property table and a security table, both carrying
                            ' TaskName plus the text host, share and path columns. Permissions and
                            ' Extra Permissions are nvarchar(max), so long permission lists are
                            ' stored whole.
                            ado_Connection1.Execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions]nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)

                            'ManagerMainLevelName Code

                            ado_Connection1.Execute("Create Table [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)


                            ado_Connection1.Execute("Create Table [tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)

                        ' Manager Power Search builds the same tables as Power Search. It adds
                        ' tblPowerSearchFolderSearchoption, which holds a start and end search
                        ' string per task.
                        Case "Manager Power Search"

                            ado_Connection1.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            'Code for ACE Types Tables
                            ado_Connection1.Execute("Create Table [tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ado_Connection.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions]nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] nvarchar(255),[SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)


                        ' Permission Manager builds the Grant, Revoke, Copy and Replace task
                        ' tables. Each family repeats the shared-folder, account, host-input,
                        ' ACE-type and search-report shapes under its own prefix, plus
                        ' tblManagerReports and the replace-level tables.
                        Case "Permission Manager"
                            'ModuleMainLevelName Code
                            ado_Connection1.Execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)
                            ' Each AccountEnumerationInfo table holds a domain-controller side and
                            ' a workstation side in one row, each with its own domain, server and
                            ' option number.
                            ado_Connection1.Execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblManagerReports] ([Path] TEXT(255),[AccountName] TEXT(255), [Security] text(255), [Inherited] Text(255), [ApplyTo] Text(255),[AccessType] Text(255))", , adExecuteNoRecords)
                            ' tblRevokeoptions is a different table from the
                            ' tblRevokeManageroptions built by the other branches. It has four
                            ' flags, including ReplacePermissions, rather than eight.
                            ado_Connection1.Execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[Revokemode] Text(3), [ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeSelectedOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeFolderSearch]  ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                            ' Copy tasks keep a source folder list and a target folder list in two
                            ' tables of identical shape. Which side a folder belongs to is
                            ' recorded only by which of the two tables holds the row.
                            ado_Connection1.Execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)
                            ' On top of TaskName, this table holds thirteen three-character flags:
                            ' five apply-rule flags, three inheritance flags and five selection
                            ' flags.
                            ado_Connection1.Execute("Create Table [tblCopySelectedApplyRules] ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3), [SelectAll] Text(3), [SelectExplicitOnly] Text(3),[ExcludeExplicitOnly] Text(3), [SelectInheritOnly] Text(3),[ExcludeInheritOnly] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , adExecuteNoRecords)
                            ' tblCopyAccountIndex has exactly the same columns as
                            ' tblCopyShareIndex, including the column named ShareIndex, so account
                            ' positions are stored under that name.
                            ado_Connection1.Execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , adExecuteNoRecords)
                            ' tblCopySelectedAccounts keeps the account, access type, rights,
                            ' inheritance, apply-to and SID of each entry as text.
                            ' tblCopyCheckedAccounts below drops the SID and flag columns and adds
                            ' Index and ReportID.
                            ado_Connection1.Execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50), [Index] Integer, [ReportID] Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceoptions] ([TaskName] Text(255),[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)
                            ' tblReplaceLevels mirrors the tblRevokeFolderLevels layout under
                            ' Replace names: four three-character flags, an integer SubFolderLevel
                            ' and a three-character suffix column.
                            ado_Connection1.Execute("Create Table [tblReplaceLevels]  ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer,[ReplaceSuffix] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSearchStringlist]  ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
                            ado_Connection1.Execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)
                        ' ViewReport gets one table of account, date, share path, permissions,
                        ' action and status columns. Date is 50-character text, so rows ordered by
                        ' it sort as text, not by time.
                        Case "ViewReport"
                            'ModuleMainLevelName
                            ado_Connection1.Execute("Create Table [tblViewReport] ([TaskName] Text(255), [Account Name] Text(255), [Date] Text(50), [Share Path] Text(255),[Permissions] Text(255),[AccessType] Text(255),[ApplyOnTo] Text(255), [Action Performed] Text(255), [Task Status] Text(255))", , adExecuteNoRecords)
                    End Select
                End If
            End If
            ' Only ado_Connection1 is closed here. At this point it is either open from the
            ' creation block or still Nothing. The Exit Try paths never reach this line, which is
            ' why the filter/schedule branch closes its own connection first.
            CloseDBConnectionEx(ado_Connection1)
        Catch ex As Exception
            ' VB fills Err.Number and Err.Description from the caught exception on entry to the
            ' Catch, so the log receives that exception's number and message together with the
            ' method name. The exception is not rethrown, so callers see only the Boolean result.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDB")
            ' An exception thrown part-way through the CREATE TABLE list skips the closing call at
            ' the end of the Try, so the connection is closed here as well.
            CloseDBConnectionEx(ado_Connection1)
        End Try
        ' Worked cases: an existing "Favorites" database that opens returns True. An existing
        ' "ServerList" or "Domains" database returns False. A missing "Reports" database that is
        ' created and filled returns False, as does a missing database whose creation fails.
        Return bln_report
    End Function
#End Region
End Class
