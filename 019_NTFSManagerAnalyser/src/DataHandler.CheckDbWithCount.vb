' Makes sure the Jet database file behind a named resource exists and holds the tables that
' resource needs. CheckDbWithCount turns the resource name into a file path through DbName. For
' seven settings-type resources it first tries the existing file: it opens it, hands it to
' CreateOrUpdateTable, and for five of them registers primary keys and returns True. Every other
' route falls to the creation path, which calls CreateMDB and then runs the CREATE TABLE
' statements listed for that resource over one ADO connection. Errors are resumed at the next
' statement, so one failing statement does not stop the rest.
Partial Public Class DataHandler

    ''' <summary>
    ''' AStr_Resource picks both the file, through DbName, and the table set. The same name must
    ''' appear in one of the case lists below, or no tables are created for it. Returns False only
    ''' when CreateMDB reports failure; the other two exits both return True.
    ''' </summary>
    Function CheckDbWithCount(ByVal AStr_Resource As String, ByVal Count As Integer) As Boolean
        ' On a runtime error, control jumps to ErrHandler, whose Resume Next restarts at the
        ' statement after the failing one. The method depends on this. A CREATE TABLE that Jet
        ' rejects, for instance because the table already exists in the file, is passed over and
        ' the next statement runs instead of the whole call ending.
        On Error GoTo ErrHandler
        ' '.' stands for the current resource held in GStr_Resource, so a call with '.' behaves
        ' exactly like a call with that stored name. For example, if GStr_Resource holds
        ' 'Schedule', the file and table list for 'Schedule' are used from here on.
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        ' Declared as Object and filled by CreateObject, so every call on it is bound at run time
        ' against the ADO Connection COM object. The same variable is reused for the second
        ' connection opened on the creation path.
        Dim AConnection As Object
        Dim lFlag1 As Boolean, AStr_dbName As String
        ' lFlag1 starts True for the early-return route and is forced to False at CreateFile. It
        ' therefore stays True without further assignment only on the route that returns from
        ' inside the first Select.
        lFlag1 = True
        ' DbName maps the resource to the database file path. That path is checked with Dir, used
        ' as the Jet Data Source, and passed to both CreateOrUpdateTable and CreateMDB, so all of
        ' them work on one file.
        AStr_dbName = DbName(AStr_Resource)
        Select Case AStr_Resource
            ' These seven names share one existence check. Dir returns an empty string when no
            ' file matches, so Len(Trim(...)) = 0 means the file is absent and the method goes
            ' straight to creation without opening anything. Example: for 'Favorites' with no file
            ' at the DbName path, control reaches CreateFile and the five-resource table list
            ' runs.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                If Len(Trim(Dir(AStr_dbName, vbNormal))) = 0 Then GoTo CreateFile
                ' Created late-bound from the ADODB.Connection ProgID, so no ADO type library
                ' reference is needed at compile time.
                AConnection = CreateObject("ADODB.Connection")
                ' Opens the existing file with the Jet 4.0 OLE DB provider. The connection string
                ' carries only the provider and the path, so no password or other option is passed
                ' to the engine.
                AConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_dbName)
                ' CreateOrUpdateTable receives the path and resource name, not the open
                ' connection. Whatever it changes in the file happens before the re-check and
                ' before RegisterPrimaryKeys below.
                CreateOrUpdateTable(AStr_dbName, AStr_Resource)
                ' After CreateOrUpdateTable the two list resources part from the other five. The
                ' five may return True here, while DomainList and ServerList always continue to
                ' the creation path.
                Select Case AStr_Resource
                    Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        ' Checked again after CreateOrUpdateTable. If the file is not there at this
                        ' point, these five resources go to the creation path instead of returning
                        ' True.
                        If Len(Trim(Dir(AStr_dbName, vbNormal))) = 0 Then
                            GoTo CreateFile
                        End If
                    ' DomainList and ServerList always go on to CreateFile, even though Dir has
                    ' just found their file. The connection is closed first because CreateFile
                    ' assigns a fresh connection to the same variable. CreateMDB is then called on
                    ' the existing path, and the four domain/server statements run; any that raise
                    ' an error are passed over by the handler.
                    Case Else
                        AConnection.Close()
                        GoTo CreateFile
                End Select
                ' Reached only by the five settings resources whose file is found both before and
                ' after CreateOrUpdateTable. RegisterPrimaryKeys works on the still-open
                ' connection, so it has to stay ahead of Close.
                RegisterPrimaryKeys(AConnection)
                AConnection.Close()
                ' Setting the variable to Nothing drops this reference to the COM object once it
                ' is closed.
                AConnection = Nothing
                ' Returns True without running any CREATE TABLE statement. This is the only exit
                ' that skips both CreateMDB and the table lists.
                Return lFlag1
            ' Any resource outside the seven above, such as 'Reports' or 'Archive', does nothing
            ' here and falls through End Select into CreateFile. CreateMDB and that resource's
            ' table list therefore run on every call for those names.
            Case Else

        End Select
CreateFile:
        ' CreateFile is reached either by fall-through or by GoTo from the branch above. lFlag1
        ' goes to False here so that a CreateMDB failure on the next line returns False.
        lFlag1 = False
        ' CreateMDB gets the same path DbName produced. When it returns False the method ends at
        ' once, before any connection is opened on the creation path.
        If Not CreateMDB(AStr_dbName) Then
            Return lFlag1
        End If
        ' Opens a new connection on the file CreateMDB handled. All CREATE TABLE statements for
        ' the chosen resource go through it, and it is closed once after End Select.
        AConnection = CreateObject("ADODB.Connection")
        AConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_dbName)
        ' Picks the table list by resource name. A name that matches no case creates no tables,
        ' but the connection is still opened and closed and the method returns True.
        Select Case AStr_Resource
            ' TempScheduleInfo gets the scheduled-report tables plus per-task copies of the
            ' Manager and RevokeManager settings tables. Each statement passes 128 as the Options
            ' argument of Connection.Execute, the ADO value adExecuteNoRecords, so no recordset is
            ' built for the DDL. TaskName is the first column of most tables here and ties the
            ' rows of one task together across them.
            Case "TempScheduleInfo"
                ' tblScheduledReports keeps a task's output choices: export and print flags as
                ' one-character text, export path and format, printer, and the e-mail fields. To
                ' Address, From Address, Mail Body and Display Name are Memo, so they are not
                ' limited to 255 characters like the Text columns beside them.
                AConnection.execute("Create Table [tblScheduledReports] " & _
                       " ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), " & _
                       "[Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255)," & _
                       "[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                ' This tblSchedules layout matches the one created for the settings resources
                ' below, column for column and width for width, so code reading either file sees
                ' the same six fields.
                AConnection.execute("Create Table [tblSchedules]    " & _
                       " ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), " & _
                       "[STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , 128)
                ' tblCriteria1, tblCriteria2 and tbltCustomList are keyed by TaskName plus
                ' ReportID, so one task can hold criteria for several reports. The same three
                ' definitions appear again in the settings list below.
                AConnection.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                AConnection.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                AConnection.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' Here tblDomainSummaryHostsList and tblDomainScanOption carry TaskName and Report
                ' Name columns. The 'Domains' case creates a two-column tblDomainSummaryHostsList
                ' with only Domain Name and Host Name, so that table's layout depends on which
                ' file is open.
                AConnection.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AConnection.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                ' tblHostsListForObjectEnum has the same definition in every case that creates it:
                ' TempScheduleInfo, the settings resources, Reports, Power Search and Manager
                ' Power Search. The same reading code can therefore work against any of those
                ' files.
                AConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' In this case the folder and account lists put ReportID second, right after
                ' TaskName. In the 'Reports', 'Power Search' and 'Manager Power Search' cases
                ' ReportID comes after Include subFolders or Account Name. Any INSERT that relies
                ' on column order instead of column names must match the file it writes to.
                ' [Include subFolders] is a YesNo column here.
                AConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255))", , 128)
                ' The Manager tables hold one task's permission settings: permission names, ACE
                ' type names, apply-onto choices with a three-character Mode, and the apply-rule
                ' flags. Every flag is stored as Text(3) rather than YesNo.
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                       " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' tblManagerSelectedApplyRules holds nine Text(3) flags per task. The statement is
                ' repeated word for word in TempScheduleInfo, the settings resources, Reports,
                ' Power Search, Manager Power Search and Permission Manager, so adding a flag
                ' means changing all six copies.
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                ' tblRevokeManageroptions has eight Text(3) switches per task. The Permission
                ' Manager case creates the same column layout under the name tblRevokeoptions, as
                ' well as this table itself.
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                ' The RevokeManager folder list adds an [Include Files] YesNo column that the
                ' Manager folder list lacks. Otherwise it keeps ReportID second, as this case's
                ' other lists do.
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, " & _
                                      " [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                ' Folder search settings keep a start string and an end string per task.
                ' tblRevokeManagerFolderLevels stores four level modes as Text(3) flags and the
                ' level number itself in the Integer column Subfolderlevel.
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' tblManagerScheduledReports is a narrower form of tblScheduledReports. It keeps
                ' the export settings, file name and report title only, with no print or e-mail
                ' columns.
                AConnection.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), " & _
                       "[Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
                ' In this case, the settings case and 'Reports', tblFolderPermReportLevelOptions
                ' holds Include Membership and Include SID. The two Power Search cases give the
                ' same table Include Files and Show Exact Permissions instead, so which options
                ' can be stored depends on the file.
                AConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3)," & _
                                       "[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                ' tblReportHostInputSettings differs between cases. Here and in the settings case
                ' it starts with Domain Name and then TaskName. 'Reports' has no TaskName at all,
                ' and the two Power Search cases put TaskName first.
                AConnection.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
            ' The five settings resources share this one table list. A first call with any of
            ' them, for example 'Favorites', also creates tblFilter, tblCustomView, the schedule
            ' tables and the archive and configuration tables further down.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                ' tblFilter and tblCustomView are addressed by RLevel, Domain Name, Host Name and
                ' STab. Their payload columns, Conditions and SFields, are Memo, so long condition
                ' text or field lists are not limited to 255 characters.
                AConnection.execute("Create Table [tblFilter]        " & _
                       "([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), " & _
                       "[STab] Text(255), [Sno] Integer, [Conditions] Memo)", , 128)
                AConnection.execute("Create Table [tblCustomView]    " & _
                       "([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), " & _
                       "[STab] Text(255), [SFields] Memo )", , 128)
                ' tblFavorites uses Text(25) for both domain and host names, far narrower than the
                ' 255-character name columns elsewhere, so a longer name does not fit in this
                ' table.
                AConnection.execute("Create Table [tblFavorites]     " & _
                       "([Domain Name] Text(25), [Host Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblSchedules]     " & _
                       "([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), " & _
                       "[STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , 128)
                ' tblScheduleMast has the same columns as tblScheduledReports in TempScheduleInfo.
                ' The one difference is its second column, which is named Src Name instead of
                ' Report Name and widened from 55 to 255 characters.
                AConnection.execute("Create Table [tblScheduleMast]  " & _
                       "([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), " & _
                       "[Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), " & _
                       "[Printer] Text(255), [File Name] Text(255), [Report Title] Text(255)," & _
                       "[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo," & _
                       "[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                ' tblScheduleMain pairs each TaskName with a TaskType. tblRegKeyHistory stores
                ' registry keys with a Number sequence and root and keeps the key path as Memo.
                AConnection.execute("Create Table [tblScheduleMain]  " & _
                       "([TaskName] Text(255), [TaskType] Text(50))", , 128)
                AConnection.execute("Create Table [tblRegKeyHistory] " & _
                       "([SNo] Number, [Key Root] Number, [Key Name] Memo)", , 128)
                ' tblTipSetting holds a single one-character ShowTips field.
                ' tblCustomPropertySettings holds name/value pairs, each side limited to 50
                ' characters.
                AConnection.execute("Create Table [tblTipSetting]       " & _
                       "([ShowTips] Text(1))", , 128)
                AConnection.execute("Create Table [tblCustomPropertySettings]       " & _
                           "([Property Name] Text(50), [Property Value] Text(50))", , 128)
                AConnection.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , 128)
                AConnection.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                AConnection.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                AConnection.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' Two pairs of similar tables are made here. tblDomSummaryHostsList and
                ' tblDomScanOption use Text(25) names and an Option Number column.
                ' tblDomainSummaryHostsList and tblDomainScanOption, on the next lines, use
                ' 255-character names, a Report Name and a Scan Option column.
                AConnection.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , 128)
                AConnection.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , 128)
                AConnection.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AConnection.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                AConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' From tblSharedFoldersList to tblReportHostInputSettings, every statement repeats
                ' a TempScheduleInfo definition exactly, only in a slightly different order. A
                ' change to any of these tables has to be made in both lists.
                AConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                       " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), " & _
                       "[Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, " & _
                                      " [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3)," & _
                                       "[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                AConnection.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)

                ' RegisterPrimaryKeys gets the connection before the archive tables are made.
                ' The statements that follow still go through the same AConnection.
                RegisterPrimaryKeys(AConnection)
                ' In this file tblPrimaryKeyList has Key1 to Key7. The 'Archive' case creates the
                ' same table with Key1 to Key10, so Key8 to Key10 exist only in an Archive file.
                AConnection.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255)," & _
                                           "[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255)," & _
                                           "[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , 128)
                ' CheckArchiveTable receives the connection here before tblArchiveList and
                ' tblArchiveHistory are created. The 'Archive' case calls it after creating them.
                CheckArchiveTable(AConnection)
                AConnection.execute("Create table [tblArchiveList] ([ArchiveName] Text(255)," & _
                              "[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255)," & _
                              "[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                ' This tblArchiveHistory names its first column ArchiveName and has five columns.
                ' The 'Archive' case spells it [Archive Name] and adds Exported Date and Source
                ' Name, so queries on that column must use the spelling of the file they read.
                AConnection.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255)," & _
                "[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , 128)
                ' tblConfigSettings pairs a server name with an e-mail address and is created only
                ' in the settings resources' list.
                AConnection.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , 128)
            ' Reached both for missing files and, through the GoTo above, for files that already
            ' exist. Host names are capped at 65 characters and server types at 15. The AD pair
            ' repeats this layout and adds a Forest Name column to the domain table.
            Case "DomainList", "ServerList"
                AConnection.execute("Create Table [tblDomains]       " & _
                       "([Domain Name] Text(25))", , 128)

                AConnection.execute("Create Table [tblServers]       " & _
                       "([Domain Name] Text(25), [Host Name] Text(65), " & _
                       "[Server Type] Text(15))", , 128)
                AConnection.execute("Create Table [tblADDomains]       " & _
                      "([Domain Name] Text(25),[Forest Name] Text(100))", , 128)
                AConnection.execute("Create Table [tblADServers]       " & _
                       "([Domain Name] Text(25), [Host Name] Text(65), " & _
                       "[Server Type] Text(15))", , 128)
            ' MakeDefaultTables runs first here and in 'Resources', but last in 'Enumerator'. If
            ' it creates a table whose name is also used in the same case, whichever statement
            ' runs second raises an error and is passed over, leaving the first definition in the
            ' file.
            Case "Domains"
                MakeDefaultTables(AConnection)
                ' In this domain-wide file the share tables carry a Domain Name column, while the
                ' 'Resources' case creates tblDisk, tblDiskSecurity and tblOther without it. Here
                ' tblDiskSecurity also names its host column Server Name rather than Host Name.
                AConnection.execute("Create Table [tblDomainSummary] " & _
                       "([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , 128)
                AConnection.execute("Create table tblDomainSummaryHostsList " & _
                       "([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AConnection.execute("Create Table [tblServers]       " & _
                       "([Domain Name] Text(25), [Host Name] Text(65), " & _
                       "[Server Type] Text(15))", , 128)
                AConnection.execute("Create Table [tblDisk]               " & _
                       "([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), " & _
                       "[Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, " & _
                       "[Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                AConnection.execute("Create Table [tblDiskSecurity]       " & _
                       "([Domain Name] Text(255),[Server Name] TEXT(255), " & _
                       "[SecShareName] TEXT(255), [User Name] TEXT(255), " & _
                       "[Security] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblOther]              " & _
                       "([Domain Name] Text(255),[Host Name] TEXT(255), " & _
                           "[Resource Name] TEXT(255), [Source Type] TEXT(100), " & _
                        "[maximum uses] TEXT(100), Path MEMO)", , 128)
                ' tblProfileComputerList has the same four columns in 'Domains', 'Resources' and
                ' 'Reports'. Profile Type is Number, and profile names are capped at 150
                ' characters.
                AConnection.execute("Create Table [tblProfileComputerList] " & _
                           "([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
            ' Both names select the same host-level table list. Most of its tables are keyed by
            ' Host Name with no domain column; tblProfileComputerList is the exception.
            Case "Resources", "Shares and Resources"
                MakeDefaultTables(AConnection)
                AConnection.execute("Create Table [tblDisk]               " & _
                       "([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), " & _
                    "Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                AConnection.execute("Create Table [tblDiskSecurity]       " & _
                       "([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblOther]              " & _
                       "([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), " & _
                       "[maximum uses] TEXT(100), Path MEMO)", , 128)
                ' tblPrinter here uses spaced, bracketed names such as [Printer Name]. The
                ' 'Reports' case creates a tblPrinter with DomainName and unspaced names such as
                ' PrinterName, so SQL against this table must match the file.
                AConnection.execute("Create Table [tblPrinter]            " & _
                       "([Host Name] TEXT(255), [Printer Name] TEXT(255), " & _
                       "[Port Name] TEXT(255), [Driver Name] TEXT(255), " & _
                       "Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , 128)
                ' tblCurrent and tblOpenFiles store counts and times as LONG integers. The Read,
                ' Write and Create columns of tblOpenFiles are three-character text.
                AConnection.execute("Create Table [tblCurrent]            " & _
                       "([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, " & _
                       "[Time] LONG, [Idle Time] LONG)", , 128)
                AConnection.execute("Create Table [tblOpenFiles]          " & _
                       "([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), " & _
                       "[Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , 128)
                AConnection.execute("Create Table [tblShares]             " & _
                       "([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                ' tblFolders and tblFolderSecurity list folders and their per-account security
                ' rows. tblFiles and tblFileSecurity do the same for files, and tblFiles adds a
                ' Number SNo column. Names containing a slash or hyphen, such as [Folder/File
                ' Name], need brackets in every query.
                AConnection.execute("Create Table [tblFolders]            " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFolderSecurity]     " & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), " & _
                       "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                AConnection.execute("Create Table [tblFiles]        " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                AConnection.execute("Create Table [tblFileSecurity] " & _
                                "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), " & _
                                "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                AConnection.execute("Create Table [tblProfileComputerList] " & _
                    "([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
            ' tblAllAccounts and tblDCAllAccounts differ in one column only: tblDCAllAccounts
            ' stores Account Name as Memo, while tblAllAccounts caps it at 255 characters. The SID
            ' is kept as text in both.
            Case "Enumerator"
                AConnection.execute("Create Table [tblAllAccounts] " & _
                       "([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), " & _
                       "[Account Type] Text(25),[Account SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblDCAllAccounts] " & _
                           "([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, " & _
                           "[Account Type] Text(25),[Account SID] Text(255))", , 128)
                ' This tblShares uses DomainName, ServerName, Share Name and Share Path. The
                ' 'Resources' tblShares uses Host Name, Shares Name and Shares Path, so the two
                ' files are not interchangeable for this table.
                AConnection.execute("Create Table [tblShares]      " & _
                "([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , 128)
                MakeDefaultTables(AConnection)
            Case "Reports"
                ' tblDomainMaster stores a LONG ErrorNumber per server next to domain, server and
                ' OS type. tblOSDetails keeps service pack and build number as text.
                AConnection.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , 128)
                AConnection.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , 128)
                AConnection.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , 128)
                ' tblUser keeps GroupName as Memo, so a user's group list is not limited to 255
                ' characters. It also carries a ReportID column.
                AConnection.execute("Create table tblUser" & _
                         "(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100)," & _
                         "AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , 128)
                AConnection.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , 128)
                ' tblStatus here has no TaskName. The two Power Search cases create it with
                ' TaskName in front, so filtering status rows by task is possible only in those
                ' files.
                AConnection.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' tblDomains and tblServers here use 255-character names and have no Server Type.
                ' tblDomains1 and tblServers1, further down, copy the narrower DomainList layout,
                ' including Server Type.
                AConnection.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , 128)
                AConnection.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AConnection.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , 128)
                AConnection.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Security] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , 128)
                AConnection.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , 128)
                ' tblDrive stores Capacity as SINGLE but UsedSpace and FreeSpace as 50-character
                ' text.
                AConnection.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , 128)
                AConnection.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , 128)
                ' The UserGroups and Folders-UserGroups security tables extend the Resources
                ' folder security layout with Access Type, SID, Account Type and a Memo Member of
                ' column.
                AConnection.execute("Create Table [tblUserGroups-Folders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), " & _
                                    "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                AConnection.execute("Create Table [tblFolders-UserGroups]" & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFolders-UserGroups-FolderSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), " & _
                       "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                ' The Manager lists here follow this same order, with ReportID near the end. The
                ' RevokeManager folder and account lists a few lines down keep ReportID second, so
                ' the two families differ within this one file.
                AConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                       " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, " & _
                                      " [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                ' Each Folders or Files pair splits a report into an object table (path, owner)
                ' and a security table. The object table names use Users and the security table
                ' names use User.
                AConnection.execute("Create Table [tblFolders-Users-FolderPermissions] " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                ' The Type column is spelled [Type(Inherited & Explicit)] without a space in this
                ' table, but [Type (Inherited & Explicit)] with a space in the
                ' effective-permission tables that follow. Queries must use each table's own
                ' spelling. The effective tables also keep Effective Permissions as Memo.
                AConnection.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), " & _
                       "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)", , 128)
                AConnection.execute("Create Table [tblFolders-Specific-EffectivePermissions] " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), " & _
                       "[Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                AConnection.execute("Create Table [tblFiles-Specific-EffectivePermissions] " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), " & _
                       "[Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                AConnection.execute("Create Table [tblFolders-Users-EffectivePermissions] " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), " & _
                       "[Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                AConnection.execute("Create Table [tblFiles-Users-EffectivePermissions] " & _
                       "([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                AConnection.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]" & _
                       "([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), " & _
                       "[Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , 128)
                AConnection.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                AConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3)," & _
                               "[Include Membership] Text(3),[Include SID] Text(3))", , 128)
                ' tblUserGroups-Files and tblFiles-UserGroups repeat the Resources tblFiles
                ' layout, including the Number SNo column. Their security tables use the extended
                ' UserGroups columns.
                AConnection.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                AConnection.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), " & _
                                        "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                AConnection.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                AConnection.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), " & _
                                        "[Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , 128)
                AConnection.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , 128)
                AConnection.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
            ' tblEvalInfo caps the plain domain name at 32 characters and keeps the DNS name up to
            ' 255. tblEvalComputerInfo lists servers per domain.
            Case "EvalSettings"
                AConnection.execute("Create Table [tblEvalInfo] " & _
                       "([Domain Name] Text(32), [Domain DNS Name] Text(255))", , 128)
                AConnection.execute("Create Table [tblEvalComputerInfo] " & _
                           "([Domain Name] Text(255), [Server Name] Text(255))", , 128)
            ' The Archive file gets the wider tblPrimaryKeyList with ten key columns and the
            ' longer tblArchiveHistory. CheckArchiveTable runs here after all three tables have
            ' been created.
            Case "Archive"
                AConnection.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255)," & _
                                           "[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255)," & _
                                           "[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255)," & _
                                           "[Key9] Text(255),[Key10] Text(255))", , 128)
                AConnection.execute("Create table [tblArchiveList] ([ArchiveName] Text(255)," & _
                              "[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255)," & _
                              "[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                AConnection.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255)," & _
                "[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255)" & _
                ",[Exported Date] text(255),[Source Name] text(255))", , 128)
                CheckArchiveTable(AConnection)
            ' 'Power Search' and 'Manager Power Search' create the same tables and differ in two
            ' columns only. The Manager variant adds [Full Path] to
            ' tblFolders-PowerSearch-Property and [FullFolderPath] to
            ' tblFolders-PowerSearch-Security.
            Case "Power Search"
                AConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                       " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, " & _
                                      " [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3)," & _
                                       "[Include Files] Text(3),[Show Exact Permissions] Text(3))", , 128)
                AConnection.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                ' tblError logs failures with a LONG ErrorNumber, the item name and a Memo
                ' ErrorMessage, tagged by TaskName and Src.
                AConnection.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                ' The Selected tables keep chosen names with a five-character Type per task.
                ' tblSearchReports adds an Integer Inheritance Mode and short text flags for User,
                ' LocalGroup and GlobalGroup.
                AConnection.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                AConnection.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255))", , 128)
                ' tblFolders-PowerSearch-Security keeps four Memo permission columns, so long
                ' permission lists are not limited to 255 characters. It also has an Object Type
                ' of up to ten characters.
                AConnection.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), " & _
                                    "[Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , 128)
                ' tblAccountEnumerationInfo stores two domain/server/option groups per task,
                ' prefixed DC and Wk, each option held as Number.
                AConnection.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AConnection.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , 128)
            Case "Manager Power Search"
                AConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                       " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3)," & _
                                       "[Include Files] Text(3),[Show Exact Permissions] Text(3))", , 128)
                AConnection.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                AConnection.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                AConnection.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AConnection.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                AConnection.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255),[Full Path] memo)", , 128)
                AConnection.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), " & _
                                    "[Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10),[FullFolderPath] memo)", , 128)
                AConnection.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AConnection.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , 128)
            ' Permission Manager keeps separate table families for Grant, Revoke, Copy, Replace
            ' and CAP tasks. Each family has its own folder list, account list, host settings and
            ' search report table, and the list ends with copies of the Manager and RevokeManager
            ' tables.
            Case "Permission Manager"
                AConnection.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' tblGrantSelectedApplyRules has the Manager apply-rule flags without
                ' ExportPermissions, leaving eight Text(3) columns.
                AConnection.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AConnection.Execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AConnection.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' tblManagerReports and tblManagerCAPReports hold result rows keyed by path rather
                ' than by TaskName. tblManagerError has the same layout as tblError in the Power
                ' Search files.
                AConnection.execute("Create Table [tblManagerReports] ([Folder/File Path] TEXT(255),[User/Group Name] TEXT(255), [Permissions] Memo, [Inherited] Text(255), [ApplyTo] Text(255),[Access control Type] Text(255))", , 128)
                AConnection.execute("Create Table [tblManagerError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                AConnection.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255)," & _
                       "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                       "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                       "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                       "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeSelectedOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AConnection.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AConnection.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AConnection.execute("Create Table [tblRevokeFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                ' Copy tasks keep a source folder list and a target folder list of identical
                ' layout. tblCopySearchReports names a share profile for each side.
                AConnection.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                       " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                ' tblCopySelectedApplyRules declares its columns as nvarchar rather than Text and
                ' adds five selection flags to the grant rule set. tblRevokeCAPOptions and the two
                ' CAP folder lists also use nvarchar(3), so their Include flags are text, not
                ' YesNo.
                AConnection.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
                ' tblCopyShareIndex and tblCopyAccountIndex share one layout, and both name their
                ' Integer column ShareIndex.
                AConnection.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                ' tblCopySelectedAccounts and tblCopyCheckedAccounts hold the same account fields.
                ' Access Type is Text(50) in the first and Text(20) in the second, and only the
                ' checked list has Index and ReportID.
                AConnection.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , 128)
                AConnection.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , 128)
                ' Replace tasks follow the revoke family's pattern. tblReplaceLevels uses
                ' Replace-prefixed level flags with an Integer SubFolderLevel, and
                ' tblReplaceAccountsList and tblReplaceUserAccountsList have the same shape.
                AConnection.execute("Create Table [tblReplaceoptions] ([TaskName] Text(255)," & _
                       "[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AConnection.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, " & _
                                       "[Profile Name] Text(150), [Profile Type] Number)", , 128)
                AConnection.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AConnection.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AConnection.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AConnection.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AConnection.execute("Create Table [tblReplaceLevels] ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer,[ReplaceSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblReplaceSearchStringlist]   ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , 128)
                AConnection.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                AConnection.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                AConnection.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255), " & _
                                     " [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , 128)
                AConnection.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , 128)
                ' From here to the end of this case, the Manager and RevokeManager statements
                ' repeat the TempScheduleInfo definitions, with ReportID second. This file can
                ' therefore hold those settings next to the Grant and Revoke ones.
                AConnection.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255)," & _
                   "[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3)," & _
                   "[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3)," & _
                   "[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3)," & _
                   "[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, " & _
                                      " [Include Files] YesNo, [DomainName] text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255), " & _
                                      " [Account Name] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255), " & _
                                      " [Permissions] TEXT(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                AConnection.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AConnection.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), " & _
                           "[Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
            ' In tblViewReport every column except Date is Memo. tblCAPHistory follows the same
            ' rule except that Policy Name is Text(255).
            Case "ViewReport"
                AConnection.execute("Create Table [tblViewReport] ([TaskName] Memo, [Account Name] Memo, [Date] Date, [Share Path] Memo,[Permissions] Memo,[AccessType] Memo,[ApplyOnTo] Memo, [Action Performed] Memo, [Task Status] Memo)", , 128)
                AConnection.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)
        End Select
        ' The connection is closed once, whichever table list ran. An error in a statement above
        ' does not skip this line, because the handler resumes at the statement after the one that
        ' failed.
        AConnection.Close()
        ' lFlag1 becomes True after the table list however many statements the handler passed
        ' over. True here tells the caller that CreateMDB succeeded and the list ran to its end,
        ' not that each table was created.
        lFlag1 = True
        Return lFlag1
ErrHandler:
        ' Resume Next sends execution back to the statement after the one that raised the error,
        ' inside whichever Select branch it happened in. The method therefore carries on toward
        ' the next Return it reaches.
        Resume Next
        Return lFlag1
    End Function

End Class
