' Brings a SQL Server back-end database up to the schema that the scheduler, manager, revoke and
' report features read and write. It creates missing tables, adds missing columns and widens name
' columns. One private routine does the work. It opens a connection on DestFile and then branches
' on specProject. Server and domain list projects only get their two tables adjusted and then
' return. Every other project gets the full set of task tables, followed by a one-time move of
' older schedule data whenever one of the newer scheduling tables was just created. Any error is
' logged, and the Finally block closes the connection.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Partial Public Class DataHandler

#Region "   *** Check Table events ***   "

#Region "CheckScheduleNewTablesSQL"
    ''' <summary>
    ''' Makes a change only when the back end is SQL Server. DestFile is passed both to
    ''' OpenDBConnectionEx and to the existence helpers F_TableExists and CheckFieldExists, so all
    ''' of them work on the same database. specProject selects the branch. Every create and add step
    ''' is guarded by an existence check, so calling the routine again on an already upgraded
    ''' database repeats only the ALTER COLUMN statements.
    ''' </summary>
    Private Sub CheckScheduleNewTablesSQL(ByRef DestFile As String, ByRef specProject As String, ByVal DefaultPath As String)

        ' Late-bound connection object, so each Execute call is resolved at run time. Its options
        ' argument is either adExecuteNoRecords or the literal 128S, and both are passed in the
        ' same position.
        Dim Conn As Object = Nothing
        Dim bolAddDateTimeCols As Boolean     'Flag added as CheckScheduleNewTablesSQL function in datahandler module does not add the datetime columns
        Try

            ' Any other back end falls straight through to Finally, and nothing is changed.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' If the connection cannot be opened, the routine stops here. Finally still runs
                ' after Exit Sub.
                If Not OpenDBConnectionEx(Conn, DestFile) Then
                    Exit Sub
                End If

                ' List projects only keep server and domain data, so they skip all the task tables
                ' below.
                If specProject = "DomainList" Or specProject = "ServerList" Then
                    If F_TableExists(DestFile, "tblServers") Then
                        ' The column name is passed bracketed, in the same form used in the ALTER
                        ' statement.
                        If Not CheckFieldExists(DestFile, "tblServers", "[Server Type]") Then
                            Conn.Execute("alter table tblServers Add [Server Type] nvarchar(15)", , adExecuteNoRecords)
                        End If
                    End If


                    If F_TableExists(DestFile, "tblDomains") Then
                        ' Runs on every call with no existence check on the column and no options
                        ' argument. Setting the same width again leaves the schema unchanged.
                        Conn.Execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")

                    End If

                    If F_TableExists(DestFile, "tblServers") Then
                        Conn.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        Conn.Execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If

                    ' The connection is closed before the early return. Finally still executes
                    ' after Exit Sub.
                    Conn.Close()
                    Conn = Nothing
                    Exit Sub
                Else
                    ' The non-list branch creates each task table only when F_TableExists reports
                    ' it missing. The tables do not depend on each other, so the order of these
                    ' blocks does not matter for creation.
                    If Not F_TableExists(DestFile, "tbltCustomList") Then
                        Conn.Execute("Create table tbltCustomList (TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , adExecuteNoRecords)
                    End If

                    'Check for Min Version 3.1 tables
                    If Not F_TableExists(DestFile, "tblHostsListForObjectEnum") Then
                        Conn.Execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblSharedFoldersList") Then
                        Conn.Execute("Create Table [tblSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblAccountsList") Then
                        Conn.Execute("Create Table [tblAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblManagerSharedFoldersList") Then
                        Conn.Execute("Create Table [tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblManagerAccountsList") Then
                        Conn.Execute("Create Table [tblManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                    End If
                    If Not F_TableExists(DestFile, "tblManagerPermissions") Then
                        Conn.Execute("Create Table [tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                    End If
                    If Not F_TableExists(DestFile, "tblManagerAceTypes") Then
                        Conn.Execute("Create Table [tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                    End If
                    'Task Name does not appears in the list, if you have saved a task with name a-1.xml
                    If Not F_TableExists(DestFile, "tblManagerApplyontoOption") Then
                        Conn.Execute("Create Table [tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                    End If
                    'Revoke SharedFolder
                    If F_TableExists(DestFile, "tblManagerSelectedApplyRules") Then
                        If Not CheckFieldExists(DestFile, "tblManagerSelectedApplyRules", "[ExportPermissions]") Then
                            Conn.Execute("alter table tblManagerSelectedApplyRules Add [ExportPermissions] nvarchar(3)", , adExecuteNoRecords)
                        End If
                    Else
                        ' A new table already includes [ExportPermissions]. An existing table gets
                        ' it from the branch above. Either way the column is present afterwards.
                        Conn.Execute("Create Table [tblManagerSelectedApplyRules]    " & _
                            "([TaskName] nvarchar(255), " & _
                            "[ResetAllAccountMode] nvarchar(3), " & _
                            "[ResetExistAccountMode] nvarchar(3), " & _
                            "[ModifyExistAccountMode] nvarchar(3), " & _
                            "[RemoveExplicitAccount] nvarchar(3), " & _
                            "[IncludeDescendants] nvarchar(3), " & _
                            "[ExportPermissions] nvarchar(3), " & _
                            "[AllowInheritance] nvarchar(3), " & _
                            "[CopyInheritance] nvarchar(3), " & _
                            "[RemoveInheritance] nvarchar(3))", , 128S)

                        'manager settings are removed when the manager task is saved
                        ' It is removed from the table as the CheckColumnExistsEx checks for the [ResetAllAccountMode] column which was a new one added on 1.4.0 versions. it was added twice.
                    End If

                    'Revoke permission
                    If Not F_TableExists(DestFile, "tblRevokeManageroptions") Then
                        ' The option columns are nvarchar(3), the same width used by the other
                        ' manager option tables.
                        Conn.Execute("Create Table [tblRevokeManageroptions] " & _
                        "([TaskName] nvarchar(255)," & _
                        "[RevokeAllAccount] nvarchar(3)," & _
                        "[RevokeSelectedAccount] nvarchar(3)," & _
                        "[RevokeAllAccountsoption] nvarchar(3)," & _
                        "[RevokeSelectedAccountsoption] nvarchar(3)," & _
                        "[RevokeAllpermissions] nvarchar(3)," & _
                        "[RevokeSelectedpermissions] nvarchar(3)," & _
                        "[ExactPermissionMode] nvarchar(3)," & _
                        "[RevokeOrphanedAccount] nvarchar(3))", , 128S)
                    End If

                    ''Check manager table as that table gets created while frist revoke permission
                    If Not F_TableExists(DestFile, "tblRevokeManagerOrphanedSIDs") Then
                        ' Holds one row for each task and SID pair.
                        Conn.Execute("Create Table [tblRevokeManagerOrphanedSIDs] " & _
                        "([TaskName] nvarchar(255), " & _
                         "[SID] nvarchar(255))", , 128S)
                    End If


                    If Not F_TableExists(DestFile, "tblRevokeManagerSharedFoldersList") Then
                        ' Unlike the manager folder list, this table also has an [Include Files]
                        ' column.
                        Conn.Execute("Create Table [tblRevokeManagerSharedFoldersList] " & _
                                                     "([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,  [Include Files] Bit, [DomainName] nvarchar(255))", , 128S)
                    End If

                    If Not F_TableExists(DestFile, "tblRevokeManagerAccountsList") Then
                        Conn.Execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblRevokeManagerPermissions") Then
                        Conn.Execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                    End If
                    If Not F_TableExists(DestFile, "tblRevokeManagerAceTypes") Then
                        Conn.Execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                    End If
                    If Not F_TableExists(DestFile, "tblRevokeManagerFolderSearch") Then
                        Conn.Execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                    End If
                    If Not F_TableExists(DestFile, "tblRevokeManagerFolderLevels") Then
                        Conn.Execute("Create Table [tblRevokeManagerFolderLevels] " & _
                            "([TaskName] nvarchar(255)," & _
                            "[ApplyUptoNlevel] nvarchar(3)," & _
                            "[ApplyonNlevel] nvarchar(3)," & _
                            "[ApplyafterNlevel] nvarchar(3)," & _
                            "[ApplyLeafNodes] nvarchar(3)," & _
                            "[Subfolderlevel] Integer," & _
                            "[RevokeSuffix] nvarchar(3))", , 128S)
                    End If
                    'Shared folder

                    If Not F_TableExists(DestFile, "tblManagerScheduledReports") Then
                        bolAddDateTimeCols = True
                        Conn.Execute("Create Table [tblManagerScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblFolderPermReportLevelOptions") Then
                        Conn.Execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                    End If


                    'Check for Min Version 3.1 tables
                    'the servertype property for domains are not expanded automatically
                    If F_TableExists(DestFile, "tblScheduleMain") Then
                        ' Older tables are altered only if they exist. A database without
                        ' tblScheduleMain is left without it.
                        If Not CheckFieldExists(DestFile, "tblScheduleMain", "[TaskType]") Then
                            Conn.Execute("alter table tblScheduleMain Add [TaskType] nvarchar(50)", , adExecuteNoRecords)
                        End If
                    End If

                    'Check for Min Version 3.2 tables
                    If F_TableExists(DestFile, "tblSchedules") Then
                        ' Adds [Option] only when tblSchedules exists and lacks the column.
                        If Not CheckFieldExists(DestFile, "tblSchedules", "[Option]") Then
                            Conn.Execute("alter table tblSchedules Add [Option] nvarchar(50)", , adExecuteNoRecords)
                        End If
                    End If

                    'Scheduler New Table And frequent Changes
                    bolAddDateTimeCols = False
                    'New table named tblDomainSummaryHostsList  is added.
                    If Not F_TableExists(DestFile, "tblDomainSummaryHostsList") Then
                        ' Creating any one of the three tables is enough to trigger the migration
                        ' block below.
                        bolAddDateTimeCols = True
                        Conn.Execute("Create table tblDomainSummaryHostsList ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    'New table named tblDomainScanOption  is added.
                    If Not F_TableExists(DestFile, "tblDomainScanOption") Then
                        bolAddDateTimeCols = True
                        Conn.Execute("Create table tblDomainScanOption ([TaskName] nvarchar(255), [Report Name] nvarchar(80), [Domain Name] nvarchar(255), [Scan Option] Integer)", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblScheduledReports") Then
                        'Added  two more columns "[Email Format] nvarchar (6), [Email] nvarchar (6) in older schedule task for easy migration in the tblScheduledReports
                        bolAddDateTimeCols = True
                        ' nvarchar(max) is used for the address, body and display-name columns,
                        ' which may hold long text.
                        Conn.Execute("Create Table [tblScheduledReports]  ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), [Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), [Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6),[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max),[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50),[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , adExecuteNoRecords)
                    End If

                    ' The migration runs only in the call that creates at least one of the three
                    ' tables. Example: on a database with none of them, all three are created, the
                    ' flag is True and the move calls run once. On the next call all three exist,
                    ' the flag stays False, and only the column widening in the Else branch runs.
                    If bolAddDateTimeCols = True Then

                        ' Each move call receives the older table name first and the new table
                        ' name second, followed by an empty final argument.
                        MoveDomainScanSettingsToNewTable(DestFile, "tblDomScanOption", "tblDomainScanOption", "")
                        MoveDomainScanHostsListToNewTableSQL(DestFile, "tblDomSummaryHostsList", "tblDomainSummaryHostsList", "")

                        ' The same older source table, tblScheduleMast, is fed into both the
                        ' scheduled-report table and the manager scheduled-report table.
                        MoveScheduledReportsToNewTableSQL(DestFile, "tblScheduleMast", "tblScheduledReports", "")
                        MoveScheduledReportsToNewTableSQL(DestFile, "tblScheduleMast", "tblManagerScheduledReports", "")


                        ' Called after the new tables are created, so the date and time columns
                        ' can be added to them.
                        AddDateTimeColumns(DestFile, "")
                        'DC and SB entries are changed as OS type and Server type in the criteria2 table
                        Conn.Execute("Update tblcriteria1 set criteria1 = " & Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
                        ' Same rewrite for the server type wording, and the same dependency on
                        ' tblCriteria1.
                        Conn.Execute("update tblcriteria1 set criteria1 = " & Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)

                    Else
                        ' The tables already existed, so only their name columns are widened to
                        ' nvarchar(255).
                        If F_TableExists(DestFile, "tblDomainSummaryHostsList") Then
                            Conn.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                            Conn.Execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                        End If

                        If F_TableExists(DestFile, "tblDomainScanOption") Then
                            Conn.Execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                        End If
                    End If

                    'Registry Tables
                    If Not F_TableExists(DestFile, "tblRegKeyHistory") Then
                        ' The registry tables hold key history and useful keys. [Key Name] in
                        ' tblRegKeyHistory is nvarchar(max).
                        Conn.Execute("Create Table [tblRegKeyHistory] ([SNo] Integer, [Key Root] Integer, [Key Name] nvarchar(max))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblTipSetting") Then
                        ' A single-character setting, created empty.
                        Conn.Execute("Create Table [tblTipSetting]       ([ShowTips] nvarchar(1))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblCustomPropertySettings") Then
                        ' Name and value pairs, each limited to 50 characters.
                        Conn.Execute("Create Table [tblCustomPropertySettings] ([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblUsefulKeys") Then
                        Conn.Execute("create table [tblUsefulKeys] ([Key Name] nvarchar(255))", , adExecuteNoRecords)
                    End If

                    'Check tables for menu
                    If Not F_TableExists(DestFile, "tblCriteria1") Then
                        ' The criteria tables are keyed by TaskName and ReportID, like the other
                        ' report option tables.
                        Conn.Execute("Create table tblCriteria1 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , adExecuteNoRecords)
                    End If

                    If Not F_TableExists(DestFile, "tblCriteria2") Then
                        Conn.Execute("Create table tblCriteria2 (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , adExecuteNoRecords)
                    End If

                    'Table for check report result hosts
                    If Not F_TableExists(DestFile, "tblReportHostInputSettings") Then
                        ' [Host Input Option] and [Profile Type] are stored as integers.
                        Conn.Execute("Create table [tblReportHostInputSettings] ([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , adExecuteNoRecords)
                    End If

                    'Auto Enum Dialog doesn't populate the saved report results hosts
                    If Not CheckFieldExists(DestFile, "tblSchedules", "[Host Input Option]") Then
                        ' Unlike the [Option] check above, this test is not guarded by
                        ' F_TableExists on tblSchedules.
                        Conn.Execute("ALTER TABLE tblSchedules ADD [Host Input Option] Integer", , adExecuteNoRecords)
                    End If

                    'timebomb due to host size exceeds criteria 1 size
                    If F_TableExists(DestFile, "tblFilter") Then
                        ' Widens [Host Name] to 255 characters in existing filter and custom view
                        ' tables on every call.
                        Conn.Execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If F_TableExists(DestFile, "tblCustomView") Then
                        Conn.Execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If


                    'Check for min version 3.3 tables end

                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description come from the VB Err object, which is filled in for
            ' the caught exception. The first failing statement ends the upgrade, and the
            ' remaining steps are not attempted on this call.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleNewTablesSQL")
        Finally
            ' Runs after normal completion, after an exception, and after either Exit Sub, so
            ' every path out of the routine reaches this call.
            CloseDBConnectionEx(Conn)
            Conn = Nothing
        End Try
    End Sub
#End Region

#End Region


End Class
