' Checks for the Jet database file behind a named resource and, when CreateMDB returns True,
' issues that resource's Create Table statements into it, returning True or False. The resource
' name is first mapped to a path by DbName. For existing files of a listed set of resources, the
' file is opened through a late-bound ADO connection and passed to CheckNewTables; the five
' filter-style resources also pass the connection to CheckPrimaryKeyTable and return early. Every
' other path goes through CreateMDB, and a True result leads to one large Select that runs every
' statement on a single connection. All runtime errors resume at the next statement.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class DataHandler

    ''' <summary>
    ''' Returns True when an existing filter-style file was inspected and closed, or when CreateMDB
    ''' returned True and the table set was issued. It returns False when CreateMDB returned False.
    ''' AStr_Resource is ByVal, so replacing "." below changes only the local copy and never the
    ''' caller's variable.
    ''' </summary>
    Function CheckDb(ByVal AStr_Resource As String) As Boolean
        ' Every runtime error jumps to Resumeout, whose Resume Next continues with the statement
        ' after the failing one. A missing provider, a file that cannot be opened or a Create
        ' Table for a name already in the file is skipped silently. The function still reaches its
        ' normal end and return value.
        On Error GoTo Resumeout
        ' Declared As Object and filled by CreateObject, so every Open, execute and Close call
        ' below is late bound. That needs Option Strict Off at the top of the file. The late
        ' binder ignores case, which is why both execute and Execute spellings reach the same ADO
        ' method.
        Dim Lob_Obj As Object
        ' Holds the path returned by DbName. The same path feeds the existence test, every
        ' connection string, and the calls to CreateMDB, CheckNewTables and TableExists, so all of
        ' them work on one file.
        Dim Lstr_DbName As String
        Dim Lstr_ParentDbName As String
        'Check whether the AStr_Resource is "." or Not
        'If it is "."then assign the global value and check for the db

        If AStr_Resource = "." Then AStr_Resource = GStr_Resource

        ' Preset so the early Exit Function in the filter-style branch returns True without
        ' another assignment. Every later path overwrites it, first with False and then possibly
        ' with True again.
        CheckDb = True

        ' Computed after the "." substitution, so a call with "." resolves the path of the
        ' resource held in GStr_Resource.
        Lstr_DbName = DbName(AStr_Resource)

        ' First phase: only the resources listed in this case get an existing file opened and
        ' inspected. Any other name, such as "Domains", "Hosts" or "Permission Manager", skips
        ' straight to the CreateMDB step whether or not its file is already on disk.
        Select Case AStr_Resource
            ' Of these eleven names, only the five filter-style ones can end the call here with
            ' True. DomainList, ServerList, Power Search, Manager Power Search, Reports and
            ' Vulnerabilities are inspected and then still fall through to CreateMDB.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Power Search", _
                 "Manager Power Search", "Reports", "Vulnerabilities"
                ' Dir returns the matching file name when the path points at an existing file, so
                ' a non-zero trimmed length means the database is already there. When the file is
                ' missing, the whole inspection is skipped and control goes on to the CheckDb =
                ' False step.
                If Len(Trim(Dir(Lstr_DbName))) <> 0 Then
                    ' ADODB.Connection is created by ProgID through COM, so the ADO classes must
                    ' be registered on the machine for this and every later CreateObject call to
                    ' work.
                    Lob_Obj = CreateObject("ADODB.Connection")
                    ' The Jet 4.0 OLE DB provider reads and writes Access .mdb files and loads
                    ' only into a 32-bit process. This connection stays open across the
                    ' CheckNewTables call and the inner Select.
                    Lob_Obj.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & Lstr_DbName)
                    ' Receives the path and the resource name, not the open connection, while
                    ' Lob_Obj still holds the file open. It runs for all eleven names of the outer
                    ' list, including the six that later go on to CreateMDB.
                    CheckNewTables(Lstr_DbName, AStr_Resource)
                    ' The second test narrows the list to the five filter-style resources. For the
                    ' other six names in the outer list, the file is closed and control drops to
                    ' the CheckDb = False step.
                    Select Case AStr_Resource
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                            ' Repeats, on the same path, the existence test made just above. When
                            ' it holds, the function returns before CreateMDB is ever called for
                            ' these resources.
                            If Len(Trim(Dir(Lstr_DbName))) <> 0 Then
                                ' Unlike CheckNewTables, this call is handed the open connection
                                ' itself, so it works on the file through Lob_Obj before that
                                ' connection is closed on the next line.
                                CheckPrimaryKeyTable(Lob_Obj)
                                Lob_Obj.Close()
                                ' Releases the late-bound COM reference before leaving. The early
                                ' exit skips the shared Close at the end of the function, so this
                                ' branch must close and release on its own.
                                Lob_Obj = Nothing
                                ' Leaves with CheckDb still True from the preset. For example,
                                ' "Favorites" with its file present opens, inspects, closes and
                                ' returns True without touching CreateMDB or any Create Table
                                ' statement.
                                Exit Function
                            End If
                    End Select
                    ' Reached by the six non-filter resources whose file exists. The object is
                    ' closed but kept, and it is replaced by the next CreateObject if CreateMDB
                    ' returns True.
                    Lob_Obj.Close()
                End If
        End Select

        ' From here the default answer is False. Only the table-creation path further down sets it
        ' back to True.
        CheckDb = False

        ' The return of CreateMDB decides the path. True leads to opening the file and issuing the
        ' resource's full Create Table set. False leads to the two small checks below and an exit
        ' with False. For example, "Reports" with an existing file reaches this call after
        ' CheckNewTables, and returns False when CreateMDB does.
        If Not CreateMDB(Lstr_DbName) Then
            ' Compared with String.Equals, ignoring case under the invariant culture. The Select
            ' Case labels, by contrast, follow the project's Option Compare setting, so
            ' "permission manager" in any casing reaches this call.
            If String.Equals("Permission Manager", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) Then
                ' Passes the literal name rather than AStr_Resource, so the callee always receives
                ' "Permission Manager" in this exact casing, even when the caller spelled it
                ' differently.
                Call CheckNewTables(Lstr_DbName, "Permission Manager")
            ElseIf String.Equals("ViewReport", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) And Not TableExists(Lstr_DbName, "tblCAPHistory") Then
                ' A fresh connection is created for this single statement, since the inspection
                ' phase never opens ViewReport files.
                Lob_Obj = CreateObject("ADODB.Connection")
                Lob_Obj.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & Lstr_DbName)
                ' Same column layout as the tblCAPHistory created for a new ViewReport file
                ' further down, so both paths leave identical tables. The third argument, 128, is
                ' ADO's adExecuteNoRecords, which tells the provider not to build a recordset for
                ' a statement that returns no rows.
                Lob_Obj.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)
                ' Closed but not set to Nothing. The reference goes out of scope when the function
                ' exits just after.
                Lob_Obj.Close()
            End If
            ' Exits with CheckDb False on every branch of this block, including after the
            ' tblCAPHistory addition or the Permission Manager call.
            Exit Function

        End If

        ' Only reached when CreateMDB returned True. One connection serves every statement of the
        ' chosen case and is closed once at the end, so the case blocks must not close it
        ' themselves.
        Lob_Obj = CreateObject("ADODB.Connection")
        ' If this Open fails, Resume Next carries on. Each execute on the unopened connection then
        ' fails in turn and is skipped, and the function still ends with True.
        Lob_Obj.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & Lstr_DbName)
        ' Second phase: the resource name picks the table set. A name that matches no case gets
        ' its file opened and closed with nothing created, and still returns True. The same table
        ' name can carry different columns in different resources, so code that reads a table must
        ' match the file it came from.
        Select Case AStr_Resource
            ' Builds the tables for scheduled tasks: report output settings, schedule rows,
            ' criteria lists, host and folder selections, and the manager, revoke and replace
            ' option tables. Every table here has a TaskName Text(255) column.
            Case "TempScheduleInfo"
                ' This tblScheduledReports adds the validation mail columns, CanValidate through
                ' ValdToAddress, after [Display Name]. The copy built for the filter-style
                ' resources stops at [Display Name].
                Lob_Obj.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo,[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo)", , 128)
                ' Identical to the tblSchedules built for the filter-style resources. In Jet DDL,
                ' Number creates a double-precision column, so [Host Input Option] accepts
                ' fractional values as well as whole ones.
                Lob_Obj.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , 128)

                ' Criteria rows carry both TaskName and ReportID, so one task's criteria can be
                ' told apart by report. tblCriteria1 and tblCriteria2 differ only in the name of
                ' their value column.
                Lob_Obj.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                Lob_Obj.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                ' tbltCustomList stores a node's text beside a 50-character [NodeTag], keyed by
                ' the same TaskName and ReportID pair as the two criteria tables above it.
                Lob_Obj.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                'code added for December 2004 CTP
                Lob_Obj.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                ' [Scan Option] is Integer, which Jet DDL creates as a 4-byte long integer column.
                ' The filter-style file also has an older tblDomScanOption with [Option Number]
                ' and 25-character domains.
                Lob_Obj.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                'end
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' Folder selections per task and report. [Folder Path] is Memo, so paths longer
                ' than 255 characters fit. [Include subFolders] is a YesNo boolean, while
                ' [IsEnumerateShare] is a six-character text flag.
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                ' Accounts chosen for a task, keyed by TaskName, ReportID and ServerName. [Account
                ' Name] is capped at 255 characters.
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                ' The widest options table in the file, with 26 columns of per-report switches,
                ' mail settings and Memo detail fields. The Comparison, Vulnerabilities and power
                ' search files create a table with this same name but only four to twelve of its
                ' columns.
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo,[AccountDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(15), [FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15),[Include Files] Text(3), [IsGridGrouping] Text(3))", , 128)

                ' This tblReportHostInputSettings keys rows by [TaskName] as well as [Domain Name]
                ' and [Report Name]. The Reports and Comparison files build it without TaskName.
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)

                ' The manager selection tables mirror tblSharedFoldersList and tblAccountsList
                ' above, without the [IsEnumerateShare] column.
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                ' Permission names per task, each up to 255 characters.
                Lob_Obj.execute("Create Table [tblManagerPermissions]    ([TaskName] Text(255), [Permissions] Text(255))", , 128)
                ' tblManagerAceTypes caps [Name] at 25 characters, while tblManagerApplyontoOption
                ' on the next line allows 255 plus a three-character [Mode].
                Lob_Obj.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255),  [Mode] Text(3))", , 128)
                ' Nine three-character mode flags for how permissions are applied, stored as text
                ' rather than as YesNo columns.
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                ' [Report Name] is only 55 characters wide here, so a 60-character report name
                ' does not fit this table.
                Lob_Obj.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
                ' This copy of tblRevokeManageroptions ends with [ReplacePermissions]. The
                ' Reports, power search and Permission Manager copies of the same table stop at
                ' [RevokeOrphanedAccount].
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , 128)
                ' SIDs are kept as text of up to 255 characters against the task name.
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                ' The revoke folder list adds an [Include Files] YesNo column to the manager
                ' folder list layout.
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                ' One start and one end search string per task, each up to 255 characters.
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                ' Level rules for revoke: four three-character flags plus an Integer
                ' [Subfolderlevel] and a three-character suffix. tblFolderPermSpecificLevels, on
                ' the next line, stores the same kind of rule with YesNo columns instead.
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' Unlike the revoke levels table, each rule here is tied to a Memo [Folder Path]
                ' and a ReportID.
                Lob_Obj.execute("Create Table [tblFolderPermSpecificLevels] ([TaskName] Text(255), [Folder Path] memo, [ReportID] Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , 128)
                ' tblManagerReplaceAceTypes and tblManagerReplaceApplyontoOption copy the layouts
                ' of tblManagerAceTypes and tblManagerApplyontoOption under their own names.
                Lob_Obj.execute("Create Table [tblManagerReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' Selected replacement entries keep the old permission text beside the user name
                ' and share path, each capped at 255 characters.
                Lob_Obj.execute("Create Table [tblManagerReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , 128)

            ' The five filter-style resources share this one table set, so each of them gets the
            ' same layout when this case runs. Beyond the TempScheduleInfo tables, it adds filter,
            ' view, favourite, registry, tip, archive, configuration and primary key tables.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                ' [Sno] is an Integer beside the level, domain, host and tab keys. [Conditions] is
                ' Memo, so condition text is not cut at 255 characters.
                Lob_Obj.execute("Create Table [tblFilter]        ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [Sno] Integer, [Conditions] Memo)", , 128)
                ' [SFields] is Memo, so a long field list for one level, domain, host and tab is
                ' kept whole.
                Lob_Obj.execute("Create Table [tblCustomView]    ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [SFields] Memo )", , 128)
                ' [Domain Name] and [Host Name] are only 25 characters here. A 30-character host
                ' name that fits the Text(65) [Host Name] of tblServers does not fit tblFavorites.
                Lob_Obj.execute("Create Table [tblFavorites]     ([Domain Name] Text(25), [Host Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , 128)
                ' tblScheduleMast has the same output and mail columns as the tblScheduledReports
                ' further down, keyed by TaskName and [Src Name] instead of [Report Name].
                Lob_Obj.execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                ' Pairs each TaskName with a [TaskType] of up to 50 characters.
                Lob_Obj.execute("Create Table [tblScheduleMain]  ([TaskName] Text(255), [TaskType] Text(50))", , 128)
                ' [SNo] and [Key Root] are Number, which Jet stores as double precision. [Key
                ' Name] is Memo, so names past 255 characters fit.
                Lob_Obj.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , 128)
                Lob_Obj.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , 128)
                ' Property name and value pairs, both capped at 50 characters.
                Lob_Obj.execute("Create Table [tblCustomPropertySettings]       ([Property Name] Text(50), [Property Value] Text(50))", , 128)
                ' The lowercase "create table" works because Jet SQL keywords are not
                ' case-sensitive.
                Lob_Obj.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , 128)
                Lob_Obj.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                Lob_Obj.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                Lob_Obj.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' tblDomSummaryHostsList, like tblDomScanOption after it, uses 25-character domain
                ' and host columns. The tblDomainSummaryHostsList and tblDomainScanOption pair
                ' further down widens them to 255 and adds [Report Name].
                Lob_Obj.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , 128)

                'code added for December 2004 CTP
                Lob_Obj.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , 128)
                ' Same definition as in the TempScheduleInfo case, so both files store summary
                ' hosts with 255-character domain and host names keyed by task and report.
                Lob_Obj.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , 128)
                Lob_Obj.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                'end
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                ' Same account list layout as the TempScheduleInfo file, with ReportID directly
                ' after TaskName.
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                ' Matches the TempScheduleInfo version column for column and in the same order.
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo,[AccountDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(15),[FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15), [Include Files] Text(3), [IsGridGrouping] Text(3))", , 128)

                ' Keyed by TaskName, like the TempScheduleInfo copy. [Profile Name] is capped at
                ' 150 characters and [Profile Type] is numeric.
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                ' Called on this connection before tblPrimaryKeyList is created on the next line.
                CheckPrimaryKeyTable(Lob_Obj)
                ' Seven key columns, Key1 to Key7. The Archive resource builds a table with the
                ' same name and ten keys.
                Lob_Obj.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , 128)
                ' Runs after tblPrimaryKeyList has been created on the same open connection, so
                ' the table exists when the call starts. Moving it above the Create Table would
                ' hand it a file without that table.
                Call FillPrimaryKeyList(Lob_Obj)
                ' Archive dates and times are stored as Text(255), not as Date columns, so
                ' comparisons on them follow text order.
                Lob_Obj.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                ' Uses [ArchiveName] without a space. The Archive resource's tblArchiveHistory
                ' uses [Archive Name] with a space, so queries that name the column must match the
                ' file.
                Lob_Obj.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , 128)
                Lob_Obj.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , 128)
                ' [Report Name] is 255 characters here, against 55 in the TempScheduleInfo
                ' version, so a 100-character report name fits this file but not that one.
                Lob_Obj.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                ' From here to the end of the case, the manager and revoke tables repeat the
                ' TempScheduleInfo definitions, including [ReplacePermissions] in
                ' tblRevokeManageroptions.
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), [Permissions] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAceTypes]        ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]        ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' Same folder-level rule table as in the TempScheduleInfo case. The Reports file
                ' keeps this kind of rule in tblFolderLevelsBR, with [Folder Path] cut to
                ' Text(255).
                Lob_Obj.execute("Create Table [tblFolderPermSpecificLevels] ([TaskName] Text(255), [Folder Path] memo, ReportID Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , 128)

            ' DomainList, ServerList and Hosts (the computer browser's Hosts.lst) build the same four
            ' tables, plain and AD lists side by side. [Domain Name] is capped at 25 characters,
            ' [Host Name] at 65 and [Server Type] at 15.
            Case "DomainList", "ServerList", "Hosts"
                Lob_Obj.execute("Create Table [tblDomains]       ([Domain Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                ' tblADDomains adds a 100-character [Forest Name] next to each domain.
                Lob_Obj.execute("Create Table [tblADDomains]       ([Domain Name] Text(25),[Forest Name] Text(100))", , 128)
                Lob_Obj.execute("Create Table [tblADServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)

            ' Domains gets the default tables first, then per-domain share, folder and file
            ' tables. Unlike Resources, its tblDisk, tblDiskSecurity and tblOther carry a [Domain
            ' Name] column.
            Case "Domains"
                ' MakeDefaultTables receives the open connection before any case-specific table is
                ' created. The Enumerator case calls it last instead.
                MakeDefaultTables(Lob_Obj)
                ' Each summary row pairs a domain and host with a 255-character [Attribute].
                Lob_Obj.execute("Create Table [tblDomainSummary] ([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , 128)
                ' Only two columns here. The tblDomainSummaryHostsList of the filter-style and
                ' TempScheduleInfo files also carries TaskName and [Report Name].
                Lob_Obj.execute("Create table tblDomainSummaryHostsList ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                ' [Current Uses] and [maximum uses] are text of up to 15 characters, not numbers.
                Lob_Obj.execute("Create Table [tblDisk]               ([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                ' Uses [Server Name] where tblDisk above uses [Host Name], so a join between the
                ' two must match these differently named columns.
                Lob_Obj.execute("Create Table [tblDiskSecurity]       ([Domain Name] Text(255),[Server Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblOther]              ([Domain Name] Text(255),[Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , 128)
                ' Each row ties a profile name and numeric profile type to one domain and host.
                Lob_Obj.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)

                Lob_Obj.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                ' [Folder Path] is Memo, so deep paths beyond 255 characters fit, while
                ' [Sub-Folders] stays at Text(255).
                Lob_Obj.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255))", , 128)
                ' Security rows repeat the host, share and folder columns of tblFolders under
                ' Sec-prefixed names. [Inherited] is six-character text rather than YesNo.
                Lob_Obj.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)

                ' [Folder/File Name] needs brackets for the slash as well as the spaces. [SNo] is
                ' a Number column.
                Lob_Obj.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number)", , 128)
                Lob_Obj.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
            ' Resources and Shares and Resources share one layout, keyed by host only. It adds
            ' tblPrinter, tblCurrent and tblOpenFiles to the share, folder and file tables.
            Case "Resources", "Shares and Resources"
                ' The default tables come first, as in the Domains case.
                MakeDefaultTables(Lob_Obj)
                Lob_Obj.execute("Create Table [tblDisk]               ([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                ' Without domain and server columns, share security rows here tie to tblDisk
                ' through [Host Name] and [SecShareName].
                Lob_Obj.execute("Create Table [tblDiskSecurity]       ([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblOther]              ([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , 128)
                Lob_Obj.execute("Create Table [tblPrinter]            ([Host Name] TEXT(255), [Printer Name] TEXT(255), [Port Name] TEXT(255), [Driver Name] TEXT(255), Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , 128)
                ' [Opens], [Time] and [Idle Time] are LONG, so these values are stored as whole
                ' numbers.
                Lob_Obj.execute("Create Table [tblCurrent]            ([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, [Time] LONG, [Idle Time] LONG)", , 128)
                ' [Locks] is Long, while [Read], [Write] and [Create] are three-character text
                ' flags.
                Lob_Obj.execute("Create Table [tblOpenFiles]          ([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), [Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , 128)
                Lob_Obj.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)

                Lob_Obj.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number)", , 128)
                Lob_Obj.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                ' Same profile membership layout as in the Domains case.
                Lob_Obj.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
            ' Enumerator creates its three account and share tables before calling
            ' MakeDefaultTables, the reverse of the Domains and Resources order.
            Case "Enumerator"
                ' tblAllAccounts caps [Account Name] at 255 characters, while tblDCAllAccounts on
                ' the next line makes it Memo.
                Lob_Obj.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblDCAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, [Account Type] Text(25),[Account SID] Text(255))", , 128)
                ' This tblShares uses [DomainName], [ServerName] and [Share Path]. The Domains and
                ' Resources versions use [Host Name] with [Shares Name] and [Shares Path].
                Lob_Obj.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , 128)
                MakeDefaultTables(Lob_Obj)
            ' Reports builds the largest single set. It starts with server, OS, user, audit and
            ' share inventory tables, then paired folder and security tables for each report kind,
            ' then the manager and revoke option tables.
            Case "Reports"
                ' [ErrorNumber] is a long integer beside the domain, server and type text.
                Lob_Obj.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , 128)
                Lob_Obj.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , 128)
                ' Configuration rows are keyed by TaskName and ReportID, with [AccountName] last.
                Lob_Obj.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , 128)
                ' GroupName is Memo, the only column in this table allowed past 255 characters.
                ' ReportID ties each row to a report.
                Lob_Obj.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , 128)
                ' ReportStatus holds at most two characters. [ReportDate] is text of up to 100
                ' characters, not a Date.
                Lob_Obj.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' Domain names get 255 characters here, unlike the Text(25) tblDomains of the
                ' DomainList resources. A 30-character domain name fits only this one.
                Lob_Obj.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , 128)
                ' Two columns only. The DomainList version also has [Server Type].
                Lob_Obj.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , 128)
                Lob_Obj.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Access Type] TEXT(255), [Security] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , 128)
                Lob_Obj.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , 128)
                ' [Capacity] is SINGLE, a 4-byte float, while used and free space are stored as
                ' Text(50).
                Lob_Obj.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , 128)

                ' Each report kind below comes as a folder table and a matching security table
                ' that share host, share and folder columns. [Full Path] and most [SecFolderPath]
                ' columns are Memo.
                Lob_Obj.execute("Create Table [tblUserGroups-Folders] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                ' Membership columns, [Member of], [Members], [Member Type] and [Sub-Group
                ' Members], are Memo, so long group lists are kept whole.
                Lob_Obj.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)

                Lob_Obj.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] memo,[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)

                ' The SOX pair keeps [Folder Path] and [SecFolderPath] as Text(255) where most
                ' pairs here use Memo. A 300-character path fits those pairs but not these.
                Lob_Obj.execute("Create Table [tblFolders-SOXUserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFolders-SOXUserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                ' [ManagedBy(Dn)] needs brackets because of the parentheses in its name.
                Lob_Obj.execute("Create table [tblFolders-SOXPermissions] ([Folder Path] Text(255), [Folder Name] Text(255), [Group Name] Text(255), [ManagedBy(Dn)] Memo, [E-mail] Text(255), [FolderManager] Text(255))", , 128)

                ' This copy of tblSharedFoldersList makes [Folder Path] Text(255) and moves
                ' ReportID after the YesNo column. An insert that lists no column names would
                ' place values differently than in the TempScheduleInfo copy.
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                ' Folder-level rules with YesNo Include flags, an Integer level count and a
                ' three-character suffix, keyed by TaskName, [Folder Path] and ReportID.
                Lob_Obj.execute("Create Table [tblFolderLevelsBR] ([TaskName] Text(255), [Folder Path] Text(255), ReportID Text(50), [Include Upto] YesNo, [Include OnlyOn] YesNo, [Include After] YesNo, [Include LeafNodes] YesNo, [Sub-Folder Levels] Integer, [Suffix Value] Text(3))", , 128)
                ' ReportID comes last here, where the TempScheduleInfo copy puts it second.
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-AppliedPolicy]([Host Name] TEXT(255), [ShareName] Text(255),[Sub-Folders] TEXT(255), [Folder Path] memo,[Applied Policy] TEXT(255), [Owner] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-Users-DACFolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)

                Lob_Obj.execute("Create Table [tblFolders-User-DACFolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[Applied Policy] TEXT(255),[User Name] TEXT(255), [Security] TEXT(255), [Access Limited by] Text(255),  [Account Type] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-User-DACFolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[Applied Policy] TEXT(255),[User Name] TEXT(255), [Security] TEXT(255), [Access Limited by] Text(255),  [Account Type] Text(255))", , 128)

                ' tblCAPDetails and tblCARDetails hold policy and rule text, with every column
                ' capped at 255 characters.
                Lob_Obj.execute("Create Table [tblCAPDetails] ([Domain Name] TEXT(255), [Policy Name] Text(255), [Rule Value] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblCARDetails] ([Rule Name] Text(255), [Rule Condition] Text(255),[User Name] Text(255), [Access Type] Text(255), [Security] Text(255))", , 128)

                Lob_Obj.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                ' [Type(Inherited & Explicit)] is bracketed for its spaces, parentheses and
                ' ampersand. The effective-permission tables below spell it with a space before
                ' the parenthesis, so the two column names are not interchangeable.
                Lob_Obj.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo, [Account Type] Text(255), [Access Type] Text(255),[FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                ' [Effective Permissions] is Memo, and the account column is named [User/Group
                ' Name] here rather than [User Name].
                Lob_Obj.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                ' File tables add a 35-character [Folder/File Type] to the folder layout.
                Lob_Obj.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                ' Like the SOX pair, this users-level pair keeps [Folder Path] and [SecFolderPath]
                ' at Text(255).
                Lob_Obj.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)

                'Added for Dec 2004 CTP
                Lob_Obj.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                'end
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[AccountDetails] memo,[PermissionDetails] memo, [IncludeErrors] Text(15),[ExcludeInheritance] Text(15),[FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15),[Include Files] Text(3), [IsGridGrouping] Text(3))", , 128)
                ' The file-level user group tables add [SNo] and the share and full path columns
                ' to the tblFiles layout.
                Lob_Obj.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number, [Share Path] Text(255),[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number, [Share Path] Text(255),[Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                'added for December 2004 CTP
                Lob_Obj.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , 128)
                ' Reports builds tblReportHostInputSettings without TaskName, so its rows are told
                ' apart only by domain, report name and profile.
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                ' Same host list layout as in the TempScheduleInfo and filter-style files.
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                'end
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' [Permissions] is TEXT(255), the same width as in the other manager permission
                ' tables.
                Lob_Obj.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAceTypes]        ([TaskName] Text(255), [Name] TEXT(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]        ([TaskName] Text(255), [Name] TEXT(255),   [Mode] TEXT(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
            ' Comparison holds its own status table and folder-level compare rules. It also has
            ' the compared folder and security rows in two forms: the tblCompare tables and the
            ' tblCompareExportFile tables.
            Case "Comparison"
                Lob_Obj.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' The compare rules use [Task Name] with a space and add [Server Name] and [Domain
                ' Name]. The revoke and specific-level tables use TaskName without one.
                Lob_Obj.execute("Create Table [tblCompareFolderLevels] ([Task Name] Text(255), [Server Name] Text(255), [Folder Path] memo, [Compare Upto] YesNo,[Compare OnlyOn] YesNo,[Compare After] YesNo,[Compare LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3),[Domain Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblCompare-Folder] ([Host Name] Text(255),[Share Name] Text(255),[Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255))", , 128)
                ' [S No] is Integer, and [Change Type] is Memo beside a Text(255) [Color Type].
                Lob_Obj.execute("Create Table [tblCompare-FolderSecurity] ([Host Name] TEXT(255), [Share Name] Text(255),[Sub-Folders] TEXT(255), [Folder Path] Text(255),[User Name] TEXT(255), [Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[Change Type] memo,[Color Type] TEXT(255),[S No] Integer)", , 128)
                ' Only four columns. This file's tblFolderPermReportLevelOptions shares its name
                ' with the 26-column tables elsewhere but holds just TaskName, ReportID,
                ' [ExcludeInheritance] and [Include Sub-Folders].
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [ExcludeInheritance] Text(15),[Include Sub-Folders] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblCompareExportFile-Folder] ([Host Name] Text(255),[Share Name] Text(255),[Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255))", , 128)
                ' The export-file security table drops the host and share columns and starts from
                ' [Folder Path].
                Lob_Obj.execute("Create Table [tblCompareExportFile-FolderSecurity] ([Folder Path] memo, [Sub-Folders] TEXT(255), [User Name] TEXT(255), [Permissions] memo, [Access Type] TEXT(255), [Inherited] Text(6), [Apply To] TEXT(255), [Change Type] memo, [Color Type] TEXT(255),[S No] Integer)", , 128)
                'added for December 2004 CTP
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
            ' Vulnerabilities builds a folder and security table pair for each finding type, plus
            ' its own status, options and folder-level tables. Every security table in this case
            ' has an [Object Type] Text(10) column.
            Case "Vulnerabilities"
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' Nine columns only, including a [Show Exact Permissions] column that the
                ' TempScheduleInfo layout lacks.
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3), [Include Files] Text(3), [Include Member] Text(3), [Show Exact Permissions] Text(3),[CanHighlight] Text(15),[ErrorDetails] memo,[IncludeErrors] Text(15))", , 128)
                'added for December 2004 CTP
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' This tblStatus starts with TaskName, which the Reports and Comparison copies do
                ' not have.
                Lob_Obj.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                Lob_Obj.execute("Create Table [tblExplicit-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblExplicit-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblBrokenInheritance-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblBrokenInheritance-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblOrphaned-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblOrphaned-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblDisabledAccount-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblDisabledAccount-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblDestructiveAccess-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblDestructiveAccess-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblDenyAccess-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT(255),[Folder Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblDenyAccess-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255), [SecFolderName] TEXT(255),[SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255) , [Account Type] Text(255) , [Members] memo, [Member Type] memo, [Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblEffectivePermissions-Folder] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                ' The effective-permissions pair uses [User/Group Name] and [Effective
                ' Permissions] instead of [User Name] and [Security].
                Lob_Obj.execute("Create Table [tblEffectivePermissions-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblIndirectInherited-Folder] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                ' This security table keeps [Security] as Text(255) and adds a Memo [Inherited
                ' From]. Most other security tables in this case make [Security] Memo.
                Lob_Obj.execute("Create Table [tblIndirectInherited-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Inherited From] memo, [Account Type] Text(255), [Access Type] Text(255),[Object Type] Text(10),[FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblHiddenGroup-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblHiddenGroup-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                ' Folder-level rules for this resource use YesNo Include flags and an Integer
                ' level count with a three-character suffix, keyed by [Task Name] with a space.
                Lob_Obj.execute("Create Table [tblVulnerabilitiesFolderLevels] ([Task Name] Text(255), [Folder Path] memo, ReportID Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblParentFolder-FoldersFiles] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] memo, [Owner] Text (255), [Share Path] Text(255), [Full Path] memo)", 128)
                Lob_Obj.execute("Create Table [tblParentFolder-FoldersFilesSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10), [FullFolderPath] memo)", , 128)
            ' EvalSettings stores domain names and a computer list. [Domain Name] is 32 characters
            ' in tblEvalInfo but 255 in tblEvalComputerInfo.
            Case "EvalSettings"
                Lob_Obj.execute("Create Table [tblEvalInfo] ([Domain Name] Text(32), [Domain DNS Name] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblEvalComputerInfo] ([Domain Name] Text(255), [Server Name] Text(255))", , 128)
            ' Archive builds its own key list, archive list and history tables, then calls
            ' FillPrimaryKeyList on the same connection.
            Case "Archive"
                ' Ten key columns, Key1 to Key10, three more than the filter-style file's
                ' tblPrimaryKeyList.
                Lob_Obj.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255),[Key9] Text(255),[Key10] Text(255))", , 128)
                Lob_Obj.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                ' [Archive Name] and [Exported Date] contain spaces, so every query must bracket
                ' them.
                Lob_Obj.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255),[Exported Date] text(255),[Source Name] text(255))", , 128)

                'Fix for performing partial archive,archive history has been modified by adding two columns
                Call FillPrimaryKeyList(Lob_Obj)

            ' Power Search puts its selections, permission and audit choices and result tables
            ' under TaskName. It then adds manager and revoke tables with the same layouts as in
            ' the Reports file.
            Case "Power Search"
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' Twelve columns, including [Exact] and [Not Exact] flags that no other copy of
                ' this options table has.
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3),[CanHighlight] Text(15),[ErrorDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(15), [Exact] Text(3), [Not Exact] Text(3), [CustomFields] memo)", , 128)
                ' Eight three-character text flags for account matching, beside TaskName,
                ' ServerName and ReportID.
                Lob_Obj.execute("Create Table [tblExactAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), [All Account] Text(3), [Account Type] Text(3), [Select Account] Text(3), [User Account] Text(3), [Group Account] Text(3), [ExactAccount] TEXT(3), [NotExactAccount] TEXT(3), [ShowExactAccount] TEXT(3), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' Errors are logged per task with a long [ErrorNumber] and a Memo message, so
                ' message text is not cut at 255 characters.
                Lob_Obj.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                Lob_Obj.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                ' Common, basic and advanced permission selections share one layout: a name and a
                ' five-character [Type].
                Lob_Obj.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                ' Search results keep permission text across five Memo columns and a 25-character
                ' [Access Control Type].
                Lob_Obj.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                ' Domain controller and workstation enumeration settings are stored side by side
                ' per task, each with a numeric option.
                Lob_Obj.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' [Inheritance Mode] is Integer, and [User], [LocalGroup] and [GlobalGroup] are
                ' five-character text flags.
                Lob_Obj.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedAuditTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblAuditSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-AuditPowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] memo, [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                ' The audit result pair mirrors the power search pair but keeps only two of its
                ' five permission Memo columns.
                Lob_Obj.execute("Create Table [tblFolders-AuditPowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)

                Lob_Obj.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblManagerPermissions]         ([TaskName] Text(255), [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAceTypes]         ([TaskName] Text(255), [Name] TEXT(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]         ([TaskName] Text(255), [Name] TEXT(255),  [Mode] TEXT(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' Same tblFolderLevelsBR layout as the Reports file, with [Folder Path] limited to
                ' 255 characters.
                Lob_Obj.execute("Create Table [tblFolderLevelsBR] ([TaskName] Text(255), [Folder Path] Text(255), ReportID Text(50), [Include Upto] YesNo, [Include OnlyOn] YesNo, [Include After] YesNo, [Include LeafNodes] YesNo, [Sub-Folder Levels] Integer, [Suffix Value] Text(3))", , 128)

            ' Manager Power Search repeats most of the Power Search set. It leaves out the audit,
            ' exact-account and folder-level tables and [IsEnumerateShare], and its options table
            ' has only five columns.
            Case "Manager Power Search"
                Lob_Obj.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' Five columns: TaskName, ReportID and three three-character switches.
                Lob_Obj.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , 128)
                Lob_Obj.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                Lob_Obj.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                Lob_Obj.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                Lob_Obj.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                Lob_Obj.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] memo, [Owner] Text(255),[Share Path] Text(255), [Full Path] memo)", , 128)
                Lob_Obj.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                Lob_Obj.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                Lob_Obj.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , 128)

                ' The manager and revoke tables that follow are identical to the Power Search
                ' versions.
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAceTypes]        ([TaskName] Text(255),  [Name] TEXT(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]        ([TaskName] Text(255),  [Name] TEXT(255),   [Mode] TEXT(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
            ' Permission Manager keeps separate table groups for grant, revoke, copy and replace
            ' tasks and for policy apply and revoke tasks, followed by the shared manager and
            ' revoke tables. Each of the first four groups has its own folder list, host input
            ' settings, host list and search reports.
            Case "Permission Manager"
                ' Grant folder selections use the generic folder list layout under a tblGrant
                ' prefix, with ServerName before [Folder Path].
                Lob_Obj.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' Eight mode flags, one fewer than tblManagerSelectedApplyRules, which also has
                ' [ExportPermissions].
                Lob_Obj.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                ' Grant search reports carry both a [UserProfile] and a [ShareProfile], unlike
                ' tblSearchReports in the power search files.
                Lob_Obj.Execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' Result rows for manager tasks: path, account, permission text, inheritance,
                ' apply-to and access control type.
                Lob_Obj.execute("Create Table [tblManagerReports] ([Folder/File Path] memo,[User/Group Name] TEXT(255), [Permissions] Memo, [Inherited] Text(255), [ApplyTo] Text(255),[Access control Type] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                ' tblRevokeoptions has the same nine flags as the TempScheduleInfo
                ' tblRevokeManageroptions, [ReplacePermissions] included.
                Lob_Obj.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeSelectedOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                ' Revoke folder lists add an [Include Files] YesNo column that the grant list
                ' lacks.
                Lob_Obj.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                Lob_Obj.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' Copy tasks get their own host list and settings, and distinct source and target
                ' folder tables with identical columns.
                Lob_Obj.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                ' [SourceShareProfile] and [TargetShareProfile] replace the single [ShareProfile]
                ' of the grant and revoke search reports.
                Lob_Obj.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                ' Declared with nvarchar sizes where neighbouring tables use Text. Besides the
                ' eight apply flags, it adds five select and exclude flags.
                Lob_Obj.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
                ' tblCopyShareIndex and tblCopyAccountIndex have identical columns, both with an
                ' Integer [ShareIndex] and a 255-character ReportID.
                Lob_Obj.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                ' [Access Type] is Text(50) here but Text(20) in tblCopyCheckedAccounts, which
                ' also adds [Index] and ReportID.
                Lob_Obj.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , 128)
                ' Replace options are two three-character flags per task.
                Lob_Obj.execute("Create Table [tblReplaceoptions] ([TaskName] Text(255),[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                Lob_Obj.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                Lob_Obj.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' Replace level rules follow the revoke level layout under different column names:
                ' four flags, an Integer [SubFolderLevel] and a suffix.
                Lob_Obj.execute("Create Table [tblReplaceLevels] ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer,[ReplaceSuffix] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSearchStringlist]   ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , 128)

                'CAP(CentrallyAppliedPolicy)
                Lob_Obj.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                ' Per-task policy choice, with [Selected Policy] kept beside [Policy Name].
                Lob_Obj.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                ' Policy folder lists store the subfolder and file switches as three-character
                ' nvarchar rather than YesNo, and have no [Folder Level].
                Lob_Obj.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
                ' Two revoke switches per task, both three-character text.
                Lob_Obj.Execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , 128)
                ' Result rows pair a Memo path with a Memo policy name.
                Lob_Obj.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] memo, [CAP Name] Memo)", , 128)


                ' The shared manager and revoke tables close out this case as in the power search
                ' files, with tblManagerScheduledReports and three replace tables added.
                Lob_Obj.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                Lob_Obj.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblManagerAceTypes]        ([TaskName] Text(255), [Name] TEXT(25))", , 128)
                Lob_Obj.execute("Create Table [tblManagerApplyontoOption]        ([TaskName] Text(255), [Name] TEXT(255),   [Mode] TEXT(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                Lob_Obj.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' tblReplaceAceTypes, tblReplaceApplyontoOption and tblReplaceSelectedEntries
                ' repeat the TempScheduleInfo tblManagerReplace layouts under shorter names.
                Lob_Obj.execute("Create Table [tblReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                Lob_Obj.execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , 128)
            ' ViewReport files hold an action log and a policy history. The tblCAPHistory made
            ' here matches the one the earlier step adds to existing files that lack it.
            Case "ViewReport"
                ' [Date] is bracketed because Date is a reserved word in Jet SQL. It is the only
                ' Date column here; every other column is Memo.
                Lob_Obj.execute("Create Table [tblViewReport] ([TaskName] Memo, [Account Name] Memo, [Date] Date, [Share Path] Memo,[Permissions] Memo,[AccessType] Memo,[ApplyOnTo] Memo, [Action Performed] Memo, [Task Status] Memo)", , 128)
                ' [Policy Name] is the one column capped at 255 characters. Apart from [Date], the
                ' rest are Memo.
                Lob_Obj.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)
            ' The three saved-profile cases call Execute with the SQL text alone, so ADO runs each
            ' statement with its default options.
            Case "SavedShareProfile"
                ' [Profile Name] allows 150 characters and [Share Path] 255, so a 300-character
                ' share path does not fit.
                Lob_Obj.Execute("Create table [tblShareSavedProfileDetails] ([Profile Name] Text(150), [Share Path] Text(255), [Domain Name] text(255))")
            Case "SavedUserProfile"
                ' Three YesNo columns, [Is UserAccount], [Is LocalGroup] and [Is GlobalGroup], sit
                ' beside a 20-character [Version].
                Lob_Obj.Execute("Create table [tblUserSavedProfiles] ([Profile Name] Text(255), [Profile Type] Number,[Scan Profile Name] Text(255), [Version] Text(20),[Is UserAccount] YesNo,[Is LocalGroup] YesNo ,[Is GlobalGroup] YesNo,[Host Name] Text(255),[Domain Name] Text(255))")
                ' Detail rows repeat [Profile Name], [Profile Type] and [Scan Profile Name], which
                ' link them to tblUserSavedProfiles.
                Lob_Obj.Execute("Create table [tblUserSavedProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [Scan Profile Name] Text(255), [Account Name] text(255) ,[Account Type] Text(150),[Host Name] Text(255))")
            Case "SavedProfiles"
                ' [Obsolete] is a YesNo column next to a 20-character [Version].
                Lob_Obj.Execute("Create table [tblSavedProfiles] ([Profile Name] Text(150), [Profile Type] Number, [Version] Text(20), [Obsolete] YesNo)")
                ' [OS Type Mask] is a Number column, and [IP Address] is text of up to 100
                ' characters.
                Lob_Obj.Execute("Create table [tblSavedProfileDetails] ([Profile Name] Text(150), [Profile Type] Number, [OS Type Mask] Number, [Domain Name] Text(255), [Host Name] Text(255), [IP Address] Text(100), [Data Source] Text(255))")

            ' SharePermissionManager keeps four account tables with the same ten columns, plus a
            ' table for the selected share.
            Case "SharePermissionManager"
                ' This tblAccountsList uses [Task Name] with a space and Memo share and account
                ' columns, unlike the TaskName-keyed tblAccountsList in the report files.
                Lob_Obj.Execute("Create table [tblAccountsList] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo ,[SID] Text(255))", , 128)
                ' [Maximum Users] is Integer and [Action Performed] is Memo.
                Lob_Obj.Execute("Create table [tblSelectedShare] ([Share Path] Memo,[Server Name] Text(255),[Share Name] Text (255),[Maximum Users] Integer,[Action Performed] Memo,[Domain Name] Text(255), [User Name] Text(255))", , 128)
                Lob_Obj.Execute("Create table [tblAddedAccountsList] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo, [SID] Text(255))", , 128)
                Lob_Obj.Execute("Create table [tblChangePermissionsForAccounts] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo, [SID] Text(255))", , 128)
                Lob_Obj.Execute("Create table [tblDeleteAccountsList] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo, [SID] Text(255))", , 128)
        End Select

        ' One Close covers every creation case, which is why no case block closes the connection
        ' itself.
        Lob_Obj.Close()
        ' Set even when some Create Table statements failed, since Resume Next records no failure.
        ' True only means this path was taken.
        CheckDb = True
        ' Keeps the normal path from running into Resumeout. Reaching Resume Next with no error
        ' pending would itself raise a runtime error.
        Exit Function

' Target of the On Error GoTo, entered only when a statement raises an error.
Resumeout:
        ' Continues with the statement after the one that failed, so a single failing Open, Create
        ' Table or helper call never ends the sequence. The error itself is discarded.
        Resume Next

    End Function

End Class
