Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSManagerAnalyser.mdlCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports System.Resources
Imports System.IO
Imports NTFSSecurityManagementSuiteCollector.RevokeModule
Imports System.Security.AccessControl


Partial Public Class DataHandler

    ''' <summary>
    ''' This method will check the availability of SQL table and if the table is not available then create the table with user defined resource
    ''' </summary>
    ''' <param name="AStr_Resource">This will holds the resource or report name which is used as a table name in database</param>
    ''' <returns>This method will return true if the database and its table already exist, else return false</returns>
    ''' <remarks></remarks>
    Public Function CheckSQLDBTables(ByVal AStr_Resource As String) As Boolean
        ' Both connection holders are declared As Object, so every Execute, execute and Close call
        ' below is late-bound to whatever OpenDBConnectionEx puts in them. This needs Option
        ' Strict Off, and the mixed casing of execute and Execute makes no difference because VB
        ' resolves member names without regard to case. The Boolean returned is True only in three
        ' cases: the early exit for Filter, CustomView, CustomReport, Favorites and Schedule when
        ' their database and prefix tables already exist; the early exit when that database exists
        ' but OpenDBConnectionEx fails; and an exception raised while the value still holds the
        ' CheckSQLExistence result. Every path that reaches the creation step returns False, even
        ' when nothing had to be created.
        Dim lObj_DBCommand As Object
        Dim lObj_ADOCn As Object
        Dim bOK As Boolean
        Dim lstr_TableName As String
        Dim lStr_TableSplitName As String
        Try
            bOK = True
            ' Both holders are set to Nothing before any call can throw, so the Catch block always
            ' hands CloseDBConnectionEx a defined value.
            lObj_ADOCn = Nothing
            lObj_DBCommand = Nothing

            ' "." stands for the resource held in GStr_Resource. It is swapped in before any name
            ' is derived, so SingleSQLDbName, GetTableResName and every Select Case below see the
            ' real resource name and never ".".
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If

            ' The database name and the table-name prefix are derived separately from the same
            ' resource. Every table below lives in database lStr_TableSplitName and is named
            ' prefix plus a fixed suffix. With a prefix X, for example, the filter table is
            ' [XtblFilter]. Changing either derivation moves or renames every table for that
            ' resource.
            lStr_TableSplitName = SingleSQLDbName(AStr_Resource)
            ' The return value starts as the database-existence result. The early path below
            ' reuses it as a flag, and it is only overwritten with False just before the creation
            ' step.
            CheckSQLDBTables = mGlob.CheckSQLdbExistence(lStr_TableSplitName)
            lstr_TableName = GetTableResName(AStr_Resource)

            ' Only these seven resources get the path for an already existing database. Every
            ' other resource goes straight to the create-if-missing step.
            Select Case AStr_Resource

                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"

                    ' The upgrade path applies only when the database already exists. A missing
                    ' database skips straight to creation below.
                    If CheckSQLDBTables = True Then

                        ' On open failure the function leaves with CheckSQLDBTables still True,
                        ' since the database was found. Nothing is created or logged on this path.
                        If OpenDBConnectionEx(lObj_ADOCn, lStr_TableSplitName) = False Then
                            Exit Function
                        End If

                        ' ResourceTableExistsSQL is given the bare prefix, not a full table name, and the
                        ' creation step uses the same call to decide whether to build the whole
                        ' set. When it returns False here, the database exists and the tables are
                        ' built further down.
                        If ResourceTableExistsSQL(lObj_ADOCn, lstr_TableName) Then
                            ' CheckNewTablesSQL runs for all seven resources whose tables
                            ' already exist, DomainList and ServerList included. For the other
                            ' five it runs before AlterFilterTable.
                            CheckNewTablesSQL(lStr_TableSplitName, AStr_Resource)
                            ' DomainList and ServerList are left out of this exit. They continue
                            ' to the creation step, where the same ResourceTableExistsSQL check is made
                            ' again on a second connection, and they return False.
                            Select Case AStr_Resource
                                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"

                                    If CheckSQLDBTables = True Then
                                        ' AlterFilterTable is also called part way through a
                                        ' fresh Filter-group build, so an existing database and a
                                        ' new one receive the same column adjustments.
                                        Call New NTFSAuditorManager.DataHandler().AlterFilterTable(lObj_ADOCn, lstr_TableName)
                                        ' lObj_ADOCn is closed here because Exit Function skips
                                        ' the close that follows this block.
                                        lObj_ADOCn.Close()
                                        lObj_ADOCn = Nothing
                                        ' Leaves with True, the database-exists result, after the
                                        ' existing tables have been adjusted.
                                        Exit Function
                                    End If
                            End Select

                        End If

                    End If

            End Select

            CloseDBConnectionEx(lObj_ADOCn)
            lObj_ADOCn = Nothing

            ' A missing database is created only here, before the connection below is opened to
            ' it. A resource that matches no Case still gets its database created.
            If CheckSQLDBTables = False Then
                'If the database not exists then create the db
                If New NTFSAuditorManager.DataHandler().CreateSQLDatabase(lStr_TableSplitName) Then
                    bOK = False
                End If
            End If

            ' From here on the return value is False on every path, whether tables are created,
            ' were already present, or the open below fails.
            CheckSQLDBTables = False
            ' lObj_DBCommand is passed to OpenDBConnectionEx just as lObj_ADOCn was above. It then
            ' receives Execute calls in the ADO Connection argument order: command text, records
            ' affected, options. If the open fails, no table is created and the function returns
            ' False.
            If OpenDBConnectionEx(lObj_DBCommand, lStr_TableSplitName) = True Then

                ' Each Case builds its whole table set only when ResourceTableExistsSQL reports nothing for
                ' the prefix, and no statement uses IF NOT EXISTS. If a table of the same name
                ' already exists, SQL Server rejects that Create Table and the error surfaces here
                ' as an exception. Every statement after it in the same Case is then skipped, and
                ' the failure is only logged through the Catch.
                Select Case AStr_Resource
                    Case "DomainList", "ServerList"
                        If ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) = False Then

                            ' adExecuteNoRecords tells ADO the statement returns no rows, so no
                            ' Recordset is built, and the empty second argument skips the
                            ' records-affected count. Every table name is wrapped in square
                            ' brackets because the prefix is concatenated in, and several suffixes
                            ' and column names contain spaces, hyphens, slashes, ampersands or
                            ' parentheses.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblDomains]([Domain Name] nvarchar(255))", , adExecuteNoRecords)

                            ' tblServers has the same three columns as tblADServers below. Only
                            ' the table suffix tells the two lists apart.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & _
                                    "tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)

                            ' tblADDomains table will contains list of DomainName and ForestName of DomainList modules
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & _
                                    "tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , adExecuteNoRecords)

                            ' tblADServers table will contains list of DomainName,HostName,ServerType of DomainList modules
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & _
                                    "tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)

                        End If
                    ' All five resources build this identical table set, each under the prefix
                    ' GetTableResName gives for the resource passed in.
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        If ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) = False Then
                            'Filter table holds the details of the criterias which are used for filtering the reports.And it holds the informations like Resource Type---Level String----Table Name.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFilter]([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [Sno] Integer, [Conditions] nvarchar(max))", , adExecuteNoRecords)

                            'CustomView Table holds the details abouth Resources,Resources Level and resp resources criterias.It contains the inforamtions like---Resource Type,Resource Level and Criterias.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblCustomView] ([RLevel] nvarchar(255), [Domain Name] nvarchar(255), [Host Name] nvarchar(255), [STab] nvarchar(255), [SFields] nvarchar(max) )", , adExecuteNoRecords)

                            'Favorites table holds the favorite domain and host information.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFavorites]([Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)

                            'Schedule table holds the scheduled task named, resource type, residence in table, selected option of the scheduled tasks.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblSchedules]([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer )", , adExecuteNoRecords)

                            'ScheduleMast table contains the scheduled task details with respect to the TaskName and SrcName
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblScheduleMast]  ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)

                            ' No key or unique constraint is declared here or anywhere below. A
                            ' repeated TaskName is simply stored as another row, so any uniqueness
                            ' has to be kept by the code that writes.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblScheduleMain]  ([TaskName] nvarchar(255), [TaskType] nvarchar(50))", , adExecuteNoRecords)

                            'tblTipSetting table contains the information whether the startup tip is to show or disable categorised with names like in startup.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblTipSetting] ([ShowTips] nvarchar(1))", , adExecuteNoRecords)

                            ' tblUsefulKeys table will contains list of translation keywords which is used on reports
                            lObj_DBCommand.Execute("create table [" & lstr_TableName & "tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)

                            'tblCustomPropertySettings table will hold the values which are given on Customize dialogbox on the main Interface. The fields names are ["PropertyNames"   ,  "PropertyValues"]
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblCustomPropertySettings]       ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)

                            'the below table is used for storing the criterias related to standard reports whihc are done by user through report configuration dialog.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblCriteria1] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                            ' tblCriteria2 has the same shape as tblCriteria1 apart from the value
                            ' column name. Both hold 255-character values keyed by TaskName and
                            ' ReportID.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblCriteria2] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                            ' [Nodenvarchar] is the column name exactly as declared, and queries
                            ' have to use that spelling.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tbltCustomList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                            ' Domain and host names here are capped at 25 characters, against 255
                            ' in tblDomainSummaryHostsList below. By default SQL Server rejects a
                            ' longer value with a truncation error rather than cutting it.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblDomSummaryHostsList] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Host Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblDomScanOption table contains the information about the Scan Option of a particular Domain (whether for All hosts / Specific Hosts / Exceptional Hosts)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDomScanOption] ([TaskName] nvarchar(255),[Domain Name] nvarchar(25), [Option Number] Integer)", , adExecuteNoRecords)

                            ' tblDomainSummaryHostsList table contains the list of hosts with the corresponding domain name relative to task name and report name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80),[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                            ' tblDomainScanOption table contains the scan options for the corresponding domainname relative to task name and report name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)

                            ' tblHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)

                            ' tblSharedFoldersList contains Folder Path, Folder Level, Include subFolders, Include Files  relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblSharedFoldersList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)

                            ' tblAccountsList contains Account Name and SID relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblAccountsList]([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)

                            ' The three option columns are three-character text, not bit columns,
                            ' so code reading them compares strings.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)

                            ' TaskName is the second column here, after Domain Name. The Power
                            ' Search version puts it first and the Reports version has none, so an
                            ' INSERT without a column list has to follow the order of the table it
                            ' targets.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)

                            ' AlterFilterTable runs once the tables above exist but before
                            ' tblConfigSettings, tblScheduledReports and the Manager tables are
                            ' created. Whatever it adjusts has to be among the earlier tables, and
                            ' moving this call up or down changes what exists when it runs.
                            Call New NTFSAuditorManager.DataHandler().AlterFilterTable(lObj_DBCommand, lstr_TableName)
                            ' [Email Address] nvarchar(255) field added in the Table - 3.2.0
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblConfigSettings] ([Server Name] nvarchar(255),[Email Address] nvarchar(255))", , adExecuteNoRecords)


                            ' tblScheduledReports has the same columns as tblScheduleMast, except
                            ' that [Report Name] nvarchar(55) takes the place of [Src Name].
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)

                            'Manager Tables Starts Here
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)

                            '' tblManagerAccountsList contains Account Name and SID relative to report ID
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerAccountsList]([TaskName] nvarchar(255), [ReportID] nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)

                            'tblManagerPermissions contains Name of the Permissions
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerPermissions]([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)

                            'tblManagerAcetypes contains Name of the AceTypes
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerAceTypes]([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)

                            'tblManagerApplyontoOption contains Name of the Applyonto option
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerApplyontoOption]([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)

                            'tblSelectedApplyRules contains the names of apply rules
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)

                            ' Manager schedule rows keep export settings only. There are no print
                            ' or mail columns as in tblScheduledReports.
                            lObj_DBCommand.execute("Create Table  [" & lstr_TableName & "tblManagerScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , adExecuteNoRecords)

                            ' tblRevokeManageroptions holds nine three-character text flags: the
                            ' eight of the Permission Manager tblRevokeoptions plus
                            ' RevokeOrphanedAccount.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            ' SIDs are stored as text of up to 255 characters, one row per SID per
                            ' task.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            ' This is the folder-list shape with an extra [Include Files] column.
                            ' ReportID is second here, while the Reports and Power Search folder
                            ' lists put it after [Include subFolders].
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            ' [Subfolderlevel] is the only numeric column; the four Apply flags
                            ' and RevokeSuffix are three-character text. The layout mirrors
                            ' tblReplaceLevels in the Permission Manager set.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            'Manager Tables End Here
                        End If

                    ' TempScheduleInfo is not in the upgrade list at the top. It never takes the
                    ' early True exit, and AlterFilterTable is never called for it. It builds a
                    ' subset of the Filter-group tables, with matching column definitions, under
                    ' its own prefix.
                    Case "TempScheduleInfo"
                        If ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) = False Then

                            ' The column list and order match the Filter-group tblScheduledReports
                            ' exactly.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)

                            'Schedule table holds the scheduled task named, resource type, residence in table, selected option of the scheduled tasks.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblSchedules]     ([TaskName] nvarchar(255), [Src Name] nvarchar(255), [RLevel] nvarchar(25), [STab] nvarchar(50), [Option] nvarchar(50), [Host Input Option] Integer)", , adExecuteNoRecords)

                            'the below table is used for storing the criterias related to standard reports whihc are done by user through report configuration dialog.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tbltCustomList] (TaskName nvarchar(255), ReportID nvarchar(50), [Nodenvarchar] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDomainSummaryHostsList] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            'tblDomainScanOption table contains the scan options for the corresponding domainname relative to task name and report name
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDomainScanOption] ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                            ' tblHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ' tblSharedFoldersList contains Folder Path, Folder Level, Include subFolders, Include Files  relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ' tblAccountsList contains Account Name and SID relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'Manager Tables Starts Here
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ' tblManagerAccountsList contains Account Name and SID relative to report ID
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            ' Permissions, ACE types and apply-onto options are keyed only by
                            ' TaskName, so each selection is stored as one row per item.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblManagerScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , adExecuteNoRecords)
                            ' This is the same Revoke Manager table set as in the Filter group,
                            ' built again under the TempScheduleInfo prefix.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            'Manager Tables End Here
                        End If

                    ' Domains builds the default tables through MakeDefaultSQLTablesWithRes first
                    ' and its own tables afterwards.
                    Case "Domains"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            MakeDefaultSQLTablesWithRes(lObj_DBCommand, lStr_TableSplitName, lstr_TableName)
                            ' tblDomainSummary table contains the information abouth the domainname and hostname can access form domain
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)

                            ' This tblDomainSummaryHostsList has only Domain Name and Host Name,
                            ' with no TaskName or Report Name as in the Filter-group table of the
                            ' same suffix. The two are kept apart only by prefix.
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            'tblServers table contains info about the servers with domain name type and hostname
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            'tblDisk store the resource type that is Disk and some other disk information
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            'tblDiskSecurity table stores the security information of the disk resource type
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            'tblOther table stores information about other resources type
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            'tblProfileComputerList table contains list of hosts specified in the Profile
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                        End If

                    ' "Resources" and "Shares and Resources" share this block. Its tables carry
                    ' Host Name but no Domain Name, unlike the Domains versions of tblDisk,
                    ' tblDiskSecurity and tblOther.
                    Case "Resources", "Shares and Resources"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            ' As in Domains, the default tables come first here. Enumerator calls
                            ' MakeDefaultSQLTablesWithRes after its own tables instead.
                            MakeDefaultSQLTablesWithRes(lObj_DBCommand, lStr_TableSplitName, lstr_TableName)
                            ' tblDisk store the resource type that is Disk and some other disk information
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDisk]               ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)

                            'tblDiskSecurity table stores the security information of the disk resource type
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            'tblOther table stores information about other resources type
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            'tblPrinter table stores information about printers according to their hosts
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)
                            'tblCurrent table stores infotmation about sessions
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
                            'tblOpenFiles table stores inforamtions about files which are openeed
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
                            ' tblShares table stores the information of Shares according to Computers
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            'tblFolders table stores information of the Folders exist in the shares
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            'tblFolderSecurity table stores the security information for each folder
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            'tblFiles table stores the information about the files which are exist in the folder    
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            'tblFileSecurity table stores the security information about the table
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            'tblProfileComputerList table contains list of hosts specified in the Profile
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                        End If

                    ' EvalSettings holds a single table. Its Domain Name column allows 32
                    ' characters, against 255 for the DNS name beside it.
                    Case "EvalSettings"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            ' tblEvalInfo store the informations about the functional domain and its DNS names
                            lObj_DBCommand.Execute("Create Table   [" & lstr_TableName & "tblEvalInfo] ([Domain Name] nvarchar(32), [Domain DNS Name] nvarchar(255))", , adExecuteNoRecords)

                        End If
                    Case "Enumerator"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            ' tblAllAccounts caps Account Name at 255 characters, while
                            ' tblDCAllAccounts below uses nvarchar(max) for the same column.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(255), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblShares]      ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            ' Enumerator creates its own tables before the default set, the
                            ' reverse of Domains and Resources.
                            MakeDefaultSQLTablesWithRes(lObj_DBCommand, lStr_TableSplitName, lstr_TableName)

                        End If
                        ' This check runs whether or not the block above ran. Right after a fresh
                        ' build it finds tblDCAllAccounts and does nothing. An Enumerator database
                        ' that has the other tables but lacks this one gets it added here. Unlike
                        ' ResourceTableExistsSQL, FieldExists is given the full table name.
                        If Not FieldExists(lObj_DBCommand, lstr_TableName & "tblDCAllAccounts") Then
                            ' This definition has to stay identical to the tblDCAllAccounts
                            ' statement in the block above, so both routes produce the same table.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDCAllAccounts] ([DomainName] nvarchar(255),[ServerName] nvarchar(255), [Account Name] nvarchar(max), [Account Type] nvarchar(25),[Account SID] nvarchar(255))", , adExecuteNoRecords)
                        End If
                    Case "Reports"

                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            ' [ErrorNumber] is bigint; every other column here is 255-character
                            ' text, including ServerType and OSType.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                            ' tblStatus here has no TaskName column. The Power Search versions add
                            ' it as the first column, so the two cannot share an INSERT without a
                            ' column list.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            ' This tblServers has no Server Type column, unlike the DomainList and
                            ' Domains versions.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblShare]               (DomainName nvarchar(255),ServerName nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)

                            ' Each report here pairs a property table with a Security table, and
                            ' each pair repeats the same Host Name, Share Name and path columns.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)

                            ' ReportID comes after [Include subFolders] here, not second as in the
                            ' Filter-group table of the same suffix. Positional inserts have to
                            ' follow the order of the table they target.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblAccountsList contains Account Name and SID relative to report ID
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' [Type(Inherited & Explicit)] has no space before the parenthesis,
                            ' while the Effective Permissions tables below use [Type (Inherited &
                            ' Explicit)]. Queries have to match each spelling exactly.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)

                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            ' tblServers1 and tblDomains1 below use 25- and 65-character names,
                            ' like the Domains tblServers. By default SQL Server rejects longer
                            ' values.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)

                            ' [SNo] is Int here, while the Resources tblFiles stores [SNo] as
                            ' nvarchar(10).
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                            ' This tblReportHostInputSettings has no TaskName column at all,
                            ' unlike the Filter-group and Power Search versions.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)

                            'Manager Tables Starts Here
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ' The column order here is TaskName, ServerName, Account Name,
                            ' ReportID. The Filter-group tblManagerAccountsList has ReportID
                            ' second.
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' tblManagerPermissions contains Name of the Permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerAcetypes contains Name of the AceTypes relative to Report Name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblManagerApplyontoOption contains Name of the Applyonto option relative to Report Name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                            'tblSelectedApplyRules contains the names of apply rules relative to Report Name
                            lObj_DBCommand.Execute("Create Table  [" & lstr_TableName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)

                            ' The Revoke Manager tables below repeat the Filter-group layout,
                            ' with ReportID second, unlike the Manager lists just
                            ' above.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,  [Include Files] bit, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)

                        End If
                    ' Power Search and Manager Power Search build almost the same set. Manager
                    ' Power Search adds the unprefixed tblPowerSearchFolderSearchoption.
                    Case "Power Search"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            'tblSharedFoldersList contains Folder Path, Folder Level, Include subFolders, Include Files  relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblAccountsList contains Account Name and SID relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' The last two flags here are [Include Files] and [Show Exact
                            ' Permissions], not [Include Membership] and [Include SID] as in the
                            ' Filter-group and Reports tables of the same suffix.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
                            ' TaskName comes first here, while the Filter-group version has it
                            ' second, after Domain Name.
                            lObj_DBCommand.Execute("Create table [" & lstr_TableName & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'tblHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            ' This is the Reports tblStatus with TaskName added as the first
                            ' column.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            ' ErrorMessage is nvarchar(max) so a full error text fits;
                            ' ErrorItemName is capped at 255 characters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            'tblSelectedAcetypes contains Name of the selected AceTypes relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            'tblSelectedCommonPermissions contains Name of the selected Common permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            'tblSelectedBasicPermissions contains Name of the selected Basic permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            'tblSelectedAdvancedPermissions contains Name of the selected advanced permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ' tblSearchReports contains the information abouth power search report parameters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , adExecuteNoRecords)
                            ' tblFolders-PowerSearch holds the security information of a folder/file when the report level is File or Require Criterias
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' tblFolders-PowerSearch holds the values of the conditions selected in Folder Property tab of Power Search conditions1
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)
                            ' tblAccountEnumerationInfo holds the information about the Acocunts Region if Account enumeration is enabled
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                            'tblManagerSharedFoldersList contains the folder path,lvl,includesubfolder information of Manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerAccountsList contains the account information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            'tblManagerPermissions contains the permission information for Manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerAceTypes contains the AceType information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblManagerApplyontoOption contains applyto information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            'tblManagerSelectedApplyRules contains the apply rules for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3) , [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,  [Include Files] bit, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)

                        End If
                    ' Manager Power Search builds the Power Search tables plus
                    ' tblPowerSearchFolderSearchoption, whose name carries no prefix.
                    Case "Manager Power Search"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then
                            'tblSharedFoldersList contains Folder Path, Folder Level, Include subFolders, Include Files  relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblAccountsList contains Account Name and SID relative to report ID and report name - used in Registry Eval Report
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3),[Show Exact Permissions] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create table [" & lstr_TableName & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'tblHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            'tblSelectedAcetypes contains Name of the selected AceTypes relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            'tblSelectedCommonPermissions contains Name of the selected Common permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedCommonPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            'tblSelectedBasicPermissions contains Name of the selected Basic permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedBasicPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            'tblSelectedAdvancedPermissions contains Name of the selected advanced permissions relative to Report Name
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSelectedAdvancedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255),[Type] nvarchar(5))", , adExecuteNoRecords)
                            ' tblSearchReports contains the information abouth power search report parameters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[Inheritance Mode] Integer,[UserProfile] nvarchar(255),[User] nvarchar(5),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5),[ReportType] nvarchar(10),[IsBasic] nvarchar(10))", , adExecuteNoRecords)
                            ' tblFolders-PowerSearch holds the security information of a folder/file when the report level is File or Require Criterias
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolders-PowerSearch-Property] ([TaskName] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            ' tblFolders-PowerSearch holds the values of the conditions selected in Folder Property tab of Power Search conditions1
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblFolders-PowerSearch-Security]([TaskName] nvarchar(255),[Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255),[Access Control Type] nvarchar(25) ,[Permissions] nvarchar(max),[Extra Permissions] nvarchar(max),[Special Permissions] nvarchar(max),[Special Extra Permissions] nvarchar(max), [Inherited] nvarchar(6),[SID] nvarchar(255),[Object Type] nvarchar(10))", , adExecuteNoRecords)
                            ' tblAccountEnumerationInfo holds the information about the Acocunts Region if Account enumeration is enabled
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                            ' This table name carries no prefix, so one copy serves every resource
                            ' in this database that creates it. A second Create Table of the same
                            ' name raises and, through the Catch, stops the statements after it in
                            ' this Case.
                            lObj_DBCommand.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] nvarchar(255),[SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerSharedFoldersList contains the folder path,lvl,includesubfolder information of Manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerAccountsList contains the account information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            'tblManagerPermissions contains the permission information for Manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            'tblManagerAceTypes contains the AceType information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblManagerApplyontoOption contains applyto information for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            'tblManagerSelectedApplyRules contains the apply rules for manager
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManageroptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,  [Include Files] bit, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                        End If
                    ' Permission Manager holds the grant, revoke, copy and replace task tables.
                    ' tblManagerReports and tblManagerError are the two created without the
                    ' prefix.
                    Case "Permission Manager"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            'tblGrantSharedFoldersList contains Folder Path, Folder Level, Include subFolders relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ' Grant account rows put ReportID last, as tblManagerAccountsList does
                            ' in the Reports and Power Search sets.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' This has the same columns and order as tblReportHostInputSettings in
                            ' the Power Search set, with TaskName first.
                            lObj_DBCommand.execute("Create table [" & lstr_TableName & "tblGrantReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'tblGrantHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            'tblSelectedAcetypes contains Name of the selected AceTypes relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblSelectedApplyontoOption contains Name of the selected Applyonto permissions relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                            ' Grant apply rules have no ExportPermissions column, which the
                            ' Manager apply-rules tables carry.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            'tblSelectedPermissions contains Name of the selected permissions relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblGrantSearchReports contains the information abouth grant report parameters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblGrantSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                            'tblAccountEnumerationInfo holds the information about the Acocunts Region if Account enumeration is enabled
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblGrantAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] integer)", , adExecuteNoRecords)
                            'tblManagerReports holds the security information of a Manager
                            lObj_DBCommand.execute("Create Table [tblManagerReports] ([Folder/File Path] nvarchar(255),[User/Group Name] nvarchar(255), [Permissions] nvarchar(MAX), [Inherited] nvarchar(255), [ApplyTo] nvarchar(255),[Access control Type] nvarchar(255))", , adExecuteNoRecords)
                            ' tblManagerError and tblManagerReports above are also created without
                            ' the prefix, so each database holds a single copy. The columns match
                            ' tblError in the Power Search sets.
                            lObj_DBCommand.Execute("Create Table [tblManagerError]  ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ErrorNumber int, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
                            ' tblRevokeoptions has eight flags, one fewer than
                            ' tblRevokeManageroptions: RevokeOrphanedAccount is not stored here.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeoptions] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3) ,[RevokeAllAccountsoption] nvarchar(3) ,[RevokeSelectedAccountsoption] nvarchar(3) ,[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3))", , adExecuteNoRecords)
                            'tblRevokeSharedFoldersList contains Folder Path, Folder Level, Include subFolders relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            ''tblRevokeAccountsList contains Account Name  relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            '' tblRevokeReportHostInputSettings table contains Profile Input details of a task
                            lObj_DBCommand.execute("Create table [" & lstr_TableName & "tblRevokeReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            ''tblRevokeHostsListForObjectEnum contains Host Name,Report Name,Enum Object Type 
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            'tblRevokeSelectedAcetypes contains Name of the Selected AceTypes relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblRevokeFolderSearch table contains folder search start string and end string
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            'this table contains ApplyToN and AppyonNlvl of corresponding task.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            'tblRevokeSelectedPermissions contains Name of the Selected Permissions relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblRevokeSearchReports contains the information abouth revoke report parameters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblRevokeSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                            ' The layout matches tblGrantAccountEnumerationInfo: DCOption and
                            ' WkOption are integers and the rest is text.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblRevokeAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] integer)", , adExecuteNoRecords)


                            'tblCopySearchReports holds the information of a copy rights Task
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblCopySearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[SourceShareProfile] nvarchar(255),[TargetShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                            'tblCopySelectedApplyRules contains names of applyrules relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , adExecuteNoRecords)
                            'tblCopySourceFoldersList contains Folder Path, Folder Level, Include subFolders relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopySourceFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)

                            'tblCopyShareIndex stores share information for copy task.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopyShareIndex] ([TaskName] nvarchar(255), [ReportID]  nvarchar(255),ServerName nvarchar(255), [ShareIndex] integer,[DomainName] nvarchar(255))", , adExecuteNoRecords)

                            'tblCopyAccountIndex stores account index information for copy task.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopyAccountIndex] ([TaskName] nvarchar(255), [ReportID]  nvarchar(255),ServerName nvarchar(255), [ShareIndex] integer,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblCopyHostsListForObjectEnum table contains details of the hosts for which we are going to enumarate the object (domain or host) in Specific/Exceptional Report Options relative to task name and report name.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopyHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            'tblCopyReportHostInputSettings contains Host Input Settings realted to REport name and Task Name.
                            lObj_DBCommand.execute("Create table [" & lstr_TableName & "tblCopyReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] integer, [Profile Name] nvarchar(150), [Profile Type] integer)", , adExecuteNoRecords)

                            'tblCopyTargetFoldersList contains Folder Path, Folder Level, Include subFolders relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopyTargetFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblCopySelectedAccounts  store the user selected accounts
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopySelectedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [AccountSID] nvarchar(255),[IFlg] nvarchar(50),[PFlg] nvarchar(50))", , adExecuteNoRecords)
                            'tblCopyCheckedAccounts stores the accounts which are checked on Existing Accounts Treeview control.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblCopyCheckedAccounts] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Access Type] nvarchar(20), [Rights] nvarchar(255), [IsInherited] nvarchar(50), [ApplyTo] nvarchar(50), [Index] Integer, [ReportID] nvarchar(50))", , adExecuteNoRecords)
                            'tblReplaceoptions holds the Replace advance options
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceoptions] ([TaskName] nvarchar(255),[ReplaceExistAccount] nvarchar(3), [ReplaceNewAccount] nvarchar(3))", , adExecuteNoRecords)


                            'tblReplaceSharedFoldersList contains Folder Path, Folder Level, Include subFolders relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Int, [Include subFolders] bit, [Include Files] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            'tblReplaceAccountsList contains Account Name relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            'tblReplaceUserAccountsList contains User Account Name relative to report ID and report name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceUserAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            ' tblReplaceReportHostInputSettings table contains Profile Input details of a task
                            lObj_DBCommand.execute("Create table [" & lstr_TableName & "tblReplaceReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                            'tblReplaceHostsListForObjectEnum contains Host Name,Report Name,Enum Object Type 
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            'tblReplaceSelectedAcetypes contains Name of the Selected AceTypes relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceSelectedAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            'tblReplaceSelectedApplyontoOption contains Name of the Selected ApplyontoOption relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceSelectedApplyontoOption]    ([TaskName] nvarchar(255), [Name] nvarchar(255), [Mode] nvarchar(3))", , adExecuteNoRecords)
                            'tblReplaceSelectedPermissions contains Name of the Selected Permissions relative to Report Name
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceSelectedPermissions]    ([TaskName] nvarchar(255), [Name] nvarchar(255))", , adExecuteNoRecords)
                            ' tblReplaceSearchReports contains the information abouth Replace report parameters.
                            lObj_DBCommand.Execute("Create Table [" & lstr_TableName & "tblReplaceSearchReports]    ([TaskName] nvarchar(255), [Description] nvarchar(255),[Type] nvarchar(5),[UserProfile] nvarchar(255),[User] nvarchar(5),[ShareProfile] nvarchar(255),[LocalGroup] nvarchar(5),[GlobalGroup] nvarchar(5))", , adExecuteNoRecords)
                            'tblAccountEnumerationInfo holds the information about the Acocunts Region if Account enumeration is enabled
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceAccountEnumerationInfo]([TaskName] nvarchar(255),[DCDomainName] nvarchar(255), [DCServerName] nvarchar(255),[DCOption] Integer,[WkDomainName] nvarchar(255), [WkServerName] nvarchar(255),[WkOption] Integer)", , adExecuteNoRecords)
                            'tblReplaceLevels contains the folder level options of a replace task
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceLevels]   ([TaskName] nvarchar(255),[ReplaceUpto] nvarchar(3),[ReplaceOnlyon] nvarchar(3),[ReplaceAfter] nvarchar(3),[ReplaceLeafnodes] nvarchar(3),[SubFolderLevel] Integer,[ReplaceSuffix] nvarchar(3))", , adExecuteNoRecords)
                            ' Each start string is stored on the same row as its end string, keyed
                            ' by TaskName.
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblReplaceSearchStringlist]   ([TaskName] nvarchar(255), [StartStrings] nvarchar(255), [EndStrings] nvarchar(255))", , adExecuteNoRecords)
                        End If

                    ' ViewReport holds a single table, and every column in it is declared as text.
                    Case "ViewReport"
                        If Not ResourceTableExistsSQL(lObj_DBCommand, lstr_TableName) Then

                            'Column Names of tblViewReport table
                            lObj_DBCommand.execute("Create Table [" & lstr_TableName & "tblViewReport] ([TaskName] nvarchar(255), [Account Name] nvarchar(255), [Date] nvarchar(50), [Share Path] nvarchar(255),[Permissions] nvarchar(255),[AccessType] nvarchar(255),[ApplyOnTo] nvarchar(255), [Action Performed] nvarchar(255), [Task Status] nvarchar(255))", , adExecuteNoRecords)

                        End If

                End Select

            End If

            ' This line is reached whether or not OpenDBConnectionEx succeeded. It is also reached
            ' for a resource that matched no Case, which ends up with a database but no tables.
            CloseDBConnectionEx(lObj_DBCommand)



        Catch ex As Exception
            ' In a VB Catch block the Err object is filled from the caught exception, so
            ' Err.Number and Err.Description describe ex. The exception is not rethrown: callers
            ' get only the Boolean and this log entry.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLDBTables")
            ' Closing here covers a failure after the open. If the failure came earlier, the
            ' holder is still Nothing from the start of the method.
            CloseDBConnectionEx(lObj_DBCommand)
            CloseDBConnectionEx(lObj_ADOCn)
        End Try


    End Function


End Class
