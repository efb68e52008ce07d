' Brings an Access (Jet) database file up to the schema that the named calling module expects. It
' creates missing tables, adds missing columns, and widens text columns to Memo or Text(255).
' CheckNewTables picks one branch by module name, opens a late-bound ADO connection on the file,
' and runs that branch's list of DDL statements from top to bottom. TableExists and FieldExists
' decide each step from the file path, and OTable only executes statements. Add and create steps
' are guarded, so a later call finds their work done and skips them, while ALTER COLUMN steps are
' sent on every call that passes their guards. In the general branch, creating certain new tables
' triggers a copy from older tables through the Migrate helpers and UpgradeCriteriaTable, and any
' failure is logged and ends the run after the connection is closed.
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class DataHandler


#Region "CheckNewTables"
    ''' <summary>
    ''' Runs the schema upgrade for one module on the Access file at strDataBasePath. Both arguments
    ''' are passed ByRef but are only read, so the caller's variables are left as they were. Nothing
    ''' is returned: success shows only as a changed schema, and failure only as a log entry. A
    ''' caller therefore cannot tell from the call itself whether every step ran. When the back end
    ''' is not MSAccess, the method does nothing at all and writes no log.
    ''' </summary>
    Private Sub CheckNewTables(ByRef strDataBasePath As String, ByRef strModuleName As String)
        ' Holds the ADODB.Connection as a late-bound Object, so Open, execute and Close are
        ' resolved at run time, and a misspelled member fails only when that line runs. It starts
        ' as Nothing so the Catch can tell whether a connection object was ever created before it
        ' tries to close one.
        Dim OTable As Object = Nothing
        ' Used only in the general branch. It records whether one of the newer host-input or
        ' scheduled-report tables had to be created. At the end of that branch it chooses between
        ' copying data from the older tables and simply widening columns of tables that already
        ' existed.
        Dim blnHostInputSettings As Boolean
        ' Everything, including creating and opening the connection, sits in one Try. The first
        ' statement that fails skips all later steps of the branch. Because add and create steps
        ' are guarded, calling the method again repeats only the work still missing, plus the
        ' ALTER COLUMN steps.
        Try
            ' Only the Access back end is upgraded here. For any other value of
            ' ADConnectionManager.BackEndDatabase, the whole If is skipped, no connection is
            ' created, and the method returns without logging anything.
            If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
                ' This module name leaves before the connection is created, so there is nothing to
                ' close on this path and no schema step runs for it.
                If strModuleName = "Manager Power Search" Then Exit Sub


                ' CreateObject builds the ADO connection through COM by its ProgID, so the ADO
                ' library must be registered on the machine. If it is not, the call throws and the
                ' Catch logs it while OTable is still Nothing, so no Close is attempted.
                OTable = CreateObject("ADODB.Connection")
                ' Opens the file with the Jet 4.0 OLE DB provider, with the path appended to the
                ' connection string unquoted. A missing or locked file makes Open throw. The Catch
                ' then attempts Close on a connection that never opened, which is why that Close
                ' sits in its own Try.
                OTable.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDataBasePath)

                ' Permission Manager only widens existing path columns to Memo; it creates no
                ' table and adds no column. On a file that lacks all of these tables, the branch
                ' opens the connection, closes it again and changes nothing.
                If strModuleName = "Permission Manager" Then

                    ' Each step uses the same two guards. TableExists skips tables this file does
                    ' not have, and FieldExists skips tables where the column is absent, so ALTER
                    ' COLUMN is sent only for a column that was found. Both helpers are handed the
                    ' file path rather than the open connection.
                    If TableExists(strDataBasePath, "tblGrantSharedFoldersList") = True Then
                        ' FieldExists receives both names already wrapped in square brackets, the
                        ' same form the SQL uses. Brackets are needed in the SQL because names
                        ' such as Folder Path contain a space and Folder/File Path contains a
                        ' slash.
                        If FieldExists(strDataBasePath, "[tblGrantSharedFoldersList]", "[Folder Path]") = True Then
                            ' A Jet Text column is capped at its declared length of at most 255
                            ' characters, while Memo holds long text. For example, a 300-character
                            ' folder path does not fit Text(255) but fits Memo. adExecuteNoRecords
                            ' tells ADO that no rows come back, so no Recordset is built. This
                            ' step is sent on every call once the column exists.
                            OTable.execute("ALTER TABLE [tblGrantSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' Report tables use the column name Folder/File Path instead of Folder Path.
                    ' FieldExists must be given that exact bracketed name, or the step is skipped
                    ' without any error.
                    If TableExists(strDataBasePath, "tblManagerReports") = True Then
                        If FieldExists(strDataBasePath, "[tblManagerReports]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerReports] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    '-----------------------------
                    If TableExists(strDataBasePath, "tblRevokeSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    '-----------------------------
                    If TableExists(strDataBasePath, "tblCopySourceFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblCopySourceFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCopySourceFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' The grant, revoke, copy-source, copy-target, replace and CAP list blocks
                    ' around here all follow the same guarded pattern on [Folder Path]. To cover a
                    ' new list table, copy one block and change the table name in TableExists,
                    ' FieldExists and the SQL, all three of them.
                    If TableExists(strDataBasePath, "tblCopyTargetFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblCopyTargetFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCopyTargetFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    '-----------------------------
                    If TableExists(strDataBasePath, "tblReplaceSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblReplaceSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblReplaceSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    '-----------------------------
                    If TableExists(strDataBasePath, "tblApplyCAPSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblApplyCAPSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblApplyCAPSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblRevokeCAPSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeCAPSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeCAPSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    '------
                    If TableExists(strDataBasePath, "tblManagerCAPReports") = True Then
                        ' tblManagerCAPReports is widened on the same Folder/File Path column as
                        ' tblManagerReports above, with the same two guards.
                        If FieldExists(strDataBasePath, "[tblManagerCAPReports]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerCAPReports] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The two manager shared-folder lists are also widened in the
                    ' TempScheduleInfo, Reports and Power Search branches. Whichever module runs
                    ' first on a file converts them, and later calls send the same ALTER again.
                    If TableExists(strDataBasePath, "tblManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblRevokeManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' Every branch closes the connection itself before Exit Sub, because nothing
                    ' after the If chain closes it on the normal path. A new branch must end the
                    ' same way.
                    OTable.Close() : OTable = Nothing
                    Exit Sub
                ElseIf strModuleName = "TempScheduleInfo" Then
                    ' TempScheduleInfo widens the shared-folder, manager, revoke-manager and
                    ' specific-levels path columns, then adds one options column. Like Permission
                    ' Manager, it only changes tables that already exist and creates none.
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblRevokeManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' tblFolderPermSpecificLevels is created by the general branch with [Folder
                    ' Path] already Memo. This step brings tables that existed before that
                    ' creation to the same type.
                    If TableExists(strDataBasePath, "tblFolderPermSpecificLevels") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermSpecificLevels]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolderPermSpecificLevels] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    '-----------------------------------
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        ' Here the guard is inverted: the ALTER runs only when FieldExists reports
                        ' the column missing, which makes the ADD safe to repeat. On a second call
                        ' the column is found and nothing is sent. An ADD of an existing column
                        ' would make Jet raise an error, and the Catch would end the method.
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[IsGridGrouping]") = False Then
                            ' Text(3) limits each stored IsGridGrouping value to three characters.
                            ' The general branch adds the same column with the same type, so
                            ' either module leaves the options table with matching columns.
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN  [IsGridGrouping] Text(3)", , adExecuteNoRecords)
                        End If
                    End If

                    OTable.Close() : OTable = Nothing
                    Exit Sub
                ElseIf strModuleName = "Vulnerabilities" Then
                    ' The levels table is the one place in this branch where the path column may
                    ' be missing altogether. When absent, it is added directly as Memo; otherwise
                    ' the existing column is converted to Memo. Either way the table ends the step
                    ' with a Memo [Folder Path].
                    If TableExists(strDataBasePath, "tblVulnerabilitiesFolderLevels") = True Then
                        If FieldExists(strDataBasePath, "[tblVulnerabilitiesFolderLevels]", "[Folder Path]") = False Then
                            OTable.execute("ALTER TABLE [tblVulnerabilitiesFolderLevels] ADD COLUMN  [Folder Path] memo", , adExecuteNoRecords)
                        Else
                            OTable.execute("ALTER TABLE [tblVulnerabilitiesFolderLevels] ALTER COLUMN  [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    '
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        ' The shared-folders list is widened here as in TempScheduleInfo, Reports
                        ' and Power Search. The same ALTER therefore reaches a file from whichever
                        ' of these modules runs.
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)

                        End If
                    End If

                    ' Vulnerability tables come in pairs. The -Folder table keeps its path in
                    ' [Folder Path], and its -FolderSecurity partner keeps it in [SecFolderPath].
                    ' Each pair below widens both, and a new pair must name the right column for
                    ' each half, or FieldExists skips that half.
                    If TableExists(strDataBasePath, "tblExplicit-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblExplicit-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblExplicit-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblExplicit-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblExplicit-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblExplicit-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The broken inheritance, orphaned, disabled account, destructive access, deny
                    ' access, effective permissions, indirect inherited and hidden group pairs
                    ' below repeat the same two steps, one for each half of the pair.
                    If TableExists(strDataBasePath, "tblBrokenInheritance-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblBrokenInheritance-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblBrokenInheritance-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblBrokenInheritance-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblBrokenInheritance-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblBrokenInheritance-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblOrphaned-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblOrphaned-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblOrphaned-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblOrphaned-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblOrphaned-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblOrphaned-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblDisabledAccount-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblDisabledAccount-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblDisabledAccount-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblDisabledAccount-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblDisabledAccount-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblDisabledAccount-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblDestructiveAccess-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblDestructiveAccess-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblDestructiveAccess-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblDestructiveAccess-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblDestructiveAccess-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblDestructiveAccess-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblDenyAccess-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblDenyAccess-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblDenyAccess-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblDenyAccess-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblDenyAccess-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblDenyAccess-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblEffectivePermissions-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblEffectivePermissions-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblEffectivePermissions-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblEffectivePermissions-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblEffectivePermissions-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblEffectivePermissions-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblIndirectInherited-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblIndirectInherited-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblIndirectInherited-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblIndirectInherited-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblIndirectInherited-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblIndirectInherited-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblHiddenGroup-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblHiddenGroup-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblHiddenGroup-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblHiddenGroup-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblHiddenGroup-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblHiddenGroup-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblVulnerabilitiesFolderLevels") = True Then
                        If FieldExists(strDataBasePath, "[tblVulnerabilitiesFolderLevels]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblVulnerabilitiesFolderLevels] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The parent-folder pair follows the same naming, with [Folder Path] on the
                    ' property table and [SecFolderPath] on its Security table.
                    If TableExists(strDataBasePath, "tblParentFolder-FoldersFiles") = True Then
                        If FieldExists(strDataBasePath, "[tblParentFolder-FoldersFiles]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblParentFolder-FoldersFiles] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblParentFolder-FoldersFilesSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblParentFolder-FoldersFilesSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblParentFolder-FoldersFilesSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If


                    OTable.Close() : OTable = Nothing
                    Exit Sub
                ElseIf strModuleName = "Comparison" Then
                    ' Comparison widens its levels table and two pairs of tables. It creates
                    ' nothing, so a file without these tables passes through the branch unchanged.
                    If TableExists(strDataBasePath, "tblCompareFolderLevels") = True Then
                        If FieldExists(strDataBasePath, "[tblCompareFolderLevels]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCompareFolderLevels] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblCompare-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblCompare-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCompare-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' Unlike the Vulnerabilities pairs, the -FolderSecurity tables in this branch
                    ' are checked and widened on [Folder Path], not [SecFolderPath].
                    If TableExists(strDataBasePath, "tblCompare-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblCompare-FolderSecurity]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCompare-FolderSecurity] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The export-file pair is handled exactly like the compare pair above: one
                    ' property table and one security table, both on [Folder Path].
                    If TableExists(strDataBasePath, "tblCompareExportFile-Folder") = True Then
                        If FieldExists(strDataBasePath, "[tblCompareExportFile-Folder]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCompareExportFile-Folder] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblCompareExportFile-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblCompareExportFile-FolderSecurity]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblCompareExportFile-FolderSecurity] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    OTable.Close() : OTable = Nothing
                    Exit Sub
                ElseIf strModuleName = "Reports" Then
                    ' Reports does several kinds of work in order. It adds member columns to group
                    ' tables, creates the SOX tables when they are missing, adds Share Path and
                    ' Full Path columns, extends the report options table, and widens path columns
                    ' to Memo. Steps run top to bottom, and some later checks rely on earlier
                    ' creates having already placed their columns.
                    If TableExists(strDataBasePath, "tblUserGroups-FolderSecurity") = True Then
                        ' Members, Member Type and Sub-Group Members are added one at a time, each
                        ' with its own check. A table that already has some of them gains only the
                        ' missing ones; for example, a table with just Members gets two ADD
                        ' statements.
                        If FieldExists(strDataBasePath, "[tblUserGroups-FolderSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ADD COLUMN  [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblUserGroups-FolderSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblUserGroups-FolderSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' Security is widened without a FieldExists check, so this step expects an
                    ' existing tblUserGroups-FolderSecurity to have that column. If Jet rejects
                    ' the ALTER, the exception skips the rest of the Reports branch and the Catch
                    ' closes the connection.
                    If TableExists(strDataBasePath, "tblUserGroups-FolderSecurity") = True Then
                        OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ALTER COLUMN [Security] memo", , adExecuteNoRecords)
                    End If

                    ' The folder-level group security table gets the same three member columns,
                    ' followed by the same unchecked widening of Security.
                    If TableExists(strDataBasePath, "tblFolders-UserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups-FolderSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups-FolderSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups-FolderSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-UserGroups-FolderSecurity") = True Then
                        OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ALTER COLUMN [Security] memo", , adExecuteNoRecords)
                    End If

                    ' When the SOX security table exists, it gains the three member columns like
                    ' the tables above. When it does not exist, the Else creates it whole instead.
                    If TableExists(strDataBasePath, "tblFolders-SOXUserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups-FolderSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups-FolderSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups-FolderSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups-FolderSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups-FolderSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups-FolderSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    Else
                        ' The new table is made with all 16 columns, already including Members,
                        ' Member Type, Sub-Group Members and FullFolderPath, with Security as
                        ' Memo. On a fresh file, the later FieldExists checks for those columns
                        ' find them and send nothing.
                        OTable.execute("Create Table [tblFolders-SOXUserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , adExecuteNoRecords)
                    End If

                    ' This follows the create-or-extend step above. Whenever the create succeeded,
                    ' the table is found here, so this ALTER on Security reaches Jet on both
                    ' paths.
                    If TableExists(strDataBasePath, "tblFolders-SOXUserGroups-FolderSecurity") = True Then
                        OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups-FolderSecurity] ALTER COLUMN [Security] memo", , adExecuteNoRecords)
                    End If

                    ' Same create-or-extend shape for the SOX user-groups table. An existing table
                    ' gains Full Path, and a missing one is created with 7 columns that include
                    ' both Full Path and Share Path.
                    If TableExists(strDataBasePath, "tblFolders-SOXUserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    Else
                        OTable.execute("Create Table [tblFolders-SOXUserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , adExecuteNoRecords)

                    End If

                    ' Adds FullFolderPath only to a SOX security table that lacks it. For a table
                    ' created earlier in this call, the check finds the column and skips the step.
                    If TableExists(strDataBasePath, "tblFolders-SOXUserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups-FolderSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups-FolderSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The SOX permissions table is created when missing and is never altered by
                    ' this method. Its six columns include ManagedBy(Dn), whose parentheses are
                    ' one more reason every name in the statement is bracketed.
                    If TableExists(strDataBasePath, "tblFolders-SOXPermissions") = False Then
                        OTable.execute("Create table [tblFolders-SOXPermissions] ([Folder Path] Text(255), [Folder Name] Text(255), [Group Name] Text(255), [ManagedBy(Dn)] Memo, [E-mail] Text(255), [FolderManager] Text(255))", , adExecuteNoRecords)

                    End If


                    ' For a table created just above, this check finds Share Path already present.
                    ' Only a table that lacked the column gains it, as Text(255).
                    If TableExists(strDataBasePath, "tblFolders-SOXUserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-SOXUserGroups]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-SOXUserGroups] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If

                    ' File-level group security tables receive the same three member columns as
                    ' the folder ones, each checked separately, followed by an unchecked widening
                    ' of Security.
                    If TableExists(strDataBasePath, "tblUserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-FileSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblUserGroups-FileSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblUserGroups-FileSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' As with the folder tables, Security is widened whenever the table exists, so
                    ' an existing table is expected to carry that column.
                    If TableExists(strDataBasePath, "tblUserGroups-FileSecurity") = True Then
                        OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ALTER COLUMN [Security] memo", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblFiles-UserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups-FileSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups-FileSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups-FileSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups-FileSecurity") = True Then
                        OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ALTER COLUMN [Security] memo", , adExecuteNoRecords)
                    End If

                    ' The effective-permissions security tables for folders and files also receive
                    ' the three member columns. They get no Security widening in this branch.
                    If TableExists(strDataBasePath, "tblFolders-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblFiles-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblFolders-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Members] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Member Type]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Member Type] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[Sub-Group Members]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [Sub-Group Members] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ''''''''''''''new tables registered '''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If TableExists(strDataBasePath, "tblUserGroups-Folders") = True Then
                        ' Share Path is added as Text(255) to each listed report table that lacks
                        ' it. These columns are plain text, not Memo, so values stored there are
                        ' limited to 255 characters.
                        If FieldExists(strDataBasePath, "[tblUserGroups-Folders]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Folders] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-Files") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-Files]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Files] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Users-FolderPermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-FolderPermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-FolderPermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-EffectivePermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-EffectivePermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Users-EffectivePermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-Users-EffectivePermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Specific-EffectivePermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Specific-EffectivePermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Specific-EffectivePermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-Specific-EffectivePermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If

                    ' Include Member and Include Files are added as Text(3) when missing, each
                    ' under its own check, so a table that has one gains only the other.
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Member]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Member] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Files]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Files] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    If TableExists(strDataBasePath, "tblUserGroups-Folders") = True Then
                        ' From here on, Full Path is added to property tables and FullFolderPath
                        ' to security tables, both as Memo. The property/security split decides
                        ' which name a table gets, and a new table in this list should follow the
                        ' same split.
                        If FieldExists(strDataBasePath, "[tblUserGroups-Folders]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Folders] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblUserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-FolderSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblFolders-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-UserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups-FolderSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-Files") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-Files]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Files] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-FileSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups-FileSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-SOXPermissions") = False Then
                        OTable.execute("Create table [tblFolders-SOXPermissions] ([Folder Path] Text(255),[Folder Name] Text(255), [Group Name] Text(255), [ManagedBy(Dn)] Memo, [E-mail] Text(255), [FolderManager] Text(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Users-FolderPermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-FolderPermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-FolderPermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-User-FolderPermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-FolderPermissionsSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-FolderPermissionsSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Specific-EffectivePermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Specific-EffectivePermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Specific-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Specific-EffectivePermissionsSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Specific-EffectivePermissionsSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Specific-EffectivePermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-Specific-EffectivePermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Specific-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Specific-EffectivePermissionsSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-Specific-EffectivePermissionsSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-EffectivePermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-EffectivePermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Users-EffectivePermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-Users-EffectivePermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The DAC folder permissions table gains Share Path as Text(255) and Full Path
                    ' as Memo, in two separate guarded steps. Later in the branch, both its Folder
                    ' Path and Full Path are widened to Memo.
                    If TableExists(strDataBasePath, "tblFolders-Users-DACFolderPermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-DACFolderPermissions]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-DACFolderPermissions] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If


                    If TableExists(strDataBasePath, "tblFolders-Users-DACFolderPermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-DACFolderPermissions]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-DACFolderPermissions] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' tblShareSecurity gains a Memo Full Path when it has none. No other column of
                    ' that table is changed here.
                    If TableExists(strDataBasePath, "tblShareSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblShareSecurity]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblShareSecurity] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    '----------------------
                    If TableExists(strDataBasePath, "tblFolderLevelsBR") = False Then
                        ' tblFolderLevelsBR is created with nine columns. YesNo fields are Jet
                        ' booleans, Sub-Folder Levels is a 16-bit Jet Integer holding up to 32767,
                        ' and Folder Path stays Text(255). The Power Search branch creates it with
                        ' the same definition.
                        OTable.execute("Create Table [tblFolderLevelsBR] ([TaskName] Text(255), [Folder Path] Text(255), [ReportID] Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Member]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Member] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Files]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Files] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    'Unknown Permissions
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        ' Each of these three columns is added as Text(15) under its own
                        ' FieldExists check, so a table with Unknown already present gains only
                        ' Disabled and Expired.
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Unknown]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Unknown] Text(15)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Disabled]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Disabled] Text(15)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Expired]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Expired] Text(15)", , adExecuteNoRecords)
                        End If
                    End If
                    '------------
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        ' IsEnumerateShare is added as Text(6). The general branch creates
                        ' tblSharedFoldersList with this column already present, so only tables
                        ' made without it need this step.
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[IsEnumerateShare]") = False Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ADD COLUMN [IsEnumerateShare] Text(6)", , adExecuteNoRecords)
                        End If
                    End If
                    ' From here to the end of the branch, existing path columns are widened to
                    ' Memo. Property tables use Folder Path, folder security tables use
                    ' SecFolderPath, and file tables use Folder/File Path and SecFolder/FilePath.
                    If TableExists(strDataBasePath, "tblUserGroups-Folders") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-Folders]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Folders] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-UserGroups-FolderSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-UserGroups-FolderSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-UserGroups-FolderSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)

                        End If
                    End If

                    ' The applied-policy table is widened on [Folder Path] only when both the
                    ' table and the column are found.
                    If TableExists(strDataBasePath, "tblFolders-AppliedPolicy") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-AppliedPolicy]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-AppliedPolicy] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)

                        End If
                    End If

                    ''''''''
                    If TableExists(strDataBasePath, "tblFolders-Users-DACFolderPermissions") = True Then
                        ' Folder Path and Full Path are checked one after the other under a single
                        ' TableExists. Full Path may already be Memo from the step above, and the
                        ' ALTER leaves it Memo.
                        If FieldExists(strDataBasePath, "[tblFolders-Users-DACFolderPermissions]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-DACFolderPermissions] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolders-Users-DACFolderPermissions]", "[Full Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-DACFolderPermissions] ALTER COLUMN [Full Path] memo", , adExecuteNoRecords)

                        End If

                    End If
                    If TableExists(strDataBasePath, "tblFolders-User-DACFolderPermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-DACFolderPermissionsSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-User-DACFolderPermissionsSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If

                    End If
                    '''
                    If TableExists(strDataBasePath, "tblFolders-Users-FolderPermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-FolderPermissions]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-FolderPermissions] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-User-FolderPermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-FolderPermissionsSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-User-FolderPermissionsSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ''''

                    If TableExists(strDataBasePath, "tblFolders-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Specific-EffectivePermissions]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Specific-EffectivePermissions] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Specific-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Specific-EffectivePermissionsSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Specific-EffectivePermissionsSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' File tables carry Folder/File Path, and their security partners carry
                    ' SecFolder/FilePath. The names passed to FieldExists must match these
                    ' exactly, slash included.
                    If TableExists(strDataBasePath, "tblFiles-Specific-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Specific-EffectivePermissions]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-Specific-EffectivePermissions] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Specific-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Specific-EffectivePermissionsSecurity]", "[SecFolder/FilePath]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-Specific-EffectivePermissionsSecurity] ALTER COLUMN [SecFolder/FilePath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-Users-EffectivePermissions]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-Users-EffectivePermissions] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-User-EffectivePermissionsSecurity]", "[SecFolderPath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-User-EffectivePermissionsSecurity] ALTER COLUMN [SecFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-Users-EffectivePermissions") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-Users-EffectivePermissions]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-Users-EffectivePermissions] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-User-EffectivePermissionsSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-User-EffectivePermissionsSecurity]", "[SecFolder/FilePath]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-User-EffectivePermissionsSecurity] ALTER COLUMN [SecFolder/FilePath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-Files") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-Files]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblUserGroups-Files] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblUserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblUserGroups-FileSecurity]", "[SecFolder/FilePath]") = True Then
                            OTable.execute("ALTER TABLE [tblUserGroups-FileSecurity] ALTER COLUMN [SecFolder/FilePath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFiles-UserGroups-FileSecurity") = True Then
                        If FieldExists(strDataBasePath, "[tblFiles-UserGroups-FileSecurity]", "[SecFolder/FilePath]") = True Then
                            OTable.execute("ALTER TABLE [tblFiles-UserGroups-FileSecurity] ALTER COLUMN [SecFolder/FilePath] memo", , adExecuteNoRecords)
                        End If
                    End If


                    '--------------------------
                    If TableExists(strDataBasePath, "tblManagerSharedFoldersList") = True Then
                        ' The manager and revoke-manager lists are widened here too, so a Reports
                        ' run converts them even if Permission Manager never ran on the file.
                        If FieldExists(strDataBasePath, "[tblManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblRevokeManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    '--------------------------

                    OTable.Close() : OTable = Nothing

                    Exit Sub
                ElseIf strModuleName = "Power Search" Then
                    ' Power Search adds option columns, creates its audit tables when missing, and
                    ' extends search tables with report type, share and full path columns. It then
                    ' widens path columns to Memo and creates tblFolderLevelsBR if needed.
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Exact]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Exact] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Not Exact]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Not Exact] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[CustomFields]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [CustomFields] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' ShowExactAccount is added as Text(3) when the exact accounts list exists and
                    ' lacks it. A file without that list is not given one.
                    If TableExists(strDataBasePath, "tblExactAccountsList") = True Then
                        If FieldExists(strDataBasePath, "[tblExactAccountsList]", "[ShowExactAccount]") = False Then
                            OTable.execute("ALTER TABLE [tblExactAccountsList] ADD COLUMN [ShowExactAccount] Text(3)", , adExecuteNoRecords)
                        End If
                    End If

                    ' Name is Text(25), so each stored audit type name is limited to 25
                    ' characters. The table is created only when missing and never extended here.
                    If TableExists(strDataBasePath, "tblSelectedAuditTypes") = False Then
                        OTable.execute("Create Table [tblSelectedAuditTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblAuditSelectedPermissions") = False Then
                        OTable.execute("Create Table [tblAuditSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , adExecuteNoRecords)
                    End If
                    ' The audit property table is created with six columns and Folder/File Path
                    ' already Memo. Share Path and Full Path are not in this definition; they are
                    ' added by the steps further down in the same call.
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Property") = False Then
                        OTable.execute("Create Table [tblFolders-AuditPowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] memo, [Owner] Text(255))", , adExecuteNoRecords)
                    End If
                    ' The audit security table is created with 12 columns, with
                    ' SecFolder/FilePath, Permissions and Additional Permissions as Memo. Its
                    ' FullFolderPath is added later in this branch.
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Security") = False Then
                        OTable.execute("Create Table [tblFolders-AuditPowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10))", , adExecuteNoRecords)
                    End If

                    ' ReportType and IsBasic are checked separately, each as Text(10), so a search
                    ' reports table that has one of them gains only the other.
                    If TableExists(strDataBasePath, "tblSearchReports") = True Then
                        If FieldExists(strDataBasePath, "[tblSearchReports]", "[ReportType]") = False Then
                            OTable.execute("ALTER TABLE [tblSearchReports] ADD COLUMN [ReportType] text(10)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblSearchReports]", "[IsBasic]") = False Then
                            OTable.execute("ALTER TABLE [tblSearchReports] ADD COLUMN [IsBasic] text(10)", , adExecuteNoRecords)
                        End If
                    End If

                    ' The plain Power Search property and security tables are only extended, never
                    ' created, by this method. A file lacking them skips these steps.
                    If TableExists(strDataBasePath, "tblFolders-PowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-PowerSearch-Property]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-PowerSearch-Property] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    ' On a file where the audit property table was just created, this step adds
                    ' Share Path, and a later one adds Full Path. That leaves the table with 8
                    ' columns.
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-AuditPowerSearch-Property]", "[Share Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-AuditPowerSearch-Property] ADD COLUMN [Share Path] Text(255)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-PowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-PowerSearch-Property]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-PowerSearch-Property] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-PowerSearch-Security") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-PowerSearch-Security]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-PowerSearch-Security] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-AuditPowerSearch-Property]", "[Full Path]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-AuditPowerSearch-Property] ADD COLUMN [Full Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Security") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-AuditPowerSearch-Security]", "[FullFolderPath]") = False Then
                            OTable.execute("ALTER TABLE [tblFolders-AuditPowerSearch-Security] ADD COLUMN [FullFolderPath] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' The same IsEnumerateShare step as in the Reports branch, so a file gets the
                    ' column from whichever of the two modules runs first.
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[IsEnumerateShare]") = False Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ADD COLUMN [IsEnumerateShare] Text(6)", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' Folder/File Path and SecFolder/FilePath on the search tables are widened to
                    ' Memo when found. For the audit tables created above, these columns are
                    ' already Memo.
                    If TableExists(strDataBasePath, "tblFolders-PowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-PowerSearch-Property]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-PowerSearch-Property] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-PowerSearch-Security") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-PowerSearch-Security]", "[SecFolder/FilePath]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-PowerSearch-Security] ALTER COLUMN [SecFolder/FilePath] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Property") = True Then
                        If FieldExists(strDataBasePath, "[tblFolders-AuditPowerSearch-Property]", "[Folder/File Path]") = True Then
                            OTable.execute("ALTER TABLE [tblFolders-AuditPowerSearch-Property] ALTER COLUMN [Folder/File Path] memo", , adExecuteNoRecords)
                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolders-AuditPowerSearch-Security") = True Then
                    End If

                    '--------------------------
                    If TableExists(strDataBasePath, "tblManagerSharedFoldersList") = True Then
                        ' The manager lists are widened here as well, matching the Reports and
                        ' TempScheduleInfo branches.
                        If FieldExists(strDataBasePath, "[tblManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    If TableExists(strDataBasePath, "tblRevokeManagerSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblRevokeManagerSharedFoldersList]", "[Folder Path]") = True Then
                            OTable.execute("ALTER TABLE [tblRevokeManagerSharedFoldersList] ALTER COLUMN [Folder Path] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' Uses the same tblFolderLevelsBR definition as the Reports branch, so a file
                    ' upgraded through either module ends with identical columns.
                    If TableExists(strDataBasePath, "tblFolderLevelsBR") = False Then
                        OTable.execute("Create Table [tblFolderLevelsBR] ([TaskName] Text(255), [Folder Path] Text(255), [ReportID] Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , adExecuteNoRecords)
                    End If

                    OTable.Close() : OTable = Nothing
                    Exit Sub
                ElseIf strModuleName = "DomainList" Or strModuleName = "ServerList" Then
                    ' tblServers gains Server Type as Text(15) when it lacks the column.
                    If TableExists(strDataBasePath, "tblServers") = True Then
                        If FieldExists(strDataBasePath, "[tblServers]", "[Server Type]") = False Then
                            OTable.execute("ALTER TABLE [tblServers] ADD COLUMN [Server Type] Text(15)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblServers]", "[Server Type]") = False Then
                            OTable.execute("ALTER TABLE [tblServers] ADD COLUMN [Server Type] Text(15)", , adExecuteNoRecords)
                        End If
                    End If

                    ' Domain Name is widened to Text(255) with no FieldExists check, so the step
                    ' expects an existing tblDomains to have that column. It runs on every call.
                    If TableExists(strDataBasePath, "tblDomains") = True Then
                        OTable.execute("ALTER TABLE [tblDomains] ALTER COLUMN [Domain Name] Text(255)", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblServers") = True Then
                        ' These two columns are widened in separate statements. If the first ALTER
                        ' fails, the second is not attempted, and the Catch closes the connection.
                        OTable.execute("ALTER TABLE [tblServers] ALTER COLUMN [Domain Name] Text(255)", , adExecuteNoRecords)
                        OTable.execute("ALTER TABLE [tblServers] ALTER COLUMN [Host Name] Text(255)", , adExecuteNoRecords)
                    End If

                    OTable.Close() : OTable = Nothing
                    Exit Sub
                Else
                    ' tblRevokeoptions gains ReplacePermissions as Text(3) when missing; the
                    ' revoke-manager options table below gets the same column.
                    If TableExists(strDataBasePath, "tblRevokeoptions") = True Then
                        If FieldExists(strDataBasePath, "tblRevokeoptions", "[ReplacePermissions]") = False Then
                            OTable.execute("alter table tblRevokeoptions Add [ReplacePermissions] Text(3)", , adExecuteNoRecords)
                        End If
                    End If
                    ' Create-or-extend: a missing tblReplaceSelectedEntries is created with Old
                    ' Permissions included. An existing one gains that column only if it lacks it,
                    ' so both paths end with Old Permissions present.
                    If TableExists(strDataBasePath, "tblReplaceSelectedEntries") = False Then
                        OTable.execute("Create Table [tblReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)
                    Else
                        If FieldExists(strDataBasePath, "tblReplaceSelectedEntries", "[Old Permissions]") = False Then
                            OTable.execute("alter table tblReplaceSelectedEntries Add [Old Permissions] Text(255)", , adExecuteNoRecords)
                        End If

                    End If

                    ' Create-only steps compare nothing with an existing table. A table that
                    ' already exists keeps whatever columns it has, even if they differ from the
                    ' definition here.
                    If TableExists(strDataBasePath, "tbltCustomList") = False Then
                        OTable.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblHostsListForObjectEnum") = False Then
                        OTable.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                    End If

                    ' tblSharedFoldersList is created with [Folder Path] as Memo and
                    ' IsEnumerateShare in place. On a file created here, the widening and add
                    ' steps of the other branches find nothing to change.
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = False Then
                        OTable.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255),[IsEnumerateShare] text(6))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblAccountsList") = False Then
                        OTable.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
                    End If

                    ' The manager list is created like the shared-folders list but without
                    ' IsEnumerateShare. The revoke-manager list further down adds an Include Files
                    ' YesNo column instead.
                    If TableExists(strDataBasePath, "tblManagerSharedFoldersList") = False Then
                        OTable.execute("Create Table [tblManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblManagerAccountsList") = False Then
                        OTable.execute("Create Table [tblManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblManagerPermissions") = False Then
                        OTable.execute("Create Table [tblManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblManagerAceTypes") = False Then
                        OTable.execute("Create Table [tblManagerAceTypes]        ([TaskName] Text(255),  [Name] TEXT(25))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblManagerApplyontoOption") = False Then
                        OTable.execute("Create Table [tblManagerApplyontoOption]        ([TaskName] Text(255),  [Name] TEXT(255), [Mode] TEXT(3))", , adExecuteNoRecords)
                    End If

                    ' An existing apply-rules table gains ExportPermissions. A missing one is
                    ' created with ten columns: TaskName as Text(255) plus nine Text(3) options.
                    If TableExists(strDataBasePath, "tblManagerSelectedApplyRules") = True Then

                        If FieldExists(strDataBasePath, "[tblManagerSelectedApplyRules]", "[ExportPermissions]") = False Then
                            OTable.execute("ALTER TABLE [tblManagerSelectedApplyRules] ADD COLUMN [ExportPermissions] Text(3)", , adExecuteNoRecords)
                        End If
                    Else
                        OTable.execute("Create Table [tblManagerSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [ExportPermissions] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , adExecuteNoRecords)

                    End If

                    ' tblRevokeManageroptions is created with 10 columns ending in
                    ' ReplacePermissions. An existing table gains only that last column.
                    If TableExists(strDataBasePath, "tblRevokeManageroptions") = False Then
                        OTable.execute("Create Table [tblRevokeManageroptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3),[RevokeOrphanedAccount] Text(3), [ReplacePermissions] Text(3))", , adExecuteNoRecords)
                    Else
                        If FieldExists(strDataBasePath, "tblRevokeManageroptions", "[ReplacePermissions]") = False Then
                            OTable.execute("alter table tblRevokeManageroptions Add [ReplacePermissions] Text(3)", , adExecuteNoRecords)
                        End If

                    End If
                    If TableExists(strDataBasePath, "tblRevokeManagerOrphanedSIDs") = False Then
                        OTable.execute("Create Table [tblRevokeManagerOrphanedSIDs] ([TaskName] Text(255), [SID] Text(255))", , adExecuteNoRecords)
                    End If

                    ' The revoke-manager list is created with [Folder Path] as Memo and two YesNo
                    ' flags, Include subFolders and Include Files.
                    If TableExists(strDataBasePath, "tblRevokeManagerSharedFoldersList") = False Then
                        OTable.execute("Create Table [tblRevokeManagerSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo,  [Include Files] YesNo, [DomainName] text(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblRevokeManagerAccountsList") = False Then
                        OTable.execute("Create Table [tblRevokeManagerAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblRevokeManagerPermissions") = False Then
                        OTable.execute("Create Table [tblRevokeManagerPermissions]        ([TaskName] Text(255),  [Permissions] TEXT(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblRevokeManagerAceTypes") = False Then
                        OTable.execute("Create Table [tblRevokeManagerAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                        '''''revokefoldersearch'''''''''''
                    End If
                    If TableExists(strDataBasePath, "tblRevokeManagerFolderSearch") = False Then
                        OTable.execute("Create Table [tblRevokeManagerFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , adExecuteNoRecords)
                    End If

                    ' The revoke levels table stores its four mode flags as Text(3) rather than
                    ' YesNo, unlike tblFolderLevelsBR, and its level count as an Integer.
                    If TableExists(strDataBasePath, "tblRevokeManagerFolderLevels") = False Then
                        OTable.execute("Create Table [tblRevokeManagerFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblManagerScheduledReports") = False Then
                        blnHostInputSettings = True
                        OTable.execute("Create Table [tblManagerScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [File Name] Text(255), [Report Title] Text(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblManagerReplaceAceTypes") = False Then
                        OTable.execute("Create Table [tblManagerReplaceAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblManagerReplaceApplyontoOption") = False Then
                        OTable.execute("Create Table [tblManagerReplaceApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , adExecuteNoRecords)
                    End If

                    ' Same create-or-extend as tblReplaceSelectedEntries, applied to the manager
                    ' copy of the table, with identical columns.
                    If TableExists(strDataBasePath, "tblManagerReplaceSelectedEntries") = False Then
                        OTable.execute("Create Table [tblManagerReplaceSelectedEntries]  (TaskName Text(255), [User Name] Text(255), [Share Path] Text(255), [Old Permissions] Text(255))", , adExecuteNoRecords)
                    Else
                        If FieldExists(strDataBasePath, "tblManagerReplaceSelectedEntries", "[Old Permissions]") = False Then
                            OTable.execute("alter table tblManagerReplaceSelectedEntries Add [Old Permissions] Text(255)", , adExecuteNoRecords)
                        End If

                    End If
                    ' CustomFields is added as Memo, the same column and type that the Power
                    ' Search branch adds.
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "tblFolderPermReportLevelOptions", "[CustomFields]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [CustomFields] memo", , adExecuteNoRecords)
                        End If
                    End If
                    ' One statement adds several columns under a check of a single column. When
                    ' CanValidate is missing, CanValidate and SkipCollection are added together as
                    ' Text(6). The CanHighlight, AccountDetails and ValdSMTPServer steps treat
                    ' their groups the same way.
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[CanValidate]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] Add [CanValidate] Text(6),[SkipCollection] Text(6)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[CanHighlight]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] Add [CanHighlight] Text(15),[ErrorDetails] memo,[IncludeErrors] Text(15)", , adExecuteNoRecords)
                        End If

                        ' The checked column is AccountDetails, the second of the two added.
                        ' PermissionDetails is added alongside it in the same statement, both as
                        ' Memo.
                        If FieldExists(strDataBasePath, "tblFolderPermReportLevelOptions", "[AccountDetails]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] Add [PermissionDetails] memo,[AccountDetails] memo", , adExecuteNoRecords)
                        End If
                        ' Include Member, Include Files, Unknown, Disabled and Expired are added
                        ' here with the same types the Reports branch uses. Either module leaves
                        ' the options table with matching columns.
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Member]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Member] Text(3)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Include Files]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Include Files] Text(3)", , adExecuteNoRecords)
                        End If
                        'Unknown Permissions
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Unknown]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Unknown] Text(15)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Disabled]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Disabled] Text(15)", , adExecuteNoRecords)
                        End If
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[Expired]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] ADD COLUMN [Expired] Text(15)", , adExecuteNoRecords)
                        End If
                    End If


                    ' When ValdSMTPServer is missing, five validation mail columns are added
                    ' together: server as Text(50), subject as Text(255), and body, from and to
                    ' addresses as Memo.
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[ValdSMTPServer]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] Add [ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo", , adExecuteNoRecords)
                        End If
                    End If

                    ' tblScheduleMain gains TaskType as Text(50) when the table exists without it.
                    If TableExists(strDataBasePath, "tblScheduleMain") = True Then
                        If FieldExists(strDataBasePath, "[tblScheduleMain]", "[TaskType]") = False Then
                            OTable.execute("ALTER TABLE [tblScheduleMain] Add [TaskType] Text(50)", , adExecuteNoRecords)
                        End If

                    End If

                    If TableExists(strDataBasePath, "tblSchedules") = True Then
                        If FieldExists(strDataBasePath, "[tblSchedules]", "[Option]") = False Then
                            OTable.execute("ALTER TABLE [tblSchedules] Add [Option] Text(50)", , adExecuteNoRecords)
                        End If

                    End If
                    ' The same IsEnumerateShare column as in the Reports and Power Search
                    ' branches, written with Add column.
                    If TableExists(strDataBasePath, "tblSharedFoldersList") = True Then
                        If FieldExists(strDataBasePath, "[tblSharedFoldersList]", "[IsEnumerateShare]") = False Then
                            OTable.execute("ALTER TABLE [tblSharedFoldersList] Add column [IsEnumerateShare] Text(6)", , adExecuteNoRecords)

                        End If
                    End If
                    If TableExists(strDataBasePath, "tblFolderPermReportLevelOptions") = True Then
                        If FieldExists(strDataBasePath, "[tblFolderPermReportLevelOptions]", "[IsGridGrouping]") = False Then
                            OTable.execute("ALTER TABLE [tblFolderPermReportLevelOptions] Add column [IsGridGrouping] Text(3)", , adExecuteNoRecords)
                        End If
                    End If


                    ' The flag is reset here. From this point, only creating
                    ' tblDomainSummaryHostsList, tblDomainScanOption or tblScheduledReports sets
                    ' it again.
                    blnHostInputSettings = False
                    '''''''''''''Last Update work
                    If TableExists(strDataBasePath, "tblDomainSummaryHostsList") = False Then
                        ' Each of the three creates sets the flag before executing. If a create
                        ' throws, the Catch is reached and the migration below does not run in
                        ' this call.
                        blnHostInputSettings = True
                        OTable.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblDomainScanOption") = False Then
                        blnHostInputSettings = True
                        OTable.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , adExecuteNoRecords)
                    End If
                    ' tblScheduledReports is created with 18 columns covering export, print and
                    ' e-mail settings. Export and Print are Text(1), and the address and body
                    ' columns are Memo.
                    If TableExists(strDataBasePath, "tblScheduledReports") = False Then
                        blnHostInputSettings = True
                        OTable.execute("Create Table [tblScheduledReports]  ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , adExecuteNoRecords)
                    End If
                    ' The specific-levels table is created with [Folder Path] already Memo, the
                    ' same type TempScheduleInfo converts existing tables to.
                    If TableExists(strDataBasePath, "tblFolderPermSpecificLevels") = False Then
                        OTable.execute("Create Table [tblFolderPermSpecificLevels] ([TaskName] Text(255),[Folder Path] memo, [ReportID] Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , adExecuteNoRecords)
                    Else
                        If FieldExists(strDataBasePath, "[tblFolderPermSpecificLevels]", "[Folder Path]") = True Then
                        End If
                    End If

                    ' The migration runs only when at least one of the three tables above was
                    ' created in this call, so on a file that already had them it is skipped. The
                    ' new tables are created above before the helpers receive their names.
                    If blnHostInputSettings = True Then
                        ' Each Migrate call receives the file path, a legacy table name and a new
                        ' table name. Both pairs here move between Dom- and Domain- named tables.
                        Me.MigrateDomainScanOption(strDataBasePath, "tblDomScanOption", "tblDomainScanOption")
                        Me.MigrateDomainSummaryHostsList(strDataBasePath, "tblDomSummaryHostsList", "tblDomainSummaryHostsList")
                        ' tblScheduleMast is passed twice, once for each scheduled-report target,
                        ' so the same source feeds both tables.
                        Me.MigrateScheduledReports(strDataBasePath, "tblScheduleMast", "tblScheduledReports")
                        Me.MigrateScheduledReports(strDataBasePath, "tblScheduleMast", "tblManagerScheduledReports")

                        ' UpgradeCriteriaTable runs after the migrations and before the criteria1
                        ' rows are rewritten.
                        Me.UpgradeCriteriaTable(strDataBasePath)

                        ' Replaces two stored criteria1 texts with new wording by exact match,
                        ' with each literal passed through Quotes. A row whose text differs in any
                        ' character is left unchanged, and a rerun finds no matching rows.
                        OTable.execute("Update tblcriteria1 set criteria1 = " & Quotes("OS type (e.g. Windows 2000 Server)") & " where criteria1 = " & Quotes("OS type (ex: Windows 2000 Server)"), , adExecuteNoRecords)
                        OTable.execute("update tblcriteria1 set criteria1 = " & Quotes("Server type (e.g. Domain Controller, Member Server)") & " where criteria1 = " & Quotes("Server type (ex: Domain Controller, Member Server)"), , adExecuteNoRecords)

                    Else
                        ' On files where the tables already existed, only their Domain Name and
                        ' Host Name columns are widened to Text(255). These execute calls pass no
                        ' options.
                        If TableExists(strDataBasePath, "tblDomainSummaryHostsList") = True Then
                            OTable.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Domain Name] Text(255)")
                            OTable.execute("ALTER TABLE [tblDomainSummaryHostsList] ALTER COLUMN [Host Name] Text(255)")
                        End If
                        If TableExists(strDataBasePath, "tblDomainScanOption") = True Then
                            OTable.execute("ALTER TABLE [tblDomainScanOption] ALTER COLUMN [Domain Name] Text(255)")
                        End If
                    End If


                    ' The remaining settings tables are created only when missing.
                    ' tblRegKeyHistory stores Key Name as Memo and its two other columns as Jet
                    ' Number.
                    If TableExists(strDataBasePath, "tblRegKeyHistory") = False Then
                        OTable.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , adExecuteNoRecords)
                    End If

                    ' tblTipSetting holds a single Text(1) column and no task key.
                    If TableExists(strDataBasePath, "tblTipSetting") = False Then
                        OTable.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblCustomPropertySettings") = False Then
                        OTable.execute("Create Table [tblCustomPropertySettings] ([Property Name] Text(50), [Property Value] Text(50))", , adExecuteNoRecords)
                    End If

                    If TableExists(strDataBasePath, "tblUsefulKeys") = False Then
                        OTable.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , adExecuteNoRecords)
                    End If
                    ' tblCriteria1 and tblCriteria2 are each created with TaskName, ReportID and
                    ' one Text(255) criteria column.
                    If TableExists(strDataBasePath, "tblCriteria1") = False Then
                        OTable.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)
                    End If
                    If TableExists(strDataBasePath, "tblCriteria2") = False Then
                        OTable.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)
                    End If

                    ' tblReportHostInputSettings is created with six columns. Host Input Option
                    ' and Profile Type are Jet Number, and Profile Name is Text(150).
                    If TableExists(strDataBasePath, "tblReportHostInputSettings") = False Then
                        OTable.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                    End If

                    ' tblSchedules gains Host Input Option as a Number column when FieldExists
                    ' reports it absent.
                    If FieldExists(strDataBasePath, "tblSchedules", "[Host Input Option]") = False Then
                        OTable.execute("ALTER TABLE tblSchedules ADD [Host Input Option] Number", , adExecuteNoRecords)
                    End If


                    ' Host Name on tblFilter and tblCustomView is widened to Text(255) on every
                    ' call while the tables exist.
                    If TableExists(strDataBasePath, "tblFilter") = True Then
                        OTable.execute("ALTER TABLE [tblFilter] ALTER COLUMN [Host Name] Text(255)")

                    End If
                    If TableExists(strDataBasePath, "tblCustomView") = True Then
                        OTable.execute("ALTER TABLE [tblCustomView] ALTER COLUMN [Host Name] Text(255)")
                    End If

                    ' This is the last step of the general branch. The connection is released here
                    ' on the normal path, and by the Catch below after a failure.
                    OTable.Close() : OTable = Nothing
                End If
            End If

        Catch ex As Exception
            ' In a VB.NET Catch the Err object reflects the caught exception, so Err.Number and
            ' Err.Description describe it. The exception is not rethrown, so callers carry on as
            ' if the upgrade finished.
            WriteToLog(VB.Err.Number(), VB.Err.Description, MODULE_NAME, "CheckNewTables")
            ' OTable is set once CreateObject succeeds, even if Open then failed, so Close may be
            ' called on a connection that never opened.
            If OTable IsNot Nothing Then
                ' Close has its own Try because closing an unopened or broken connection can
                ' throw. An exception raised inside the Catch would otherwise escape the method.
                Try
                    OTable.Close()
                Catch
                End Try
                ' Clearing the reference leaves OTable as it was before the connection was
                ' created, on the failure path too.
                OTable = Nothing
            End If
        End Try
    End Sub

#End Region

End Class
