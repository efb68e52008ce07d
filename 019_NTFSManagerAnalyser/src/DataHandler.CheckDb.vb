' Makes sure the Access database file for a named resource exists and holds the tables that
' resource needs, creating the file and its tables when required. CheckDb turns the resource name
' into a file path through DbName. For eight names it first passes an existing file to
' CreateOrUpdateTable, and for five of them it returns True right away. Otherwise it asks
' CreateMDB to make the file: on False it does only a small repair for Permission Manager or
' ViewReport and returns False, and on True it opens an ADO connection with the Jet 4.0 OLE DB
' provider and runs the Create Table list chosen by resource name. Any runtime error resumes at
' the next statement, so one failed step never stops the rest.
Option Strict Off
Option Explicit On

Imports Pelvera.Common
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class DataHandler

    ''' <summary>
    ''' Returns True when the file of one of the five settings resources was found and kept on the
    ''' early path, or when CreateMDB returned True and the table list for the resource ran. Returns
    ''' False when CreateMDB returns False. A resource name that matches no Case in the creation
    ''' list still returns True when CreateMDB returns True, with the connection opened and closed
    ''' and no table made. Callers pass a resource name, or "." to use GStr_Resource.
    ''' </summary>
    Public Function CheckDb(ByVal AStr_Resource As String) As Boolean
        ' Every runtime error jumps to CheckDb_Error, and its Resume Next continues at the
        ' statement after the one that failed. A failed Create Table, for example one whose table
        ' already exists in the file, therefore does not stop the statements after it. The result
        ' is whatever CheckDb holds when the method exits, so an error never turns a True into
        ' False by itself.
        On Error GoTo CheckDb_Error
        ' A resource of "." is replaced by GStr_Resource before anything else, so DbName, the
        ' existing-file check and the creation Select Case all see the real name. The parameter is
        ' ByVal, so the caller's own variable still holds ".".
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource

        ' Declared as Object so the ADODB.Connection from CreateObject is called late bound. Calls
        ' such as Open, execute and Close compile only because Option Strict is Off. The method
        ' reuses this one variable for every connection it opens.
        Dim lobj_DAO As Object
        Dim lstr_ADCName As String

        ' Set to True first so that the early Exit Function for an existing settings file returns
        ' True without another assignment. Every later path sets the value again before it exits.
        CheckDb = True

        ' The path comes from DbName and is used unchanged by each later step: Dir, both
        ' connection strings, CreateOrUpdateTable, CreateMDB and F_TableExists. Two resource names
        ' that DbName maps to the same path share one file.
        lstr_ADCName = DbName(AStr_Resource)

        ' Only these eight names get the existing-file check. Any other resource, such as Reports,
        ' TempScheduleInfo or Power Search, goes straight to CreateMDB below. Select Case compares
        ' strings under the project's Option Compare setting, while the Permission Manager and
        ' ViewReport checks after CreateMDB ignore case, so the two kinds of test can treat the
        ' same spelling differently.
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Manager Power Search"

                ' Dir returns the file name when the path exists and an empty string when it does
                ' not, and Option Strict Off lets the length stand in as the condition. For
                ' example, a found file whose name has five characters gives Len 5, which counts
                ' as True. A missing file gives 0, which is False, and the whole block is skipped.
                If Len(Trim(Dir(lstr_ADCName))) Then

                    ' On the early-return path this connection is used only by RegisterPrimaryKeys
                    ' and is then closed. For DomainList, ServerList and Manager Power Search
                    ' nothing is run on it: it is opened here and closed again after
                    ' CreateOrUpdateTable.
                    lobj_DAO = CreateObject("ADODB.Connection")
                    ' The connection string names the Jet 4.0 OLE DB provider and uses the DbName
                    ' path as Data Source. The same string is built again at each later Open in
                    ' this method, so a change to the provider or options must be made in all
                    ' three places.
                    lobj_DAO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lstr_ADCName)

                    ' CreateOrUpdateTable receives the path, not the open connection, and runs
                    ' while this connection is still open on the same file.
                    Call CreateOrUpdateTable(lstr_ADCName, AStr_Resource)

                    Select Case AStr_Resource
                        ' Only these five of the eight checked resources can return early. For an
                        ' existing DomainList, ServerList or Manager Power Search file,
                        ' CreateOrUpdateTable runs and the function still falls through to
                        ' CreateMDB.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                            ' The file is tested again after CreateOrUpdateTable. If it is no
                            ' longer there, the function goes on to the creation steps instead of
                            ' returning.
                            If Len(Trim(Dir(lstr_ADCName))) Then
                                ' RegisterPrimaryKeys receives the open connection. The
                                ' Filter-group creation list makes the same call, so for these
                                ' five resources it runs whether the file was found here or has
                                ' just been created.
                                RegisterPrimaryKeys(lobj_DAO)
                                ' The connection must be closed here because this path leaves
                                ' before the Close at the end of the method. The function then
                                ' returns the True that was set at the top.
                                lobj_DAO.Close()
                                lobj_DAO = Nothing
                                Exit Function
                            End If
                    End Select
                    ' Closes the connection when no early return was taken: always for DomainList,
                    ' ServerList and Manager Power Search, and for the five settings names when
                    ' the second Dir test found no file. The variable is not cleared, but on every
                    ' later path it gets a new connection before it is used again.
                    lobj_DAO.Close()

                End If
        End Select

        ' Set to False before CreateMDB so that the Exit Function on the False branch returns
        ' False. The creation branch sets it back to True at its end.
        CheckDb = False

        ' CreateMDB gets the path, and its Boolean result picks the branch. For example, take
        ' Filter with a missing file. Dir finds nothing, CheckDb becomes False, and CreateMDB
        ' runs. On True, the Filter-group tables are created and CheckDb ends True. On False,
        ' nothing is created for Filter and the method returns False.
        If CreateMDB(lstr_ADCName) = False Then
            ' String.Equals with InvariantCultureIgnoreCase matches regardless of letter case, so
            ' a name such as "permission manager" also takes this branch. Resources other than
            ' Permission Manager and ViewReport do no work at all on this branch before it exits.
            If String.Equals("Permission Manager", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) Then
                ' For Permission Manager, when CreateMDB returns False,
                ' CreateNTFSManagerAnalyser handles table setup and receives only the path.
                CreateNTFSManagerAnalyser(lstr_ADCName)
            ElseIf String.Equals("ViewReport", AStr_Resource, StringComparison.InvariantCultureIgnoreCase) And Not F_TableExists(lstr_ADCName, "tblCAPHistory") Then
                ' Reached only for ViewReport when F_TableExists reports that tblCAPHistory is
                ' missing from the file. Because And evaluates both sides, F_TableExists is called
                ' for every resource that reaches this ElseIf, even though the table is created
                ' only for ViewReport.
                lobj_DAO = CreateObject("ADODB.Connection")
                lobj_DAO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lstr_ADCName)

                ' The columns match the tblCAPHistory made for a new ViewReport file in the
                ' creation branch, so a file repaired here gets the same layout. Date uses the Jet
                ' Date type, and every text column except Policy Name is Memo.
                lobj_DAO.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , adExecuteNoRecords)
                ' Only tblCAPHistory is checked and added on this path. tblViewReport is neither
                ' tested nor created here, and the connection is closed before the method leaves.
                lobj_DAO.Close()
            End If
            ' Leaves with the False set before CreateMDB for every resource on this branch,
            ' including Permission Manager after CreateNTFSManagerAnalyser and ViewReport after
            ' the tblCAPHistory repair.
            Exit Function

        Else

            ' Here CreateMDB has returned True. A fresh connection is opened on the same path, and
            ' every table for the resource is created through it, one Create Table statement at a
            ' time.
            lobj_DAO = CreateObject("ADODB.Connection")
            lobj_DAO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lstr_ADCName)

            ' Chooses the table list by resource name. Several lists use the same table names with
            ' different columns or column order, so the layout of a table such as
            ' tblSharedFoldersList depends on which resource's file holds it. Code that reads
            ' these tables must match the layout of that file.
            Select Case AStr_Resource

                ' TempScheduleInfo is not one of the eight names that get the existing-file check,
                ' so it reaches this list whenever CreateMDB returns True.
                Case "TempScheduleInfo"

                    ' tblScheduledReports has the same columns as tblScheduleMast in the Filter
                    ' list, except that its second column is [Report Name] Text(55) rather than
                    ' [Src Name] Text(255). Addresses, mail body and display name are Memo because
                    ' Jet Text columns hold at most 255 characters.
                    lobj_DAO.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)

                    ' This is the same definition as tblSchedules in the Filter list, including
                    ' [Host Input Option] as Number.
                    lobj_DAO.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , adExecuteNoRecords)

                    ' tblCriteria1, tblCriteria2 and tbltCustomList here match the Filter list's
                    ' definitions column for column.
                    lobj_DAO.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)

                    ' This list creates only tblDomainSummaryHostsList and tblDomainScanOption,
                    ' which have a Report Name column. The Filter list also creates
                    ' tblDomSummaryHostsList and tblDomScanOption, which have no such column.
                    lobj_DAO.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)

                    ' This tblHostsListForObjectEnum definition is the same in the
                    ' TempScheduleInfo, Filter, Reports, Power Search and Manager Power Search
                    ' lists. The Grant, Revoke, Copy and Replace tables in the Permission Manager
                    ' list reuse its columns.
                    lobj_DAO.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    ' Here and in the Filter list, tblSharedFoldersList has ReportID as its second
                    ' column. The Reports, Power Search and Manager Power Search lists put
                    ' ReportID after Include subFolders, so anything that reads these columns by
                    ' position sees a different order in different files.
                    lobj_DAO.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)

                    ' As with the shared-folder list, ReportID comes second in this list and the
                    ' Filter list, but last in the Reports, Power Search and Manager Power Search
                    ' forms of tblAccountsList.
                    lobj_DAO.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    ' The three Text(3) flags here are Hide Identical Permissions, Include
                    ' Membership and Include SID, the same as in the Filter and Reports lists. The
                    ' Power Search lists give the same table name Include Files and Show Exact
                    ' Permissions as their last two flags instead.
                    lobj_DAO.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)

                    ' Domain Name comes first and TaskName second here and in the Filter list. The
                    ' Reports list has no TaskName column in this table, and the Power Search
                    ' lists put TaskName first.
                    lobj_DAO.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    ' Manager enumeration

                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    ' The Manager tables in this list use the ReportID-second order of
                    ' tblSharedFoldersList and tblAccountsList above. The Reports, Power Search
                    ' and Manager Power Search lists create the same Manager tables with ReportID
                    ' last.
                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    ' tblManagerPermissions and tblManagerAceTypes each hold only TaskName and one
                    ' data column: Permissions Text(255) in the first and Name Text(25) in the
                    ' second. The Revoke Manager tables below repeat both definitions under their
                    ' own names.
                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)


                    ' Name is Text(255) and Mode is Text(3) here. The same two-column form is used
                    ' by tblManagerReplaceApplyontoOption and by the Grant and Replace apply-onto
                    ' tables of Permission Manager.
                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    ' Nine Text(3) columns, including ExportPermissions.
                    ' tblGrantSelectedApplyRules in the Permission Manager list has the same
                    ' columns without ExportPermissions, so the two cannot be copied into each
                    ' other column for column.
                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    'Revoke Manager enumeration

                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    ' Each SID is stored as Text(255) next to its TaskName.
                    ' tblRevokeSelectedOrphanedSIDs in the Permission Manager list has the same
                    ' two columns.
                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    ' tblRevokeManagerSharedFoldersList adds an Include Files YesNo column to the
                    ' shared-folder layout. ReportID is its second column in every list that
                    ' creates it, unlike the Manager shared-folder list in some files.
                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    ' The start and end search strings here use the same two column names as
                    ' tblPowerSearchFolderSearchoption and tblRevokeFolderSearch.
                    ' tblReplaceSearchStringlist in the Permission Manager list names them
                    ' StartStrings and EndStrings.
                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    ' Four Text(3) mode columns, then Subfolderlevel Integer and RevokeSuffix
                    ' Text(3). tblRevokeFolderLevels in the Permission Manager list is identical,
                    ' and tblReplaceLevels has the same shape under Replace column names.
                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                    ' tblManagerScheduledReports keeps only the export columns of
                    ' tblScheduledReports. It has no Print, Printer, mail or zip columns.
                    lobj_DAO.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , adExecuteNoRecords)

                    ' The three ManagerReplace tables here match the ones in the Filter list. The
                    ' Permission Manager list creates the same layouts under the names
                    ' tblReplaceAceTypes, tblReplaceApplyontoOption and tblReplaceSelectedEntries.
                    lobj_DAO.execute("Create Table [tblManagerReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    ' Old Permissions is Text(255), while the Permissions columns of the report
                    ' tables elsewhere in this method are Memo.
                    lobj_DAO.execute("Create Table [tblManagerReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)

                ' The five settings resources share one table list. They reach it when Dir found
                ' no file, or when the file was gone after CreateOrUpdateTable, and CreateMDB then
                ' returned True.
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"

                    ' tblFilter pairs an Integer Sno with Memo Conditions. tblCustomView on the
                    ' next statement uses the same first four columns, RLevel, Domain Name, Host
                    ' Name and STab, followed by Memo SFields.
                    lobj_DAO.execute("Create Table [tblFilter]        ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [Sno] Integer, [Conditions] Memo)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCustomView]    ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [SFields] Memo )", , adExecuteNoRecords)

                    ' Domain Name and Host Name are only Text(25) in tblFavorites, narrower than
                    ' the Text(255) host columns used by most other tables in this method.
                    lobj_DAO.execute("Create Table [tblFavorites]     ([Domain Name] Text(25), [Host Name] Text(25))", , adExecuteNoRecords)

                    ' This is the same definition as tblSchedules in the TempScheduleInfo list, so
                    ' both files share the schedule layout.
                    lobj_DAO.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , adExecuteNoRecords)

                    ' tblScheduleMast differs from tblScheduledReports only in its second column,
                    ' Src Name Text(255). That column matches Src Name in tblSchedules above.
                    lobj_DAO.execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblScheduleMain]  ([TaskName] Text(255), [TaskType] Text(50))", , adExecuteNoRecords)

                    ' SNo and Key Root are Number columns, and Key Name is Memo, so registry key
                    ' names are not held to 255 characters.
                    lobj_DAO.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , adExecuteNoRecords)

                    ' tblTipSetting has a single Text(1) column. tblCustomPropertySettings on the
                    ' next statement holds name and value pairs of up to 50 characters each.
                    lobj_DAO.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCustomPropertySettings]       ([Property Name] Text(50), [Property Value] Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)

                    ' tblDomSummaryHostsList and tblDomScanOption are created alongside
                    ' tblDomainSummaryHostsList and tblDomainScanOption. This pair has no Report
                    ' Name column, and its domain and host columns are only Text(25).
                    lobj_DAO.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , adExecuteNoRecords)

                    ' These two tables match the TempScheduleInfo definitions exactly, including
                    ' the Report Name Text(80) column.
                    lobj_DAO.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    ' RegisterPrimaryKeys runs on the new connection before tblPrimaryKeyList is
                    ' created by the next statement. The early-return path makes the same call on
                    ' an existing file.
                    RegisterPrimaryKeys(lobj_DAO)

                    ' In this list tblPrimaryKeyList has seven key columns, Key1 to Key7. The
                    ' Archive list creates a table of the same name with Key1 to Key10.
                    lobj_DAO.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , adExecuteNoRecords)

                    ' CheckArchiveTable is called with the open connection before tblArchiveList
                    ' and tblArchiveHistory are created here. The Archive list calls it after it
                    ' has created its tables.
                    CheckArchiveTable(lobj_DAO)

                    ' This tblArchiveList is identical to the one in the Archive list. Its dates
                    ' and times are stored as Text(255), not with the Jet Date type.
                    lobj_DAO.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , adExecuteNoRecords)

                    ' This tblArchiveHistory has five columns and names the first [ArchiveName].
                    ' The Archive list defines the same table name with [Archive Name] and two
                    ' extra Text(255) columns, Exported Date and Source Name, so queries must
                    ' match the file they run against.
                    lobj_DAO.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , adExecuteNoRecords)

                    ' tblConfigSettings holds a server name and an email address, both Text(255).
                    lobj_DAO.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , adExecuteNoRecords)

                    ' From here the Filter list repeats the Manager and Revoke Manager tables of
                    ' TempScheduleInfo with the same definitions, including ReportID as the second
                    ' column.
                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)


                    ' tblManagerScheduledReports here matches the TempScheduleInfo definition,
                    ' with export columns only.
                    lobj_DAO.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , adExecuteNoRecords)

                    'Revoke

                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                    ' The replace tables CreateOrUpdateTable adds to an existing file, which a revoke
                    ' task's move (the main program's MoveDataForRevokeTask) writes from the first run.
                    lobj_DAO.execute("Create Table [tblManagerReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)

                ' DomainList and ServerList run the same four statements, so whichever name is
                ' passed, its file gets tblDomains, tblServers, tblADDomains and tblADServers.
                ' Both names also take the existing-file path above and fall through to CreateMDB
                ' after CreateOrUpdateTable.
                Case "DomainList", "ServerList"

                    ' Domain Name is Text(25) in all four tables of this list, and Host Name is
                    ' Text(65) in both server tables.
                    lobj_DAO.execute("Create Table [tblDomains]       ([Domain Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)

                    ' tblADDomains adds Forest Name Text(100) next to the Text(25) Domain Name.
                    lobj_DAO.execute("Create Table [tblADDomains]       ([Domain Name] Text(25),[Forest Name] Text(100))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblADServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)

                ' Domains gives the open connection to MakeDefaultTables before it makes its own
                ' tables. The Resources case does the same, while Enumerator calls
                ' MakeDefaultTables after its three tables.
                Case "Domains"

                    MakeDefaultTables(lobj_DAO)

                    ' tblDomainSummary stores one Attribute value per row next to Domain Name and
                    ' Host Name, all Text(255).
                    lobj_DAO.execute("Create Table [tblDomainSummary] ([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , adExecuteNoRecords)

                    ' This tblDomainSummaryHostsList has only Domain Name and Host Name. It lacks
                    ' the TaskName and Report Name columns of the form used in the task-settings
                    ' lists.
                    lobj_DAO.execute("Create table tblDomainSummaryHostsList ([Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                    ' This tblServers matches the DomainList definition, with Domain Name
                    ' Text(25), Host Name Text(65) and Server Type Text(15).
                    lobj_DAO.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)

                    ' The Domains forms of tblDisk and tblOther carry a leading Domain Name column
                    ' that the Resources forms lack; their other columns match. In tblDiskSecurity
                    ' the Domains form names the host column Server Name, where Resources uses
                    ' Host Name. Current Uses and maximum uses are Text(15).
                    lobj_DAO.execute("Create Table [tblDisk]               ([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , adExecuteNoRecords)
                    'For Sharing Disk Security
                    lobj_DAO.execute("Create Table [tblDiskSecurity]       ([Domain Name] Text(255),[Server Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblOther]              ([Domain Name] Text(255),[Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , adExecuteNoRecords)
                    ' tblProfileComputerList has the same definition in the Domains, Resources and
                    ' Reports lists, with Profile Type as Number.
                    lobj_DAO.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                ' Both names build the same table list. It records host-level data without a
                ' Domain Name column.
                Case "Resources", "Shares and Resources"

                    MakeDefaultTables(lobj_DAO)

                    ' The Resources tblDisk matches the Domains form minus its leading Domain Name
                    ' column.
                    lobj_DAO.execute("Create Table [tblDisk]               ([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , adExecuteNoRecords)
                    'For Sharing Disk Security
                    lobj_DAO.execute("Create Table [tblDiskSecurity]       ([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblOther]              ([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , adExecuteNoRecords)

                    ' The Resources tblPrinter uses Host Name, spaced column names and a Memo
                    ' Location column. The Reports list creates tblPrinter with DomainName,
                    ' ServerName, unspaced names and no Location.
                    lobj_DAO.execute("Create Table [tblPrinter]            ([Host Name] TEXT(255), [Printer Name] TEXT(255), [Port Name] TEXT(255), [Driver Name] TEXT(255), Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , adExecuteNoRecords)

                    ' Opens, Time and Idle Time are Long columns, while Client is Text(25) and
                    ' User is Text(255).
                    lobj_DAO.execute("Create Table [tblCurrent]            ([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, [Time] LONG, [Idle Time] LONG)", , adExecuteNoRecords)

                    ' The Read, Write and Create columns of tblOpenFiles are Text(3), and Locks is
                    ' Long.
                    lobj_DAO.execute("Create Table [tblOpenFiles]          ([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), [Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , adExecuteNoRecords)

                    ' The Resources tblShares uses Host Name, Shares Name and Shares Path. The
                    ' Enumerator list defines tblShares with DomainName, ServerName, Share Name
                    ' and Share Path, so the two files differ in the columns of the same table.
                    lobj_DAO.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , adExecuteNoRecords)

                    ' Folder Structure
                    ' to show the Shared Folder names

                    lobj_DAO.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)

                    ' tblFolderSecurity keeps one row per account and folder, with Inherited as
                    ' Text(6) and Apply To as Text(255).
                    lobj_DAO.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , adExecuteNoRecords)

                    ' Folder Structure
                    ' to show the Shared Folder names

                    lobj_DAO.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)

                    ' tblFileSecurity mirrors tblFolderSecurity, but its name and path columns are
                    ' SecFolder/FileName and SecFolder/FilePath. Names that contain a slash or
                    ' hyphen must stay in square brackets in any Jet SQL that uses them.
                    lobj_DAO.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                ' Enumerator creates its three account and share tables first and then calls
                ' MakeDefaultTables on the same connection.
                Case "Enumerator"
                    ' Account Name is Text(255) in tblAllAccounts but Memo in tblDCAllAccounts.
                    ' The other columns of the two tables match.
                    lobj_DAO.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblDCAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, [Account Type] Text(25),[Account SID] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , adExecuteNoRecords)
                    MakeDefaultTables(lobj_DAO)

                ' The Reports list mixes domain and server inventory tables with folder-permission
                ' report tables. Most of its inventory tables use the unspaced column names
                ' DomainName and ServerName.
                Case "Reports"

                    ' tblDomainMaster keeps a Long ErrorNumber next to the server type and OS type
                    ' text columns.
                    lobj_DAO.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , adExecuteNoRecords)
                    lobj_DAO.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , adExecuteNoRecords)
                    ' tblReportConfig has TaskName and ReportID followed by generic Name, Detail
                    ' and Detail1 columns and an AccountName column.
                    lobj_DAO.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , adExecuteNoRecords)


                    ' In tblUser, GroupName is Memo while the status and profile columns are
                    ' Text(100), and ReportID comes last.
                    lobj_DAO.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , adExecuteNoRecords)
                    ' This tblStatus has no TaskName column. The Power Search lists create
                    ' tblStatus with TaskName first and the same remaining columns.
                    lobj_DAO.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)
                    ' tblDomains and tblServers here use Text(255) columns, and tblServers has no
                    ' Server Type. The Text(25) and Text(65) forms used by DomainList appear in
                    ' this list under the names tblServers1 and tblDomains1.
                    lobj_DAO.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
                    ' tblShare is an unspaced counterpart of tblDisk without the Provider and
                    ' Current Uses columns. MaximumUses is Text(15).
                    lobj_DAO.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , adExecuteNoRecords)
                    'For Sharing Disk Security
                    lobj_DAO.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , adExecuteNoRecords)

                    ' Capacity is SINGLE, while UsedSpace and FreeSpace are Text(50), so the three
                    ' size columns do not share one type.
                    lobj_DAO.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , adExecuteNoRecords)
                    ' The tblUserGroups-* and tblFolders-UserGroups-* tables come in pairs. Their
                    ' folder tables match tblFolders from the Resources list, and their security
                    ' tables extend tblFolderSecurity with Access Type, SID, Account Type and a
                    ' Memo Member of column.
                    lobj_DAO.execute("Create Table [tblUserGroups-Folders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    ' This table names its last column [Type(Inherited & Explicit)] with no space
                    ' before the parenthesis. The effective-permissions tables below use [Type
                    ' (Inherited & Explicit)], so a query must spell each one exactly.
                    lobj_DAO.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)", , adExecuteNoRecords)
                    ' Specific Effective Permissions
                    lobj_DAO.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    ' The effective-permissions security tables use User/Group Name and a Memo
                    ' Effective Permissions column where the plain security tables have User Name
                    ' and Security.
                    lobj_DAO.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                    ' tblFiles-Specific-EffectivePermissions and
                    ' tblFiles-Users-EffectivePermissions have no SNo column. tblUserGroups-Files
                    ' and tblFiles-UserGroups keep the Number SNo of the Resources tblFiles.
                    lobj_DAO.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                    ' For Effective Permissions

                    lobj_DAO.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)

                    ' tblServers1 matches the DomainList form of tblServers, Server Type included.
                    lobj_DAO.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)


                    ' tblUserGroups-Files and tblFiles-UserGroups share the tblFiles layout, with
                    ' SNo as Number last.
                    lobj_DAO.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
                    'Enumerate Files
                    lobj_DAO.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
                    'Enumerate Files
                    lobj_DAO.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , adExecuteNoRecords)
                    ' This form of tblReportHostInputSettings has no TaskName column. It is the
                    ' only one of the forms in this method without it.
                    lobj_DAO.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)

                    'Manager enumeration

                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    ' The Reports list creates the Revoke Manager tables but not
                    ' tblManagerScheduledReports or any ManagerReplace table, which
                    ' TempScheduleInfo and Filter do create.
                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                ' EvalSettings creates two tables, with Domain Name limited to Text(32) in
                ' tblEvalInfo.
                Case "EvalSettings"
                    lobj_DAO.execute("Create Table [tblEvalInfo] ([Domain Name] Text(32), [Domain DNS Name] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblEvalComputerInfo] ([Domain Name] Text(255), [Server Name] Text(255))", , adExecuteNoRecords)

                Case "Archive"
                    ' Here tblPrimaryKeyList has ten key columns, Key1 to Key10, three more than
                    ' the Filter list's form of the same table.
                    lobj_DAO.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255),[Key9] Text(255),[Key10] Text(255))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , adExecuteNoRecords)

                    ' This is the seven-column tblArchiveHistory with [Archive Name] and Text(255)
                    ' Exported Date and Source Name columns. Its layout differs from the Filter
                    ' list's table of the same name.
                    lobj_DAO.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255),[Exported Date] text(255),[Source Name] text(255))", , adExecuteNoRecords)

                    ' CheckArchiveTable runs after all three Archive tables exist, the opposite
                    ' order to the Filter list.
                    CheckArchiveTable(lobj_DAO)
                ' Power Search and Manager Power Search create nearly the same list of tables.
                ' They differ in tblFolders-PowerSearch-Property, where the Manager Power Search
                ' form adds a Share Path column. Power Search is not among the eight names checked
                ' for an existing file, so it gets here only through CreateMDB.
                Case "Power Search"

                    lobj_DAO.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)

                    ' tblError keeps ErrorNumber as Long and ErrorMessage as Memo. tblManagerError
                    ' in the Permission Manager list has the same columns.
                    lobj_DAO.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    ' The three selected-permission tables each hold Name Text(255) and Type
                    ' Text(5). tblSelectedAceTypes above holds only Name Text(25).
                    lobj_DAO.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    ' Inheritance Mode is Integer, while the account-kind flags are Text(5), and
                    ' ReportType and IsBasic are Text(10).
                    lobj_DAO.execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255),[Full Path] memo)", , adExecuteNoRecords)
                    ' Permissions and the three extra permission columns are Memo, so they have no
                    ' 255-character limit. Access Control Type is Text(25) and Object Type is
                    ' Text(10).
                    lobj_DAO.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10),[FullFolderPath] memo)", , adExecuteNoRecords)

                    ' tblAccountEnumerationInfo keeps a domain, server and Number option for the
                    ' DC side and another set for the Wk side. The Grant, Revoke and Replace forms
                    ' in the Permission Manager list use the same layout.
                    lobj_DAO.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                Case "Manager Power Search"

                    lobj_DAO.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , adExecuteNoRecords)

                    ' This form adds [Share Path] Text(255) before Full Path, a column the Power
                    ' Search form of the table lacks.
                    lobj_DAO.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10),[FullFolderPath] memo)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)
                ' This case is reached only when CreateMDB returns True. On False, the Grant
                ' tables come from CreateNTFSManagerAnalyser instead.
                Case "Permission Manager"

                    ' The Grant shared-folder and account lists put ReportID after the other
                    ' columns, like the Reports and Power Search forms of tblSharedFoldersList and
                    ' tblAccountsList.
                    lobj_DAO.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    ' The Grant, Revoke, Copy and Replace host-input tables share one layout with
                    ' TaskName first. The Grant, Revoke, Copy and Replace host-list tables copy
                    ' the tblHostsListForObjectEnum columns.
                    lobj_DAO.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    ' Eight Text(3) rule columns, the tblManagerSelectedApplyRules set without
                    ' ExportPermissions.
                    lobj_DAO.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    ' tblGrantSelectedPermissions holds only Name Text(255), with no Type column,
                    ' unlike the Power Search selected-permission tables.
                    lobj_DAO.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)


                    ' tblRevokeSearchReports and tblReplaceSearchReports repeat this layout.
                    ' tblCopySearchReports replaces ShareProfile with SourceShareProfile and
                    ' TargetShareProfile.
                    lobj_DAO.execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerReports] ([Folder/File Path] TEXT(255),[User/Group Name] TEXT(255), [Permissions] Memo, [Inherited] Text(255), [ApplyTo] Text(255),[Access control Type] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)

                    ' tblRevokeoptions has the same ten columns as tblRevokeManageroptions.
                    lobj_DAO.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeSelectedOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    ' tblRevokeSharedFoldersList and tblReplaceSharedFoldersList share one layout
                    ' with Include Files and ReportID after it. This differs from
                    ' tblRevokeManagerSharedFoldersList, where ReportID is second.
                    lobj_DAO.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)
                    'Folder Search option
                    lobj_DAO.execute("Create Table [tblRevokeFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    ' tblRevokeFolderLevels matches tblRevokeManagerFolderLevels column for
                    ' column.
                    lobj_DAO.execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                    'Copy Enumeration options
                    lobj_DAO.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    ' The source and target folder lists of the copy task share the same columns
                    ' as tblGrantSharedFoldersList.
                    lobj_DAO.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)

                    ' tblCopySelectedApplyRules declares its columns as nvarchar rather than Text.
                    ' It has the eight Grant rule flags plus five select and exclude flags.
                    lobj_DAO.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , adExecuteNoRecords)

                    ' tblCopyAccountIndex has exactly the columns of tblCopyShareIndex, including
                    ' a column named ShareIndex.
                    lobj_DAO.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , adExecuteNoRecords)
                    ' tblCopyCheckedAccounts repeats tblCopySelectedAccounts with Access Type
                    ' narrowed to Text(20) and with Index Integer and ReportID Text(50) added at
                    ' the end.
                    lobj_DAO.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , adExecuteNoRecords)

                    ' tblReplaceoptions holds two Text(3) flags per task.
                    lobj_DAO.execute("Create Table [tblReplaceoptions] ([TaskName] Text(255),[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    ' tblReplaceUserAccountsList has the same columns as tblReplaceAccountsList,
                    ' with ReportID last.
                    lobj_DAO.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , adExecuteNoRecords)

                    ' tblReplaceLevels has the same shape as tblRevokeFolderLevels: four Text(3)
                    ' modes, SubFolderLevel Integer and a Text(3) suffix.
                    lobj_DAO.execute("Create Table [tblReplaceLevels] ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer,[ReplaceSuffix] Text(3))", , adExecuteNoRecords)

                    ' The search-string columns here are StartStrings and EndStrings, not the
                    ' SearchStartString and SearchEndString names used by the revoke and Power
                    ' Search search tables.
                    lobj_DAO.execute("Create Table [tblReplaceSearchStringlist]   ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , adExecuteNoRecords)

                    ' tblApplyCAPSearchReports and tblRevokeCAPSearchReports share one layout, as
                    ' do tblCentralPolicyDetails and tblRevokeCentralPolicyDetails.
                    lobj_DAO.execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , adExecuteNoRecords)
                    ' In the two CAP folder lists, Include subFolders and Include Files are
                    ' nvarchar(3) rather than the YesNo type of the other folder lists, and there
                    ' is no Folder Level column.
                    lobj_DAO.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                    ' tblRevokeCAPOptions holds two nvarchar(3) flags next to TaskName.
                    lobj_DAO.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , adExecuteNoRecords)


                    ' tblManagerCAPReports stores CAP names as Memo against a Text(255) folder or
                    ' file path.
                    lobj_DAO.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , adExecuteNoRecords)
                    ' The Manager and Revoke Manager tables from here repeat the TempScheduleInfo
                    ' definitions, with ReportID as the second column.
                    lobj_DAO.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)


                    lobj_DAO.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)

                    lobj_DAO.execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)

                ' A new ViewReport file gets both tables. When CreateMDB returns False instead,
                ' only tblCAPHistory is added, and only when it is missing.
                Case "ViewReport"
                    ' tblViewReport stores every column as Memo except Date, which uses the Jet
                    ' Date type.
                    lobj_DAO.execute("Create Table [tblViewReport] ([TaskName] Memo, [Account Name] Memo, [Date] Date, [Share Path] Memo,[Permissions] Memo,[AccessType] Memo,[ApplyOnTo] Memo, [Action Performed] Memo, [Task Status] Memo)", , adExecuteNoRecords)
                    lobj_DAO.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , adExecuteNoRecords)
            End Select

        End If

        ' Closes the connection for every resource on the creation path, including a name that
        ' matched no Case and so had no table created.
        lobj_DAO.Close()
        ' The creation path reports True even when some Create Table statements failed, because
        ' each failure was resumed past without touching CheckDb.
        CheckDb = True
        ' Exit Function stops normal flow from running into the handler below, whose Resume Next
        ' is valid only while an error is being handled.
        Exit Function

' This label is reached only through the On Error GoTo set at the start of the method.
CheckDb_Error:
        ' Resume Next returns to the statement after the one that raised the error. The handler
        ' neither records the error nor changes CheckDb. For example, if Open fails on the
        ' creation path, each following execute and the final Close also fail and are skipped, and
        ' CheckDb still ends True.
        Resume Next

    End Function

End Class
