' Clears the stored results of one report for a set of folders, so those folders can be audited
' again. The routine reads ADConnectionManager.BackEndDatabase to pick the storage back end. It
' then walks the folder array once, turns each non-blank entry into a path-prefix pattern, and
' uses the report ID to choose a fixed set of table deletes. On the Access side each delete goes
' through mGlob.Zap with the database file path. On the SQL Server side every delete shares one
' connection handle, passed to ZapSQLTableWithConnection, and each table name is built from a
' prefix, a task name and a timestamp. Where a report has tblStatus rows, they are deleted after
' its result tables, and any exception ends the routine in a handler that closes whichever
' connection it was using.
#Region " Imports "

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

#End Region

Partial Public Class Reports

#Region " ZapSelectedFolders "

    ''' <summary>
    ''' Removes the stored results of one report type, named by strReportID, for every folder in
    ''' strSelectedFolders. It also removes that report's rows in tblStatus, so the folders can be
    ''' audited again from a clean state. ADConnectionManager.BackEndDatabase decides whether the
    ''' Access file at strFilePath or SQL Server is used; any other value does nothing at all.
    ''' strSelectedFolders must be an array indexed from 0, and an empty array (UBound of -1) runs
    ''' no deletes.
    ''' </summary>
    Private Sub ZapSelectedFolders(ByRef strReportID As String, ByRef strSelectedFolders As Object, ByRef strFilePath As String)

        ' Index into strSelectedFolders. Both the Access loop and the SQL Server loop use it, but
        ' only one of the two loops runs per call, because the back-end checks below are
        ' exclusive.
        Dim i As Short
        ' Holds the current folder entry with a trailing % so that every LIKE filter matches by
        ' path prefix. It is assigned only when an entry is not blank.
        Dim strTemp As String
        ' Late-bound ADO connection used only by the Access branch. It starts as Nothing so the
        ' Catch block can tell whether CreateObject ran before it tries to close anything.
        Dim con As Object = Nothing
        Dim lngCount As Short = 0
        ' Connection handle for the SQL Server branch. It is passed to mGlob.OpenDBConnectionEx,
        ' then to every ZapSQLTableWithConnection call, and last to mGlob.CloseDBConnectionEx, so
        ' all deletes of one call share it.
        Dim id As Object = Nothing
        Dim strFoldersNOTToBeZapped As String = String.Empty

        ' One Try covers both back ends, so a failure on any folder or table stops every remaining
        ' delete for this call. No rollback is done here for deletes already issued, and the
        ' exception is not passed on to the caller.
        Try

            ' The Catch block reads the same property again to decide which kind of connection it
            ' may have to close, so the two checks must stay in step.
            If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then

                ' CreateObject returns a late-bound COM object, so calls on con are resolved at
                ' run time. If ADO cannot be created, the exception goes straight to the Catch
                ' block while con is still Nothing.
                con = CreateObject("ADODB.Connection")
                ' The Jet 4.0 OLE DB provider opens .mdb files and can be loaded only by 32-bit
                ' processes. If Open fails, con exists but its State stays closed, so the Catch
                ' block will not try to close it.
                con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFilePath)

                ' State holds an ADO ObjectStateEnum value. 0 (closed) reads as False and skips
                ' the loop, while an open state reads as True. con is never handed to
                ' mGlob.Zap, which receives only strFilePath, so opening it here only confirms
                ' that the file can be reached.
                If con.State Then

                    ' UBound returns the last index, so a three-folder array runs i = 0, 1, 2. If
                    ' strSelectedFolders is Nothing or not an array, UBound raises an error and
                    ' the Catch block ends the call before any delete.
                    For i = 0 To UBound(strSelectedFolders)

                        ' Trim of Nothing gives an empty string in Visual Basic. Nothing entries,
                        ' empty strings and entries made only of spaces therefore never reach the
                        ' report dispatch below.
                        If Trim(strSelectedFolders(i)) <> "" Then

                            ' The entry is used untrimmed. For C:\Data the pattern is C:\Data%,
                            ' and LIKE then matches C:\Data itself, every path below it such as
                            ' C:\Data\Sub\a.txt, and any other path that starts with the same
                            ' text, such as C:\Data2.
                            strTemp = strSelectedFolders(i) & "%"

                            ' Only the report names listed here do anything in this branch. An
                            ' strReportID that matches none of them leaves every table untouched.
                            If strReportID = "Report222" Then

                                ' The result table is matched on [Folder Path], while the security
                                ' table on the next line is matched on its own [SecFolderPath]
                                ' column with the same pattern. Both columns must hold full paths
                                ' for the prefix match to find the rows.
                                mGlob.Zap("[tblUserGroups-Folders]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblUserGroups-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ' The status delete also requires ReportName = strReportID. Status rows
                                ' that other reports keep for the same folders are left in place.
                                ' Every branch follows the same order: the result table, then its
                                ' security table, then tblStatus.
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report211" Then

                                ' Report211 works on the folder-to-user-groups tables, which
                                ' reverse the table naming of Report222. It uses the same two path
                                ' columns and the same pattern.
                                mGlob.Zap("[tblFolders-UserGroups]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-UserGroups-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report210" Then

                                ' File-level reports match on [Folder/File Path] and
                                ' [SecFolder/FilePath]. Because of the prefix pattern, a selected
                                ' folder also removes the rows of every file stored beneath it.
                                mGlob.Zap("[tblFiles-UserGroups]", strFilePath, "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFiles-UserGroups-FileSecurity]", strFilePath, "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report223" Then

                                ' Report223 clears the user-groups-to-files pair, using the same
                                ' file path columns as Report210.
                                mGlob.Zap("[tblUserGroups-Files]", strFilePath, "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblUserGroups-FileSecurity]", strFilePath, "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report212" Then

                                ' Report212 deletes from the same two tables as Report210. Zapping
                                ' either report therefore removes the other's result rows for
                                ' these folders, while each removes only its own tblStatus rows.
                                mGlob.Zap("[tblFiles-UserGroups]", strFilePath, "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFiles-UserGroups-FileSecurity]", strFilePath, "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report213" Then

                                ' The security table name uses the singular User while the result
                                ' table uses Users. Table names are used exactly as written, so
                                ' both spellings must match the database.
                                mGlob.Zap("[tblFolders-Users-FolderPermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-User-FolderPermissionsSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report214" Then

                                ' Report214 follows the Report213 layout on the
                                ' EffectivePermissions tables, with folder path columns on both.
                                mGlob.Zap("[tblFolders-Users-EffectivePermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-User-EffectivePermissionsSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report224" Then

                                ' Report224 clears the Specific effective permission tables,
                                ' matched on the same folder path columns as Report214.
                                mGlob.Zap("[tblFolders-Specific-EffectivePermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-Specific-EffectivePermissionsSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report215" Then

                                ' Report215 is the file-level counterpart of Report214, so its
                                ' filters use the file path columns rather than [Folder Path].
                                mGlob.Zap("[tblFiles-Users-EffectivePermissions]", strFilePath, "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFiles-User-EffectivePermissionsSecurity]", strFilePath, "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report225" Then

                                ' Report225 is the file-level counterpart of Report224 and is
                                ' likewise matched by [Folder/File Path] and [SecFolder/FilePath].
                                mGlob.Zap("[tblFiles-Specific-EffectivePermissions]", strFilePath, "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFiles-Specific-EffectivePermissionsSecurity]", strFilePath, "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report226" Then

                                ' Report226 and Report216 clear the same DAC permission tables, so
                                ' zapping one also removes the other's result rows for these
                                ' folders. The tblStatus delete is still limited to the current
                                ' report ID.
                                mGlob.Zap("[tblFolders-Users-DACFolderPermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-User-DACFolderPermissionsSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report216" Then

                                ' Same two tables as Report226. Only the ReportName in the status
                                ' filter differs.
                                mGlob.Zap("[tblFolders-Users-DACFolderPermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-User-DACFolderPermissionsSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report218" Then
                                ' Report218 clears only the applied-policy table, and its filter
                                ' does not refer to the selected folder. It also issues no
                                ' tblStatus delete, so its status rows are left in place.
                                mGlob.Zap("tblFolders-AppliedPolicy", strFilePath, "1=2")

                            ElseIf strReportID = "Report219" Then

                                ' Report219 clears three tables before its status rows: two are
                                ' matched on [Folder Path] and the folder-security table on
                                ' [SecFolderPath].
                                mGlob.Zap("[tblFolders-SOXPermissions]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-SOXUserGroups]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblFolders-SOXUserGroups-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report257" Then
                                ' For Report257 only the comparison result table is filtered by
                                ' folder.
                                mGlob.Zap("[tblCompare-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ' The comparison security table is given an empty filter, so this
                                ' delete carries no folder condition and is repeated unchanged for
                                ' every selected folder.
                                mGlob.Zap("[tblCompare-FolderSecurity]", strFilePath, "")
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & "And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report258" Then
                                ' Report258 repeats the Report257 layout on the export-file
                                ' comparison tables, again with an empty filter for the security
                                ' table.
                                mGlob.Zap("[tblCompareExportFile-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblCompareExportFile-FolderSecurity]", strFilePath, "")
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & "And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report231" Then
                                ' Report231 through Report240 each pair a result table with a
                                ' matching security table. The result table is matched on [Folder
                                ' Path] and the security table on [SecFolderPath], followed by the
                                ' report's tblStatus rows.
                                mGlob.Zap("[tblExplicit-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblExplicit-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report232" Then
                                ' Broken-inheritance results follow the same result, security,
                                ' status order as Report231.
                                mGlob.Zap("[tblBrokenInheritance-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblBrokenInheritance-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report233" Then
                                ' Orphaned results are cleared the same way, each table matched on
                                ' its own path column.
                                mGlob.Zap("[tblOrphaned-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblOrphaned-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report234" Then
                                ' Disabled-account results follow the shared three-step layout of
                                ' this group.
                                mGlob.Zap("[tblDisabledAccount-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblDisabledAccount-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report235" Then
                                ' Destructive-access results follow the shared three-step layout
                                ' of this group.
                                mGlob.Zap("[tblDestructiveAccess-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblDestructiveAccess-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report236" Then
                                ' Deny-access results follow the shared three-step layout of this
                                ' group.
                                mGlob.Zap("[tblDenyAccess-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblDenyAccess-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report237" Then
                                ' Indirect-inherited results follow the shared three-step layout
                                ' of this group.
                                mGlob.Zap("[tblIndirectInherited-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblIndirectInherited-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report238" Then
                                ' Report238's EffectivePermissions-Folder tables are separate from
                                ' the tblFolders-Users-EffectivePermissions tables that Report214
                                ' clears.
                                mGlob.Zap("[tblEffectivePermissions-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblEffectivePermissions-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report239" Then
                                ' Hidden-group results follow the shared three-step layout of this
                                ' group.
                                mGlob.Zap("[tblHiddenGroup-Folder]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblHiddenGroup-FolderSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report240" Then
                                ' Report240 uses FoldersFiles table names, but its filters still
                                ' use the folder path columns [Folder Path] and [SecFolderPath].
                                mGlob.Zap("[tblParentFolder-FoldersFiles]", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("[tblParentFolder-FoldersFilesSecurity]", strFilePath, "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))
                            End If

                        ElseIf IsSearchReport Then

                            ' IsAuditReport picks the AuditPowerSearch tables over the PowerSearch
                            ' tables.
                            If Not IsAuditReport Then

                                ' Search results are matched on [TaskName] against the class's
                                ' ReportName member, not on the folder pattern. Only the tblStatus
                                ' delete uses strTemp and strReportID.
                                mGlob.Zap("[tblFolders-PowerSearch-Property]", strFilePath, "[TaskName]=" & mGlob.Quotes(ReportName))
                                mGlob.Zap("[tblFolders-PowerSearch-Security]", strFilePath, "[TaskName]=" & mGlob.Quotes(ReportName))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            Else

                                ' The audit variant repeats the plain search deletes on the
                                ' AuditPowerSearch tables.
                                mGlob.Zap("[tblFolders-AuditPowerSearch-Property]", strFilePath, "[TaskName]=" & mGlob.Quotes(ReportName))
                                mGlob.Zap("[tblFolders-AuditPowerSearch-Security]", strFilePath, "[TaskName]=" & mGlob.Quotes(ReportName))
                                mGlob.Zap("tblStatus", strFilePath, "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            End If

                        End If

                    Next

                End If

            ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then

                ' OpenDBConnectionEx receives id and strFilePath. When it returns False no delete
                ' runs, but the close after the loop is still called.
                If mGlob.OpenDBConnectionEx(id, strFilePath) Then

                    ' Same walk over the folders as the Access loop, except that every delete is
                    ' given the shared id and a database name instead of strFilePath.
                    For i = 0 To UBound(strSelectedFolders)

                        ' As on the Access side, Nothing, empty and all-space entries are passed
                        ' over.
                        If Trim(strSelectedFolders(i)) <> "" Then

                            strTemp = strSelectedFolders(i) & "%"

                            ' Unlike the Access chain, the search-report check here is the final
                            ' ElseIf of this report-ID chain. It is reached only for a non-blank
                            ' folder whose ID matches no name below.
                            If strReportID = "Report222" Then

                                ' Each table name is a single bracketed identifier built as [ +
                                ' GetSQLTablesName() + Gstr_TableTaskName + Gstr_TableTimeStamp +
                                ' base name + ]. With parts A, B and C this gives
                                ' [ABCtblUserGroups-Folders], so the prefix decides which task's
                                ' tables are cleared.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ' tblStatus gets the same prefix as the result tables, so status
                                ' rows are removed from the status table of this task and
                                ' timestamp.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report211" Then

                                ' Report211 uses the same path columns here as in the Access
                                ' branch. Only the table names gain the prefix.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report223" Then

                                ' The SQL chain tests the IDs in a different order from the Access
                                ' chain. Each test is an exact string match, so the order does not
                                ' change which branch runs.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]", ADConnectionManager.GetSQLDBName(), "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report212" Then

                                ' Report212 and Report210 again clear the same two file tables and
                                ' differ only in the status filter.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]", ADConnectionManager.GetSQLDBName(), "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report210" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]", ADConnectionManager.GetSQLDBName(), "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report219" Then

                                ' Report219 again clears three tables, each with the full
                                ' task-and-timestamp prefix, before its status rows.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXPermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report213" Then

                                ' Report213 through Report225 use the full prefix and the same
                                ' path columns as their Access counterparts.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report214" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report224" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report215" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]", ADConnectionManager.GetSQLDBName(), "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report225" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]", ADConnectionManager.GetSQLDBName(), "[Folder/File Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolder/FilePath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report226" Then

                                ' From Report226 through Report258, and for the search tables
                                ' below, the names leave out Gstr_TableTaskName. They are built
                                ' from GetSQLTablesName() and Gstr_TableTimeStamp only, and this
                                ' includes their tblStatus.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report216" Then

                                ' Report216 clears the same DAC tables as Report226, under the
                                ' same shorter prefix.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report218" Then
                                ' Report218 gives the applied-policy table an empty filter and
                                ' issues no tblStatus delete, as in the Access branch.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-AppliedPolicy]", ADConnectionManager.GetSQLDBName(), "")

                            ElseIf strReportID = "Report257" Then
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompare-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like" & mGlob.Quotes(strTemp))
                                ' As in the Access branch, the comparison security table gets an
                                ' empty filter, with no folder condition.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompare-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "")
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report258" Then
                                ' Report258 uses the export-file comparison tables under the same
                                ' shorter prefix.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompareExportFile-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like" & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompareExportFile-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "")
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report231" Then

                                ' Report231 through Report240 go back to the full prefix that
                                ' includes Gstr_TableTaskName.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report232" Then

                                ' Broken-inheritance tables are cleared in the same result,
                                ' security, status order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report233" Then

                                ' Orphaned results use the full prefix and the shared three-step
                                ' order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report234" Then

                                ' Disabled-account results use the full prefix and the shared
                                ' three-step order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report235" Then

                                ' Destructive-access results use the full prefix and the shared
                                ' three-step order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report236" Then

                                ' Deny-access results use the full prefix and the shared
                                ' three-step order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report237" Then

                                ' Indirect-inherited results use the full prefix and the shared
                                ' three-step order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report238" Then

                                ' Effective-permission results for Report238 use the full prefix
                                ' and the shared three-step order.
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-Folder]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-FolderSecurity]", ADConnectionManager.GetSQLDBName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report239" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-Folder]", ADConnectionManager.GetSQLTablesName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-FolderSecurity]", ADConnectionManager.GetSQLTablesName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf strReportID = "Report240" Then

                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFiles]", ADConnectionManager.GetSQLTablesName(), "[Folder Path] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFilesSecurity]", ADConnectionManager.GetSQLTablesName(), "[SecFolderPath] like " & mGlob.Quotes(strTemp))
                                ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))

                            ElseIf IsSearchReport Then
                                ' This is reached only when strReportID matches none of the names above.
                                ' IsAuditReport chooses between the plain and the audit search
                                ' tables, and both pairs use the same filter.
                                If Not IsAuditReport Then
                                    ' Search results are cleared by [TaskName] = ReportName, not
                                    ' by folder. The whole task's rows therefore go on the first
                                    ' selected folder, and the same task-wide delete repeats for
                                    ' every later folder. The task filter uses the ReportName
                                    ' member, while the tblStatus delete still matches strReportID and
                                    ' the folder pattern.
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property]", ADConnectionManager.GetSQLDBName(), "[TaskName]=" & mGlob.Quotes(ReportName))
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security]", ADConnectionManager.GetSQLDBName(), "[TaskName]=" & mGlob.Quotes(ReportName))
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))
                                Else
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property]", ADConnectionManager.GetSQLDBName(), "[TaskName]=" & mGlob.Quotes(ReportName))
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security]", ADConnectionManager.GetSQLDBName(), "[TaskName]=" & mGlob.Quotes(ReportName))
                                    ZapSQLTableWithConnection(id, "[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "[Folder Path] like " & mGlob.Quotes(strTemp) & " And ReportName = " & mGlob.Quotes(strReportID))
                                End If
                            End If

                        End If

                    Next
                End If
                ' This runs after the loop whether or not the open succeeded. An exception skips
                ' it, and the Catch block then makes the same call instead.
                mGlob.CloseDBConnectionEx(id)
            End If

        Catch ex As Exception

            ' The handler reads the back end again to decide which connection this call may have
            ' opened.
            If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
                ' con is still Nothing if CreateObject failed, and then there is nothing to close.
                If Not (con Is Nothing) Then
                    ' As on the main path, a nonzero ADO State counts as open and is closed. A
                    ' connection whose Open failed stays closed and is left alone.
                    If con.State Then
                        con.Close()
                    End If
                End If

                ' Dropping the reference lets the COM object be released once no other reference
                ' to it remains.
                con = Nothing

            ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                ' id is closed here because the exception skipped the close that normally follows
                ' the loop.
                mGlob.CloseDBConnectionEx(id)
            End If

        End Try

    End Sub

#End Region

End Class
