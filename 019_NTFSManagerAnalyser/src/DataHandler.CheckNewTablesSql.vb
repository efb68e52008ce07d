' Brings a SQL Server back-end database up to the schema the program expects, for the table set
' whose name prefix GetTableResName returns for FieldName. A DomainList or ServerList request only
' adjusts the domain and server tables and then leaves. Any other request creates each missing
' table, adds missing columns to existing ones, and widens name columns. When one of four newer
' report and scan tables is created, data is copied into it from older tables and stored criteria
' text is reworded; otherwise the existing copies are widened. Every error is logged rather than
' raised, and the connection is closed on each way out.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Resources
Imports NTFSSecurityManagementSuiteCommon
Imports VB = Microsoft.VisualBasic
Imports Pelvera.Common.Utilities

Partial Public Class DataHandler
#Region "Upgrade database"

    ''' <summary>
    ''' This method will be used to upgrade the database if required
    ''' </summary>
    Private Sub CheckNewTablesSQL(ByRef stPassword As String, ByRef FieldName As String)
        ' Late-bound connection opened by OpenDBConnectionEx. Option Strict Off is what allows
        ' execute and Close to be called on an Object. Finally passes whatever is left here to
        ' CloseDBConnectionEx on every exit path.
        Dim cn As Object = Nothing
        ' Becomes True only when this call creates at least one of the four tables checked further
        ' down. It picks between the data-migration branch and the column-widening branch.
        Dim bIsCreated As Boolean
        Dim temp As String = String.Empty
        Try
            ' Every table name below is built as temp followed by the base name, inside square
            ' brackets. For example, a prefix of "A1" turns tblServers into [A1tblServers].
            temp = GetTableResName(FieldName)
            ' With no prefix there is nothing to upgrade. The method returns before any connection
            ' is opened, so Finally receives cn still set to Nothing.
            If String.IsNullOrEmpty(temp) Then
                Return
            End If

            ' Only the SQL Server back end is handled. For any other back end the Try body does
            ' nothing, and only Finally runs.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' A failed open leaves without touching the schema and without writing a log entry
                ' here. Finally still runs.
                If mGlob.OpenDBConnectionEx(cn, stPassword) = False Then
                    Exit Sub
                End If

                ' These two requests only work on tblServers and tblDomains. They add the Server
                ' Type column if it is missing and widen the name columns. They never reach the
                ' table-creation steps below.
                If FieldName = "DomainList" Or FieldName = "ServerList" Then
                    If (FieldExists(cn, temp & "tblServers") = True) Then
                        ' The column check goes through SQLFieldExists, which takes the password
                        ' and bracketed names instead of cn. Server Type is added only when it is
                        ' reported missing, so repeated calls never try to add it twice.
                        If SQLFieldExists(stPassword, "[" & temp & "tblServers]", "[Server Type]") = False Then
                            cn.execute("alter table [" & temp & "tblServers] Add [Server Type] nvarchar(15)", , 128)
                        End If
                    End If
                    If (FieldExists(cn, temp & "tblDomains") = True) Then
                        ' This ALTER COLUMN has no column check in front of it. It is reissued on
                        ' every DomainList or ServerList call and leaves Domain Name at
                        ' nvarchar(255) each time.
                        cn.execute("ALTER TABLE [" & temp & "tblDomains] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                    If (FieldExists(cn, temp & "tblServers") = True) Then
                        cn.execute("ALTER TABLE [" & temp & "tblServers] ALTER COLUMN [Domain Name] nvarchar(255)")
                        cn.execute("ALTER TABLE [" & temp & "tblServers] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    ' The connection is closed and cleared before Exit Sub, so Finally hands
                    ' CloseDBConnectionEx a Nothing reference rather than the connection just
                    ' closed.
                    cn.Close()
                    cn = Nothing
                    Exit Sub
                End If

                ' Each table below is created only when FieldExists reports the prefixed name
                ' missing. If a call fails part-way, a later call creates only the tables that are
                ' still absent.
                If FieldExists(cn, temp & "tbltCustomList") = False Then
                    cn.execute("Create table [" & temp & "tbltCustomList] " & _
                                         "(TaskName nvarchar(255), ReportID nvarchar(50), [NodeText] nvarchar (255), [NodeTag] nvarchar(50))", , 128)
                End If
                ' HostOption is the only Integer column in this table; every other column is
                ' nvarchar.
                If (FieldExists(cn, temp & "tblHostsListForObjectEnum") = False) Then
                    cn.execute("Create Table [" & temp & "tblHostsListForObjectEnum] " & _
                    "    ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Integer,[ProfileName] nvarchar(255))", , 128)
                End If
                If FieldExists(cn, temp & "tblSharedFoldersList") = False Then
                    cn.execute("Create Table [" & temp & "tblSharedFoldersList] " & _
                                      "([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                                      " [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , 128)
                End If
                If (FieldExists(cn, temp & "tblAccountsList") = False) Then
                    cn.execute("Create Table [" & temp & "tblAccountsList] " & _
                    "       ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                    " [Account Name] nvarchar(255))", , 128)
                End If

                ' The Manager tables reuse the column layout of the shared-folder and account
                ' tables above, under their own prefixed names.
                If FieldExists(cn, temp & "tblManagerSharedFoldersList") = False Then
                    cn.execute("Create Table [" & temp & "tblManagerSharedFoldersList] " & _
                                     "([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                                     " [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit,[DomainName] nvarchar(255))", , 128)
                End If
                If (FieldExists(cn, temp & "tblManagerAccountsList") = False) Then
                    cn.execute("Create Table [" & temp & "tblManagerAccountsList] " & _
                    "       ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                    " [Account Name] nvarchar(255))", , 128)
                End If

                If (FieldExists(cn, temp & "tblManagerPermissions") = False) Then
                    cn.execute("Create Table [" & temp & "tblManagerPermissions] " & _
                    "       ([TaskName] nvarchar(255), " & _
                    " [Permissions] nvarchar(255))", , 128)
                End If

                If (FieldExists(cn, temp & "tblManagerAceTypes") = False) Then
                    cn.execute("Create Table [" & temp & "tblManagerAceTypes] " & _
                    "       ([TaskName] nvarchar(255), " & _
                    " [Name] nvarchar(25))", , 128)
                End If
                If FieldExists(cn, temp & "tblManagerApplyontoOption") = False Then
                    cn.execute("Create Table [" & temp & "tblManagerApplyontoOption] " & _
                    "       ([TaskName] nvarchar(255), " & _
                    " [Name] nvarchar(255), [Mode] nvarchar(3))", , 128)
                End If

                ' An existing table only gains the ExportPermissions column if it lacks it. A new
                ' table is created with that column included, so the column is present on both
                ' paths.
                If FieldExists(cn, temp & "tblManagerSelectedApplyRules") = True Then
                    If SQLFieldExists(stPassword, "[" & temp & "tblManagerSelectedApplyRules]", "[ExportPermissions]") = False Then
                        cn.execute("alter table [" & temp & "tblManagerSelectedApplyRules] Add [ExportPermissions] nvarchar(3)", , 128)
                    End If
                Else
                    cn.execute("Create Table [" & temp & "tblManagerSelectedApplyRules] " & _
                                          "   ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), " & _
                                          "[ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), " & _
                                          "[RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), " & _
                                          "[ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), " & _
                                          "[CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , 128)
                End If
                If FieldExists(cn, temp & "tblRevokeManageroptions") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManageroptions] " & _
                    "([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , 128)
                End If

                If FieldExists(cn, temp & "tblRevokeManagerOrphanedSIDs") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerOrphanedSIDs] " & _
                   "([TaskName] nvarchar(255), [SID] nvarchar(255))", , 128)
                End If
                ' This table matches the other shared-folder tables except for one additional
                ' Include Files bit column.
                If FieldExists(cn, temp & "tblRevokeManagerSharedFoldersList") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerSharedFoldersList] " & _
                                     "([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                                     " [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] Bit, " & _
                                     " [Include Files] Bit, [DomainName] nvarchar(255))", , 128)
                End If
                If FieldExists(cn, temp & "tblRevokeManagerAccountsList") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerAccountsList] " & _
                    "       ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255), " & _
                    " [Account Name] nvarchar(255))", , 128)
                End If

                If FieldExists(cn, temp & "tblRevokeManagerPermissions") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerPermissions] " & _
                    "       ([TaskName] nvarchar(255), " & _
                    " [Permissions] nvarchar(255))", , 128)
                End If
                If FieldExists(cn, temp & "tblRevokeManagerAceTypes") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerAceTypes] " & _
                    "   ([TaskName] nvarchar(255), [Name] nvarchar(25))", , 128)
                End If
                If FieldExists(cn, temp & "tblRevokeManagerFolderSearch") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerFolderSearch] " & _
                    "  ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , 128)
                End If
                ' Subfolderlevel is the only Integer column here; the Apply... and RevokeSuffix
                ' flags are three-character text columns.
                If FieldExists(cn, temp & "tblRevokeManagerFolderLevels") = False Then
                    cn.execute("Create Table [" & temp & "tblRevokeManagerFolderLevels] " & _
                                         "([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , 128)
                End If
                If (FieldExists(cn, temp & "tblFolderPermReportLevelOptions") = False) Then
                    cn.execute("Create Table [" & temp & "tblFolderPermReportLevelOptions] " & _
                    "([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3)," & _
                    "[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , 128)
                End If
                ' The TaskType column is added only when tblScheduleMain already exists. This
                ' method never creates that table itself.
                If FieldExists(cn, temp & "tblScheduleMain") = True Then
                    If (SQLFieldExists(stPassword, "[" & temp & "tblScheduleMain]", "[TaskType]") = False) Then
                        cn.execute("alter table [" & temp & "tblScheduleMain] Add [TaskType] nvarchar(50)", , 128)
                    End If
                End If
                ' Same pattern as above: the Option column is added only to an existing
                ' tblSchedules.
                If FieldExists(cn, temp & "tblSchedules") = True Then
                    If (SQLFieldExists(stPassword, "[" & temp & "tblSchedules]", "[Option]") = False) Then
                        cn.execute("alter table [" & temp & "tblSchedules] Add [Option] nvarchar(50)", , 128)
                    End If
                End If

                ' Reset before the four checks below. Any one of them that creates its table sets
                ' the flag.
                bIsCreated = False
                If FieldExists(cn, temp & "tblDomainSummaryHostsList") = False Then
                    bIsCreated = True
                    cn.execute("Create table [" & temp & "tblDomainSummaryHostsList] " & _
                                  "([TaskName] nvarchar(255), [Report Name] nvarchar(80), " & _
                                  "[Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , 128)
                End If

                If FieldExists(cn, temp & "tblDomainScanOption") = False Then
                    bIsCreated = True
                    cn.execute("Create table [" & temp & "tblDomainScanOption] " & _
                                  "([TaskName] nvarchar(255), [Report Name] nvarchar(80), " & _
                                  "[Domain Name] nvarchar(255), [Scan Option] Integer)", , 128)
                End If

                ' In the To Address, From Address, Mail Body and Display Name columns,
                ' nvarchar(max) removes the length limit that applies to the other text columns in
                ' this table.
                If FieldExists(cn, temp & "tblScheduledReports") = False Then
                    bIsCreated = True
                    cn.execute("Create Table [" & temp & "tblScheduledReports] " & _
                                          " ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), " & _
                                         "[Export Path] nvarchar(255), [Export Format] nvarchar(25), [Print] nvarchar(1), " & _
                                         "[Printer] nvarchar(255), [File Name] nvarchar(255), [Report Title] nvarchar(255),[Email] nvarchar(6)," & _
                                         "[Email Format] nvarchar(6),[To Address] nvarchar(max),[From Address] nvarchar(max)," & _
                                         "[Mail Subject] nvarchar(255),[Mail Body] nvarchar(max),[SMTP Server] nvarchar(50)," & _
                                         "[Is Zip] nvarchar(6),[Display Name] nvarchar(max))", , 128)
                End If
                If FieldExists(cn, temp & "tblManagerScheduledReports") = False Then
                    bIsCreated = True
                    cn.execute("Create Table [" & temp & "tblManagerScheduledReports] " & _
                                          " ([TaskName] nvarchar(255), [Report Name] nvarchar(55), [Export] nvarchar(1), " & _
                                         "[Export Path] nvarchar(255), [Export Format] nvarchar(25), [File Name] nvarchar(255), [Report Title] nvarchar(255))", , 128)
                End If
                ' The copies read from the older tables before AddDateTimeColumns is called with the
                ' prefix. Keep that order when adding steps.
                If bIsCreated = True Then

                    ' All four copy steps run whenever any of the four tables was created. For
                    ' example, if only tblScheduledReports was missing, the domain scan settings
                    ' and host list are still copied into their existing tables. Each copy reads
                    ' from an older table name (tblDomScanOption, tblDomSummaryHostsList,
                    ' tblScheduleMast) and writes to the newer one.
                    MoveDomainScanSettingsToNewTable(stPassword, "[" & temp & "tblDomScanOption]", "[" & temp & "tblDomainScanOption]", temp)
                    MoveDomainScanHostsListToNewTableSQL(stPassword, "[" & temp & "tblDomSummaryHostsList]", "[" & temp & "tblDomainSummaryHostsList]", temp)
                    ' The same source table, tblScheduleMast, is copied twice: once into
                    ' tblScheduledReports and once into tblManagerScheduledReports.
                    MoveScheduledReportsToNewTableSQL(stPassword, "[" & temp & "tblScheduleMast]", "[" & temp & "tblScheduledReports]", temp)
                    MoveScheduledReportsToNewTableSQL(stPassword, "[" & temp & "tblScheduleMast]", "[" & temp & "tblManagerScheduledReports]", temp)
                    AddDateTimeColumns(stPassword, temp)
                    ' Rewrites two stored criteria strings from the "ex:" wording to the "e.g."
                    ' wording. Rows that already hold the new text, or any other text, do not
                    ' match the where clause and are left as they are.
                    cn.execute("Update [" & temp & "tblcriteria1] set criteria1 = " & _
                    mGlob.Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & mGlob.Quotes("OS type (ex: Windows 2000 Server)"), , 128)
                    cn.execute("update [" & temp & "tblcriteria1] set criteria1 = " & _
                    mGlob.Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & mGlob.Quotes("Server type (ex: Domain Controller, Member Server)"), , 128)

                Else
                    ' None of the four tables was new in this call, so the existing domain summary
                    ' and scan option tables have their name columns widened in place instead.
                    If (FieldExists(cn, temp & "tblDomainSummaryHostsList") = True) Then
                        cn.execute("ALTER TABLE [" & temp & "tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] nvarchar(255)")
                        cn.execute("ALTER TABLE [" & temp & "tblDomainSummaryHostsList] ALTER COLUMN [Host Name] nvarchar(255)")
                    End If
                    If (FieldExists(cn, temp & "tblDomainScanOption") = True) Then
                        cn.execute("ALTER TABLE [" & temp & "tblDomainScanOption] ALTER COLUMN [Domain Name] nvarchar(255)")
                    End If
                End If

                ' tblTipSetting has no TaskName column; it holds one ShowTips text value per row.
                If FieldExists(cn, temp & "tblTipSetting") = False Then
                    cn.execute("Create Table [" & temp & "tblTipSetting] " & _
                                          "      ([ShowTips] nvarchar(1))", , 128)
                End If
                If (FieldExists(cn, temp & "tblCustomPropertySettings") = False) Then
                    cn.execute("Create Table [" & temp & "tblCustomPropertySettings] " & _
                                          "([Property Name] nvarchar(50), [Property Value] nvarchar(50))", , 128)
                End If
                ' The criteria tables are created here when absent, after the criteria text update
                ' earlier in this method.
                If FieldExists(cn, temp & "tblCriteria1") = False Then
                    cn.execute("Create table [" & temp & "tblCriteria1] " & _
        "(TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , 128)
                End If
                If FieldExists(cn, temp & "tblCriteria2") = False Then
                    cn.execute("Create table [" & temp & "tblCriteria2] " & _
        "(TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , 128)
                End If
                If (FieldExists(cn, temp & "tblReportHostInputSettings") = False) Then
                    cn.execute("Create table [" & temp & "tblReportHostInputSettings] " & _
                               "([Domain Name] nvarchar(255), [TaskName] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] Integer, [Profile Name] nvarchar(150), [Profile Type] Integer)", , 128)
                End If
                ' This check looks only at the column, with no FieldExists test on tblSchedules
                ' first. The ALTER adds Host Input Option as an Integer when the column is
                ' missing.
                If (SQLFieldExists(stPassword, "[" & temp & "tblSchedules]", "[Host Input Option]") = False) Then
                    cn.execute("ALTER TABLE [" & temp & "tblSchedules] ADD [Host Input Option] Integer", , 128)
                End If

                ' Host Name in the filter and custom view tables is widened to nvarchar(255), but
                ' only on tables that already exist.
                If (FieldExists(cn, temp & "tblFilter") = True) Then
                    cn.execute("ALTER TABLE [" & temp & "tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
                End If
                If (FieldExists(cn, temp & "tblCustomView") = True) Then
                    cn.execute("ALTER TABLE [" & temp & "tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
                End If
            End If
        Catch exp As Exception
            ' VB fills Err from the caught exception, so the log receives its number and
            ' description. The first failing statement ends the upgrade, and the steps after it
            ' wait for a later call. Nothing is rethrown, so the caller is not told that the
            ' upgrade failed.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckNewTablesSQL")
        Finally
            ' Runs after Return, Exit Sub, normal completion and the Catch block alike. On the
            ' DomainList and ServerList path, cn is already Nothing by the time this runs.
            mGlob.CloseDBConnectionEx(cn)
            cn = Nothing
        End Try
    End Sub

#End Region

End Class
