' Brings an Access (Jet) database file up to the table layout the analyser expects, creating each
' missing table and adding columns that older copies of some tables lack. One private routine
' opens a late-bound ADO connection on the file, then walks a fixed list of tables in source
' order. Before any DDL it asks F_TableExists and CheckFieldExists what is already there; both
' helpers are given the file path, not the open connection. Every statement is guarded by such a
' check, so running the routine again on an up-to-date file issues no statements. The connection
' is closed in a Finally block whether or not a statement fails.
Partial Public Class DataHandler

    ''' <summary>
    ''' Path is the full file name of an existing .mdb; the Jet provider opens it but does not
    ''' create it, so a missing file raises on Open. Tables are handled one at a time with no
    ''' transaction around them. A failing statement stops the walk there, leaving tables earlier in
    ''' the list created and later ones untouched, and the error reaches the caller after the
    ''' connection closes.
    ''' </summary>
    Private Sub CreateNTFSManagerAnalyser(ByVal Path As String)
        ' Declared as Object, so every call on the connection is late bound: misspelt members or
        ' wrong argument counts surface only at run time, the mixed Execute/execute casing
        ' resolves to the same method, and Option Strict cannot be On for this file.
        Dim DB As Object
        ' CreateObject resolves the ADO connection through its COM ProgID, so ADO must be
        ' registered on the machine; no interop reference is needed at compile time.
        DB = CreateObject("ADODB.Connection")
        ' The Jet 4.0 OLE DB provider is 32-bit only, so the process must run as 32-bit for this
        ' Open to succeed. Path is appended to the connection string exactly as given, with no
        ' quoting.
        DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path)
        ' Open sits outside this Try, so a failed Open skips the Finally below. Once Open has
        ' succeeded, every exit from the table walk, normal or by exception, passes through
        ' DB.Close.
        Try
        ' Pattern repeated for each table: look it up by name and create it only when absent. The
        ' trailing 128 is ADO's adExecuteNoRecords, telling the provider the DDL returns no rows
        ' so no recordset is built; the empty middle argument skips the records-affected output.
        If (F_TableExists(Path, "tblManagerCAPReports") = False) Then
            ' A Memo column is not held to the 255-character ceiling of a Jet Text column, so [CAP
            ' Name] can be longer than the path stored beside it. None of the CREATE statements in
            ' this routine declares a key or index, so the schema itself does not prevent
            ' duplicate rows.
            DB.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , 128)
        End If
        If (F_TableExists(Path, "tblCopyHostsListForObjectEnum") = False) Then
            ' Same column layout as tblReplaceHostsListForObjectEnum further down. Number in Jet
            ' DDL creates a Double field, so [HostOption] is stored as floating point, not as an
            ' integer.
            DB.execute("Create Table [tblCopyHostsListForObjectEnum] ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCopyReportHostInputSettings") = False) Then
            ' Same layout as tblReplaceReportHostInputSettings further down; [Report Name] is
            ' capped at 55 characters here, while the hosts-list table above caps it at 50.
            DB.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
        End If
        If (F_TableExists(Path, "tblCopySourceFoldersList") = False) Then
            ' The source and target folder tables (this and the next) share one layout. YesNo
            ' creates a Jet Boolean field, so [Include subFolders] stores true/false here, whereas
            ' the CAP folder lists further down keep the same flag as three-character text.
            DB.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCopyTargetFoldersList") = False) Then
            DB.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCopySearchReports") = False) Then
            ' Columns such as [Type], [User], [LocalGroup] and [GlobalGroup] are short text, not
            ' YesNo, so values read back from this table are strings of at most five characters.
            DB.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
        End If
        If (F_TableExists(Path, "tblCopySelectedApplyRules") = False) Then
            ' On a new file this CREATE already includes [IncludeDescendants], so the second block
            ' for this table further down finds the column and issues nothing. Columns are
            ' declared as nvarchar(3) rather than Text(3).
            DB.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [IncludeDescendants] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3),[AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
        End If
        If (F_TableExists(Path, "tblCopyShareIndex") = False) Then
            ' tblCopyShareIndex and tblCopyAccountIndex are created with identical column lists,
            ' including a [ShareIndex] column in both.
            DB.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCopyAccountIndex") = False) Then
            DB.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCopySelectedAccounts") = False) Then
            ' The selected and checked account tables hold the same permission-entry columns. The
            ' checked variant adds [Index] and [ReportID] and caps [Access Type] at 20 characters
            ' instead of 50, so values copied from the selected table must fit the shorter limit.
            DB.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , 128)
        End If
        If (F_TableExists(Path, "tblCopyCheckedAccounts") = False) Then
            DB.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeFolderSearch") = False) Then
            ' Start and end strings are stored side by side on one row per entry, each capped at
            ' 255 characters.
            DB.execute("Create Table [tblRevokeFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeFolderLevels") = False) Then
            DB.execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
        End If
        ' Upgrade branch: an existing table from an older layout gets the missing column appended
        ' with ALTER TABLE, and its existing rows hold Null in that column. A new table is created
        ' with the column already in place. The field name is passed to CheckFieldExists in
        ' brackets, as in each such call here.
        If (F_TableExists(Path, "tblReplaceoptions") = True) Then
            If (CheckFieldExists(Path, "tblReplaceoptions", "[ReplaceNewAccount]") = False) Then
                DB.execute("alter table tblReplaceoptions Add [ReplaceNewAccount] Text(3)", , 128)
            End If
        Else
            ' The CREATE list and the ALTER branch must name the same column with the same type;
            ' otherwise a new file and an upgraded file end up with different layouts.
            DB.execute("Create Table [tblReplaceoptions] ([TaskName] Text(255),[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSharedFoldersList") = False) Then
            ' Created here with [Include Files] already present. The second block for this table
            ' further down therefore only adds that column to files where the table predates it.
            DB.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceAccountsList") = False) Then
            ' tblReplaceAccountsList and tblReplaceUserAccountsList are created with identical
            ' column lists.
            DB.execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceUserAccountsList") = False) Then
            DB.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceReportHostInputSettings") = False) Then
            DB.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceHostsListForObjectEnum") = False) Then
            DB.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSelectedAceTypes") = False) Then
            ' [Name] is limited to 25 characters in each AceTypes table (this one,
            ' tblManagerAceTypes, tblRevokeManagerAceTypes and tblReplaceAceTypes), against 255 in
            ' the matching ApplyontoOption and Permissions tables.
            DB.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSelectedApplyontoOption") = False) Then
            DB.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSelectedPermissions") = False) Then
            DB.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSearchReports") = False) Then
            DB.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceAccountEnumerationInfo") = False) Then
            ' Two parallel groups of domain, server and option columns share each row; both option
            ' columns are Number, so they are stored as Double like [HostOption] above.
            DB.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
        End If
        ' Only [ReplaceSuffix] is added to an old copy of this table; the other level columns must
        ' already be present.
        If (F_TableExists(Path, "tblReplaceLevels") = True) Then
            If (CheckFieldExists(Path, "tblReplaceLevels", "[ReplaceSuffix]") = False) Then
                DB.execute("alter table tblReplaceLevels Add [ReplaceSuffix] Text(3)", , 128)
            End If
        Else
            DB.execute("Create Table [tblReplaceLevels] ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer, [ReplaceSuffix] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceSearchStringlist") = False) Then
            DB.execute("Create Table [tblReplaceSearchStringlist]   ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , 128)
        End If
        ' Second block for tblReplaceSharedFoldersList. After the earlier block the table exists,
        ' so in practice this reduces to adding [Include Files] where an old file lacks it.
        If (F_TableExists(Path, "tblReplaceSharedFoldersList") = True) Then
            If (CheckFieldExists(Path, "tblReplaceSharedFoldersList", "[Include Files]") = False) Then
                DB.execute("alter table tblReplaceSharedFoldersList Add [Include Files] YesNo", , 128)
            End If
        Else
            DB.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblApplyCAPSearchReports") = False) Then
            DB.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblCentralPolicyDetails") = False) Then
            DB.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblApplyCAPSharedFoldersList") = False) Then
            ' Unlike the revoke and replace folder lists, the CAP folder lists store the include
            ' flags as nvarchar(3) text rather than YesNo, and they have no [Folder Level] column.
            DB.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeCAPSearchReports") = False) Then
            DB.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeCentralPolicyDetails") = False) Then
            DB.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeCAPSharedFoldersList") = False) Then
            DB.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeCAPOptions") = False) Then
            DB.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , 128)
        End If
        ' Only [IncludeDescendants] is added on upgrade; any other column in the CREATE list that
        ' an old copy of the table lacks is not added by this routine. Adding a column to a CREATE
        ' statement needs a matching ALTER branch like this for existing files to receive it.
        If (F_TableExists(Path, "tblGrantSelectedApplyRules") = True) Then
            If (CheckFieldExists(Path, "tblGrantSelectedApplyRules", "[IncludeDescendants]") = False) Then
                DB.execute("alter table tblGrantSelectedApplyRules Add [IncludeDescendants] Text(3)", , 128)
            End If
        Else
            DB.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
        End If
        ' tblCopySelectedApplyRules was already handled near the top, so here the table always
        ' exists and only [IncludeDescendants] is checked. The ALTER adds it as Text(3), while
        ' both CREATE statements for this table declare it nvarchar(3).
        If (F_TableExists(Path, "tblCopySelectedApplyRules") = True) Then
            If (CheckFieldExists(Path, "tblCopySelectedApplyRules", "[IncludeDescendants]") = False) Then
                DB.execute("alter table tblCopySelectedApplyRules Add [IncludeDescendants] Text(3)", , 128)
            End If
        Else
            DB.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3),[IncludeDescendants] nvarchar(3),[AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeSharedFoldersList") = True) Then
            If (CheckFieldExists(Path, "tblRevokeSharedFoldersList", "[Include Files]") = False) Then
                DB.execute("alter table tblRevokeSharedFoldersList Add [Include Files] YesNo", , 128)
            End If
        Else
            DB.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
        End If
        ' Only [CustomFields] is checked when this table already exists; the rest of the long
        ' CREATE list below is applied only to new files.
        If (F_TableExists(Path, "tblFolderPermReportLevelOptions") = True) Then
            If (CheckFieldExists(Path, "tblFolderPermReportLevelOptions", "[CustomFields]") = False) Then
                DB.execute("alter table tblFolderPermReportLevelOptions Add [CustomFields] memo", , 128)
            End If

        Else
            ' Mail body, addresses and the detail and filter columns are Memo, so they can exceed
            ' 255 characters. [ValdSMTPServer] is capped at 50, and [CanValidate] and
            ' [SkipCollection] at 6.
            DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo,[AccountDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(15), [FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerSharedFoldersList") = False) Then
            DB.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerAccountsList") = False) Then
            DB.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerPermissions") = False) Then
            DB.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerAceTypes") = False) Then
            DB.execute("Create Table [tblManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerApplyontoOption") = False) Then
            DB.execute("Create Table [tblManagerApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerSelectedApplyRules") = True) Then
            ' An existing copy gains [ExportPermissions]; new copies get it in the CREATE
            ' statement below, between [IncludeDescendants] and [AllowInheritance].
            If (CheckFieldExists(Path, "tblManagerSelectedApplyRules", "[ExportPermissions]") = False) Then
                DB.execute("alter table tblManagerSelectedApplyRules Add [ExportPermissions] Text(3)", , 128)
            End If
        Else
            DB.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManageroptions") = False) Then
            ' Same columns as tblRevokeoptions further down, minus [ReplacePermissions]. This
            ' table has no upgrade branch, so an existing copy is left exactly as found.
            DB.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerOrphanedSIDs") = False) Then
            ' Each row holds one SID string, up to 255 characters, alongside its task name.
            DB.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerSharedFoldersList") = False) Then
            ' Unlike tblManagerSharedFoldersList, this revoke list already carries [Include Files]
            ' as a YesNo column in its CREATE statement.
            DB.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerAccountsList") = False) Then
            DB.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerPermissions") = False) Then
            DB.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerAceTypes") = False) Then
            DB.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerFolderSearch") = False) Then
            DB.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
        End If
        If (F_TableExists(Path, "tblRevokeManagerFolderLevels") = False) Then
            ' Same layout as tblRevokeFolderLevels above. The level options are three-character
            ' text, and only [Subfolderlevel] is numeric (Integer).
            DB.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblManagerScheduledReports") = False) Then
            ' [Export] is Text(1), so it holds a single character per row, while the path, file
            ' name and title columns allow 255.
            DB.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , 128)
        End If
        ' Existing copies gain [ReplacePermissions]; the other nine columns are expected to be
        ' present already.
        If (F_TableExists(Path, "tblRevokeoptions") = True) Then
            If (CheckFieldExists(Path, "tblRevokeoptions", "[ReplacePermissions]") = False) Then
                DB.execute("alter table tblRevokeoptions Add [ReplacePermissions] Text(3)", , 128)
            End If
        Else
            DB.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceAceTypes") = False) Then
            DB.execute("Create Table [tblReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
        End If
        If (F_TableExists(Path, "tblReplaceApplyontoOption") = False) Then
            DB.execute("Create Table [tblReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
        End If
        ' Here the check is inverted: create on False and upgrade in the Else branch. The outcome
        ' is the same as in the other upgrade blocks.
        If (F_TableExists(Path, "tblReplaceSelectedEntries") = False) Then
            DB.execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , 128)
        Else
            If (CheckFieldExists(Path, "tblReplaceSelectedEntries", "[Old Permissions]") = False) Then
                DB.execute("alter table tblReplaceSelectedEntries Add [Old Permissions] Text(255)", , 128)
            End If
        End If
        Finally
            ' Runs after the last table block, or after the first failing statement; in the
            ' failing case the exception continues to the caller once the connection is closed.
            DB.Close()
        End Try
    End Sub

End Class
