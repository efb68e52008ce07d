' Brings an existing Jet database file up to the table layout the analyser expects. It opens one
' late-bound ADODB connection and issues CREATE TABLE or ALTER TABLE statements only where a table
' or column turns out to be missing. The caller's type string picks one of three branches:
' power-search files, domain or server list files, and every other type, which receives most of
' the schema. Existence checks go through F_TableExists and CheckFieldExists with the file path,
' while every change goes through the shared connection. In the last branch, creating any of four
' schedule-related tables also triggers row migration from older tables and a rewrite of criteria
' text. Option Strict Off is what allows the Object-typed connection's Open, Execute and Close to
' be resolved at run time.
Option Strict Off
Option Explicit On

Imports Pelvera.NTFSManager.Analyser.CommonUtils
Imports System.IO
Imports NTFSManagerAnalyser.ADODB.DataTypeEnum
Imports System.Net.Mail
Imports Pelvera.NTFSManager.Analyser.FileOperations
Imports Pelvera.Common.Win32.ManagedWin32Api
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.NTFSSecurityManagementSuite.Common.Collector
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.NTFSSecurityManagementSuite.Common.Database
Imports Pelvera.NTFSSecurityManagementSuite.Common.Report
Partial Public Class DataHandler		
#Region "Functions"
	
#Region "	Incorporate 1.1 "
	''' <summary>
	''' sType is matched against exact literals: "Manager Power Search", then "DomainList" or
	''' "ServerList", and any other value falls into the last branch. That branch does the full
	''' schema upgrade. sFile is used both to build the connection string and as the argument to
	''' every existence check; neither parameter is reassigned despite being ByRef.
	''' </summary>
	Private Sub CreateOrUpdateTable(ByRef sFile As String, ByRef sType As String)
		' Set True only when one of the schedule-related tables is created in the last branch; it
		' decides between running the migrations and only widening columns.
		Dim bIsScheduleMain As Boolean
		' Declared as Object and filled by CreateObject, so the variable holds an ADODB
		' Connection, not a recordset, and every member call on it is late-bound.
		Dim rs As Object = Nothing
		rs = CreateObject("ADODB.Connection")
		' Opened before the Try, so if the provider or the file path fails here the error goes
		' straight to the caller without reaching the Finally block.
		rs.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFile)
		Try
		If sType = "Manager Power Search" Then
			' Each column is checked separately, so a file that already has [Share Path] but lacks
			' [Full Path] still gets the second column added below.
			If F_TableExists(sFile, "tblFolders-PowerSearch-Property") Then
				If CheckFieldExists(sFile, "[tblFolders-PowerSearch-Property]", "[Share Path]") = False Then
					rs.execute("ALTER TABLE [tblFolders-PowerSearch-Property] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
				End If
			End If
			If F_TableExists(sFile, "tblFolders-PowerSearch-Property") Then
				If CheckFieldExists(sFile, "[tblFolders-PowerSearch-Property]", "[Full Path]") = False Then
					' Memo, unlike the Text(255) used for [Share Path], lets the full path exceed
					' 255 characters.
					rs.execute("ALTER TABLE [tblFolders-PowerSearch-Property] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
				End If
			End If
			' The security table gets its own memo path column under a different name,
			' [FullFolderPath].
			If F_TableExists(sFile, "tblFolders-PowerSearch-Security") Then
				If CheckFieldExists(sFile, "[tblFolders-PowerSearch-Security]", "[FullFolderPath]") = False Then
					rs.execute("ALTER TABLE [tblFolders-PowerSearch-Security] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
				End If
			End If
			
			'Added in 7.0.0.92 
			If F_TableExists(sFile, "tblFolderLevelsBR") = False Then
				' Holds per-task folder level choices as four YesNo flags, an Integer level count
				' and a three-character suffix; it is created only when absent and never altered
				' afterwards.
				rs.execute("Create Table [tblFolderLevelsBR] ([TaskName] Text(255), [Folder Path] Text(255), ReportID Text(50), [Include Upto] YesNo, [Include OnlyOn] YesNo, [Include After] YesNo, [Include LeafNodes] YesNo, [Sub-Folder Levels] Integer, [Suffix Value] Text(3))", , adExecuteNoRecords)
			End If
			
			' Setting the variable to Nothing after Close tells the Finally block that the
			' connection is already closed, so it is not closed a second time.
			rs.Close()
			rs = Nothing
			
		ElseIf sType = "DomainList" Or sType = "ServerList" Then
			' Both list types get the same changes; the Or evaluates both comparisons, but they
			' have no side effects.
			If F_TableExists(sFile, "tblServers") = True Then
				If CheckFieldExists(sFile, "tblServers", "[Server Type]") = False Then
					rs.execute("alter table tblServers Add [Server Type] Text(15)", , adExecuteNoRecords)
				End If
			End If
			
			' ALTER COLUMN runs whenever the table exists, without checking the current width, so
			' every call reissues it and leaves the column at Text(255).
			If F_TableExists(sFile, "tblDomains") = True Then
				rs.execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] Text(255)")
			End If
			
			' Both name columns of tblServers are widened to 255 characters in the same way, one
			' statement each.
			If F_TableExists(sFile, "tblServers") = True Then
				rs.execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] Text(255)")
				rs.execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] Text(255)")
			End If
			'End of	Incorporate 1.1
			rs.Close()
			rs = Nothing
		Else
			' Every sType other than the three matched above lands here, so this branch builds the
			' general schema.
			If F_TableExists(sFile, "tblRevokeoptions") = True Then
				If CheckFieldExists(sFile, "tblRevokeoptions", "[ReplacePermissions]") = False Then
					rs.execute("alter table tblRevokeoptions Add [ReplacePermissions] Text(3)", , adExecuteNoRecords)
				End If
			End If
			
			' Create-or-add pattern: a new table is created with [Old Permissions] already in it,
			' while an older table gets the column added, so both kinds of file end with the same
			' four columns.
			If F_TableExists(sFile, "tblReplaceSelectedEntries") = False Then
				rs.execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)
			Else
				If CheckFieldExists(sFile, "tblReplaceSelectedEntries", "[Old Permissions]") = False Then
					rs.execute("alter table tblReplaceSelectedEntries Add [Old Permissions] Text(255)", , adExecuteNoRecords)
				End If
			End If
			
			If F_TableExists(sFile, "tblReplaceAceTypes") = False Then
				rs.execute("Create Table [tblReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblReplaceApplyontoOption") = False Then
				rs.execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
			End If
			
			'ADDED IN VERSION 7.0.0.91
			If F_TableExists(sFile, "tbltCustomList") = False Then
				rs.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblHostsListForObjectEnum") = False Then
				' [HostOption] is a generic Number column, not Text like the other fields of this
				' table.
				rs.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblSharedFoldersList") = False Then
				rs.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblAccountsList") = False Then
				rs.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblFolderPermReportLevelOptions") = False Then
				rs.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)
			End If
			
			'Added in 7.0.0.92 
			If F_TableExists(sFile, "tblScheduleMain") = True Then
				' The column is added only when tblScheduleMain already exists; this method never
				' creates that table, so a file without it is left unchanged here.
				If CheckFieldExists(sFile, "tblScheduleMain", "[TaskType]") = False Then
					rs.execute("alter table tblScheduleMain Add [TaskType] Text(50)", , adExecuteNoRecords)
				End If
			End If
			
			If F_TableExists(sFile, "tblSchedules") = True Then
				If CheckFieldExists(sFile, "tblSchedules", "[Option]") = False Then
					rs.execute("alter table tblSchedules Add [Option] Text(50)", , adExecuteNoRecords)
				End If
			End If
			'End of	7.0.0.92
			bIsScheduleMain = False
			' Example: if tblDomainScanOption already exists but tblDomainSummaryHostsList does
			' not, the flag becomes True here and stays True, so the migration block below still
			' runs for that file.
			If F_TableExists(sFile, "tblDomainSummaryHostsList") = False Then
				bIsScheduleMain = True
				rs.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblDomainScanOption") = False Then
				bIsScheduleMain = True
				rs.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblScheduledReports") = False Then
				bIsScheduleMain = True
				rs.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblManagerSharedFoldersList") = False Then
				rs.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblManagerAccountsList") = False Then
				rs.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
			End If

            If F_TableExists(sFile, "tblManagerPermissions") = False Then
                rs.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)
            End If
			If F_TableExists(sFile, "tblManagerAceTypes") = False Then
				rs.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblManagerApplyontoOption") = False Then
				rs.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
			End If
			
			' Same create-or-add pattern: an existing table gains [ExportPermissions], and a
			' missing table is created with the column as its sixth field.
			If F_TableExists(sFile, "tblManagerSelectedApplyRules") = True Then
				If CheckFieldExists(sFile, "tblManagerSelectedApplyRules", "[ExportPermissions]") = False Then
					rs.execute("alter table tblManagerSelectedApplyRules Add [ExportPermissions] Text(3)", , adExecuteNoRecords)
				End If
			Else
				rs.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)
			End If
			
			' A newly created table already includes [ReplacePermissions]; an existing one has it
			' added in the Else part, so both kinds of file end with the same columns.
			If F_TableExists(sFile, "tblRevokeManageroptions") = False Then
				rs.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)
			Else
				If CheckFieldExists(sFile, "tblRevokeManageroptions", "[ReplacePermissions]") = False Then
					rs.execute("alter table tblRevokeManageroptions Add [ReplacePermissions] Text(3)", , adExecuteNoRecords)
				End If
			End If
			
			If F_TableExists(sFile, "tblManagerReplaceAceTypes") = False Then
				rs.execute("Create Table [tblManagerReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblManagerReplaceApplyontoOption") = False Then
				rs.execute("Create Table [tblManagerReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblManagerReplaceSelectedEntries") = False Then
				rs.execute("Create Table [tblManagerReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)
			Else
				If CheckFieldExists(sFile, "tblManagerReplaceSelectedEntries", "[Old Permissions]") = False Then
					rs.execute("alter table tblManagerReplaceSelectedEntries Add [Old Permissions] Text(255)", , adExecuteNoRecords)
				End If
			End If
			
			If F_TableExists(sFile, "tblRevokeManagerOrphanedSIDs") = False Then
				rs.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblRevokeManagerSharedFoldersList") = False Then
				rs.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblRevokeManagerAccountsList") = False Then
				rs.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
			End If

            If F_TableExists(sFile, "tblRevokeManagerPermissions") = False Then
                rs.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)
            End If
			If F_TableExists(sFile, "tblRevokeManagerAceTypes") = False Then
				rs.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblRevokeManagerFolderSearch") = False Then
				rs.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblRevokeManagerFolderLevels") = False Then
				rs.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)
			End If
			
			' This is the fourth table whose creation sets the flag, next to
			' tblDomainSummaryHostsList, tblDomainScanOption and tblScheduledReports.
			If F_TableExists(sFile, "tblManagerScheduledReports") = False Then
				bIsScheduleMain = True
				rs.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , adExecuteNoRecords)
			End If
			
			' These tables have just been created above, so the migration calls can rely on the
			' destination tables being there. Each call names the older table as the first
			' argument and the newer one as the second. tblScheduleMast is passed to both
			' UpgradeOldScheduleEntries and UpgradeSchedule.
			If bIsScheduleMain = True Then
				' The four helper calls run in this fixed order, each receiving the same file
				' path; the two schedule upgrades read the same older table into two different
				' report tables.
				MoveDomainScanSettingsToNewTable(sFile, "tblDomScanOption", "tblDomainScanOption")
				MoveHostScanSettingsToNewTable(sFile, "tblDomSummaryHostsList", "tblDomainSummaryHostsList")
				UpgradeOldScheduleEntries(sFile, "tblScheduleMast", "tblScheduledReports")
				UpgradeSchedule(sFile, "tblScheduleMast", "tblManagerScheduledReports")
				
				
				' A new instance of the NTFSAuditorManager DataHandler is created only to run
				' UpgradeCriteriaTable on the same file; it is not kept afterwards.
				Call New NTFSAuditorManager.DataHandler().UpgradeCriteriaTable(sFile)
				' These two updates rewrite stored criteria labels from the "ex:" wording to the
				' "e.g." wording. The WHERE clause matches only the old text, so rows already in
				' the new wording are left untouched and running them again changes nothing.
				rs.execute("Update tblcriteria1 set criteria1 = " & Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
				rs.execute("update tblcriteria1 set criteria1 = " & Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)
			Else
				' When no schedule-related table was created, the migration is skipped and only
				' the name columns of the existing tables are widened to 255 characters.
				If F_TableExists(sFile, "tblDomainSummaryHostsList") = True Then
					rs.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] Text(255)")
					rs.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] Text(255)")
				End If
				
				If F_TableExists(sFile, "tblDomainScanOption") = True Then
					rs.execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] Text(255)")
				End If
			End If
			
			' From here on, each table is created only when missing, no matter which schedule
			' tables were created above.
			If F_TableExists(sFile, "tblRegKeyHistory") = False Then
				rs.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblTipSetting") = False Then
				rs.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblCustomPropertySettings") = False Then
				rs.execute("Create Table [tblCustomPropertySettings] ([Property Name] Text(50), [Property Value] Text(50))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblUsefulKeys") = False Then
				rs.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , adExecuteNoRecords)
			End If
            
			' Both criteria tables share the TaskName and ReportID key columns and differ only in
			' their third column.
			If F_TableExists(sFile, "tblCriteria1") = False Then
				rs.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)
			End If
			If F_TableExists(sFile, "tblCriteria2") = False Then
				rs.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)
			End If
			
			If F_TableExists(sFile, "tblReportHostInputSettings") = False Then
				rs.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
			End If
			
			' AndAlso skips the column check when tblSchedules is absent, so CheckFieldExists is
			' never asked about a table that does not exist.
			If F_TableExists(sFile, "tblSchedules") = True AndAlso CheckFieldExists(sFile, "tblSchedules", "[Host Input Option]") = False Then
				rs.execute("ALTER TABLE tblSchedules ADD [Host Input Option] Number", , adExecuteNoRecords)
			End If
			
			' As with the other widening steps, this ALTER COLUMN is issued on every call whenever
			' the table exists.
			If F_TableExists(sFile, "tblFilter") = True Then
				rs.execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] Text(255)")
			End If
			
			If F_TableExists(sFile, "tblCustomView") = True Then
				rs.execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] Text(255)")
			End If
			' Closing and clearing the connection here keeps the Finally block from acting on it
			' again.
			rs.Close()
			rs = Nothing
		End If
		Finally
			' Each branch clears rs after closing it, so this block only closes a connection that
			' is still open because a statement inside the Try raised an error.
			If rs IsNot Nothing Then
				rs.Close()
				rs = Nothing
			End If
		End Try
	End Sub

#End Region  'End of	Incorporate 1.1 

#End Region
	
End Class
