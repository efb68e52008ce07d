' Walks a share's folder tree either to revoke accounts from folder and file access rules or to
' collect accounts for a revoke report. The actual access-rule work is left to per-folder and
' per-file methods, chosen by a selection string. Revoke walks are post-order: every subfolder
' within reach is finished before its parent, and where files are handled they come after their
' own folder. Depth-limited walks read the shared Subfolderlevel field, and the leaf walk compares
' against the shared currentSharedPath field, so both must be set before these methods run. Every
' method catches its own exceptions, clears IsErrorFreeStatus, adds the message once to
' ErrorDescription and logs it. A failure stops only the rest of the method it occurs in, while
' the caller's loop goes on to the next sibling.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Management.Automation
Imports Pelvera.NTFSManager.DynamicAccessControl
Partial Public Class PermissionManager
#Region "Traverse"
#Region "Shares"
#Region "Revoke Permissions"
    ''' <summary>
    ''' Revokes across the whole share at full depth. Each direct subfolder's subtree is handled by
    ''' TraverseDirectoryforRevokeRootShareNew, then the share folder itself goes to
    ''' ProcessDirectoryforRevokePermissions. No file is listed or dispatched by this walk.
    ''' </summary>
    Private Sub TraverseSharetoRevokeAccount(ByVal selection As String, ByVal sharepath As String)
        Try
            Dim dirinfo As DirectoryInfo = Nothing
            Dim folderpath As String = String.Empty
            ' Constructing DirectoryInfo does not touch the disk, so a missing or unreadable share
            ' first fails at GetDirectories and lands in the catch with nothing processed.
            dirinfo = New DirectoryInfo(sharepath)
            ' Both branches end by processing the share itself; the count only decides whether
            ' subfolders are walked first. With no subfolders, the share is the only folder
            ' processed.
            If dirinfo.GetDirectories().Count() <> 0 Then
                For Each di As DirectoryInfo In dirinfo.GetDirectories()
                    folderpath = di.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(folderpath), "", "Revoking permissions...", "")
                    'Check And Process all subdirectory
                    TraverseDirectoryforRevokeRootShareNew(selection, folderpath)
                Next
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ' The share is processed last, after all of its subtrees, so its rules change only
                ' once everything below it has been handled.
                ProcessDirectoryforRevokePermissions(selection, sharepath)

            Else
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ProcessDirectoryforRevokePermissions(selection, sharepath)
            End If
        Catch ex As Exception
            ' Err.Description and Err.Number reflect the caught exception. The message is added
            ' only if it is not already listed, so the same failure on many folders shows once.
            ' Nothing in these methods sets IsErrorFreeStatus back to True.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            ' The log call runs for every failure, duplicates included, unlike the
            ' ErrorDescription list.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive post-order walk with no depth limit: each child subtree is finished before
    ''' sharepath itself is processed. For share\A\B the order is B, then A, and the caller then
    ''' processes the share.
    ''' </summary>
    Private Sub TraverseDirectoryforRevokeRootShareNew(ByVal selection As String, ByVal sharepath As String)
        Dim dirinfo As DirectoryInfo = Nothing
        Try
            dirinfo = New DirectoryInfo(sharepath)
            SetStausTextnew(sharepath, " ", "Revoking permissions...", "")
            If dirinfo.GetDirectories().Count() <> 0 Then
                For Each di As DirectoryInfo In dirinfo.GetDirectories()
                    SetStausTextnew(GetPathNameFromUNCPath(di.FullName), "", "Revoking permissions...", "")
                    ' A failure inside this call is caught in the child's own handler, so the loop
                    ' moves on to the next sibling.
                    TraverseDirectoryforRevokeRootShareNew(selection, di.FullName)
                Next
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ProcessDirectoryforRevokePermissions(selection, sharepath)
            Else
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ProcessDirectoryforRevokePermissions(selection, sharepath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectoryforRevokeRootShareNew")
        End Try
    End Sub
#End Region

#End Region
#Region "Shares Specific Level"
#Region "Revoke Permissions"
    ''' <summary>
    ''' Depth-limited revoke. Each direct subfolder is passed to
    ''' ProcessFoldersUptoNlevelsforRevokePermissions with the Subfolderlevel field as its remaining
    ''' depth. Then the share folder is processed and, when applyfilepermission is set, the files
    ''' directly in the share.
    ''' </summary>
    Private Sub TraverseShareforSpecificleveltoRevokeAccount(ByVal selection As String, ByVal sharepath As String, ByVal applyfilepermission As Boolean)
        Try
            Dim dirinfo As DirectoryInfo = Nothing
            Dim folderpath As String = String.Empty
            dirinfo = New DirectoryInfo(sharepath)
            If dirinfo.GetDirectories().Count() <> 0 Then
                For Each di As DirectoryInfo In dirinfo.GetDirectories()
                    folderpath = di.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(folderpath), "", "Revoking permissions...", "")
                    'Check And Process all subdirectory
                    ProcessFoldersUptoNlevelsforRevokePermissions(folderpath, Subfolderlevel, selection, applyfilepermission)
                Next
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ProcessDirectoryforRevokePermissions(selection, sharepath)
                ' Only files directly in the share are handled here; files in subfolders are
                ' reached by the recursive call for each folder within the depth.
                If applyfilepermission Then
                    For Each fi As FileInfo In dirinfo.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Revoking permissions...", "")
                        ' Each folder-level selection maps to its file-level counterpart. A
                        ' selection not listed here does nothing to files, even though the folder
                        ' has already been processed with it. This mapping appears four times in
                        ' this file, and all copies must be kept in step when a selection is
                        ' added.
                        Select Case selection

                            Case "RemoveallDirAccountwithoutpermissionSelection"
                                RemoveallFileAccountwithoutpermissionSelection(fi.FullName)

                            Case "RemoveDirectoryAllAccounts"
                                RemoveFileAllAccounts(fi.FullName)

                            Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                RemoveselectedfileAccountwithoutpermissionSelection(fi.FullName)

                            Case "RemoveDirectorySelectedAccounts"
                                RemoveFileSelectedAccounts(fi.FullName)

                            Case "RemoveDirectorySelectedAccountswithExactMatch"
                                RemoveFileSelectedAccountswithExactMatch(fi.FullName)

                            Case "RemoveDirectoryAllAccountswithExactMatch"
                                RemoveFileAllAccountswithExactMatch(fi.FullName)

                            Case "RemoveDirectoryOrphanedAccounts"
                                RemoveFileOrphandAccountswithApplySubDir(fi.FullName)

                            Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                RemoveFileOrphandAccountwithExactPermission(fi.FullName)

                            Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                ProcessFileOrphandAccountwithoutndepermissions(fi.FullName)

                        End Select
                    Next
                End If
            Else
                'Process Each directory
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Revoking permissions...", "")
                ProcessDirectoryforRevokePermissions(selection, sharepath)
                ' Same file dispatch as above, so a share with no subfolders still gets its own
                ' folder and files handled.
                If applyfilepermission Then
                    For Each fi As FileInfo In dirinfo.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Revoking permissions...", "")
                        Select Case selection
                            Case "RemoveallDirAccountwithoutpermissionSelection"
                                RemoveallFileAccountwithoutpermissionSelection(fi.FullName)

                            Case "RemoveDirectoryAllAccounts"
                                RemoveFileAllAccounts(fi.FullName)

                            Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                RemoveselectedfileAccountwithoutpermissionSelection(fi.FullName)

                            Case "RemoveDirectorySelectedAccounts"
                                RemoveFileSelectedAccounts(fi.FullName)

                            Case "RemoveDirectorySelectedAccountswithExactMatch"
                                RemoveFileSelectedAccountswithExactMatch(fi.FullName)

                            Case "RemoveDirectoryAllAccountswithExactMatch"
                                RemoveFileAllAccountswithExactMatch(fi.FullName)

                            Case "RemoveDirectoryOrphanedAccounts"
                                RemoveFileOrphandAccountswithApplySubDir(fi.FullName)

                            Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                RemoveFileOrphandAccountwithExactPermission(fi.FullName)

                            Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                ProcessFileOrphandAccountwithoutndepermissions(fi.FullName)

                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseShareforSpecificleveltoRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Post-order recursion that lowers level1 by one on each step down and does nothing once it
    ''' reaches zero. Started at Subfolderlevel for a direct child of the share. With Subfolderlevel
    ''' 2, share\A (2) and share\A\B (1) are processed with their files, while share\A\B\C gets 0
    ''' and is skipped entirely, files included.
    ''' </summary>
    Private Sub ProcessFoldersUptoNlevelsforRevokePermissions(ByVal directorypath As String, ByVal level1 As Integer, ByVal selection As String, ByVal applyfilepermission As Boolean)
        Dim dirinfo As DirectoryInfo = Nothing
        Try

            ' A zero or negative level skips the folder, its files and everything below it. With
            ' Subfolderlevel 0, only the share and its own files are handled by the caller.
            If level1 > 0 Then
                dirinfo = New DirectoryInfo(directorypath)
                If dirinfo.GetDirectories().Count() <> 0 Then
                    For Each di As DirectoryInfo In dirinfo.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(di.FullName), "", "Revoking permissions...", "")
                        ProcessFoldersUptoNlevelsforRevokePermissions(di.FullName, level1 - 1, selection, applyfilepermission)
                    Next
                    SetStausTextnew(GetPathNameFromUNCPath(directorypath), "", "Revoking permissions...", "")
                    ' The folder is processed after all its in-range children, then its own files
                    ' follow.
                    ProcessDirectoryforRevokePermissions(selection, directorypath)
                    If applyfilepermission Then
                        For Each fi As FileInfo In dirinfo.GetFiles()
                            SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Revoking permissions...", "")
                            Select Case selection
                                Case "RemoveallDirAccountwithoutpermissionSelection"
                                    RemoveallFileAccountwithoutpermissionSelection(fi.FullName)

                                Case "RemoveDirectoryAllAccounts"
                                    RemoveFileAllAccounts(fi.FullName)

                                Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                    RemoveselectedfileAccountwithoutpermissionSelection(fi.FullName)

                                Case "RemoveDirectorySelectedAccounts"
                                    RemoveFileSelectedAccounts(fi.FullName)

                                Case "RemoveDirectorySelectedAccountswithExactMatch"
                                    RemoveFileSelectedAccountswithExactMatch(fi.FullName)

                                Case "RemoveDirectoryAllAccountswithExactMatch"
                                    RemoveFileAllAccountswithExactMatch(fi.FullName)

                                Case "RemoveDirectoryOrphanedAccounts"
                                    RemoveFileOrphandAccountswithApplySubDir(fi.FullName)

                                Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                    RemoveFileOrphandAccountwithExactPermission(fi.FullName)

                                Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                    ProcessFileOrphandAccountwithoutndepermissions(fi.FullName)

                            End Select
                        Next
                    End If
                Else
                    'Process Each directory
                    SetStausTextnew(GetPathNameFromUNCPath(directorypath), "", "Revoking permissions...", "")
                    ' A folder with no subfolders inside the range: the folder, then its files,
                    ' with no recursion.
                    ProcessDirectoryforRevokePermissions(selection, directorypath)
                    If applyfilepermission Then
                        For Each fi As FileInfo In dirinfo.GetFiles()
                            SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Revoking permissions...", "")
                            Select Case selection
                                Case "RemoveallDirAccountwithoutpermissionSelection"
                                    RemoveallFileAccountwithoutpermissionSelection(fi.FullName)

                                Case "RemoveDirectoryAllAccounts"
                                    RemoveFileAllAccounts(fi.FullName)

                                Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                    RemoveselectedfileAccountwithoutpermissionSelection(fi.FullName)

                                Case "RemoveDirectorySelectedAccounts"
                                    RemoveFileSelectedAccounts(fi.FullName)

                                Case "RemoveDirectorySelectedAccountswithExactMatch"
                                    RemoveFileSelectedAccountswithExactMatch(fi.FullName)

                                Case "RemoveDirectoryAllAccountswithExactMatch"
                                    RemoveFileAllAccountswithExactMatch(fi.FullName)

                                Case "RemoveDirectoryOrphanedAccounts"
                                    RemoveFileOrphandAccountswithApplySubDir(fi.FullName)

                                Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                    RemoveFileOrphandAccountwithExactPermission(fi.FullName)

                                Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                    ProcessFileOrphandAccountwithoutndepermissions(fi.FullName)

                            End Select
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevelsforRevokePermissions")
        End Try
    End Sub
#End Region
 
#End Region
#Region "Shares Collect AccessRight"
    ''' <summary>
    ''' Collects one folder for the report when it passes the name filters. With both
    ''' SearchStartStringList and SearchEndStringList empty, every folder passes. Otherwise the name
    ''' from GetPathNameFromUNCPath must start with some prefix or end with some suffix, ignoring
    ''' case. The selection, also compared ignoring case, picks the folder-level collector, and an
    ''' unknown selection collects nothing.
    ''' </summary>
    Private Sub CheckPatternAndCollectRevokeAccount(ByVal filePath As String, ByVal selection As String)
        Dim startString, endString, pathName As String
        Dim blnCollected As Boolean = False
        Try
            ' And evaluates both counts. Filtering is off only when both lists are empty, so a
            ' single non-empty list turns it on.
            If SearchStartStringList.Count = 0 And SearchEndStringList.Count = 0 Then
                If String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    CollectSelectedAccountDirPermissions(filePath)
                ElseIf String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                    btnCollectSelectedpathDirPermissions(filePath)
                ElseIf String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    ProcessOrphanedAccountDirPermission(filePath)
                End If
            Else
                ' Prefixes and suffixes are combined as alternatives. A path is collected once,
                ' however many of them it matches.
                If SearchStartStringList.Count <> 0 Then
                    For Each startString In SearchStartStringList
                        pathName = GetPathNameFromUNCPath(filePath)
                        ' Example: with prefixes {"Fin"} and suffixes {"Archive"}, the name
                        ' "FinanceArchive" matches the prefix and is collected. blnCollected then
                        ' makes every suffix test fail, so it is not collected twice.
                        If blnCollected = False AndAlso pathName.StartsWith(startString, StringComparison.InvariantCultureIgnoreCase) Then
                            If String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                CollectSelectedAccountDirPermissions(filePath)
                            ElseIf String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                                btnCollectSelectedpathDirPermissions(filePath)
                            ElseIf String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                ProcessOrphanedAccountDirPermission(filePath)
                            End If
                            ' Set even when the selection matched none of the three branches, so
                            ' an unknown selection still ends the matching.
                            blnCollected = True
                        End If
                    Next
                End If
                ' Reached even after a prefix match; in that case each suffix test fails at once
                ' on blnCollected.
                If SearchEndStringList.Count <> 0 Then
                    For Each endString In SearchEndStringList
                        pathName = GetPathNameFromUNCPath(filePath)
                        If blnCollected = False AndAlso pathName.EndsWith(endString, StringComparison.InvariantCultureIgnoreCase) Then
                            If String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                CollectSelectedAccountDirPermissions(filePath)
                            ElseIf String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                                btnCollectSelectedpathDirPermissions(filePath)
                            ElseIf String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                ProcessOrphanedAccountDirPermission(filePath)
                            End If
                            blnCollected = True
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndCollectRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Full-depth walk over files only. Every file directly in currentPath goes to the file-level
    ''' collector chosen by selection, then each subfolder is walked the same way. No name filter
    ''' applies to files, and the folders themselves are not collected here.
    ''' </summary>
    Private Sub TraverseFilestoRevokeAccount(ByVal currentPath As String, ByVal selection As String)
        Dim files As String()
        Dim subDirectories As String()

        Try
            ' Files come before subfolders. If listing files throws, the catch ends this call and
            ' no subfolder of currentPath is walked.
            files = Directory.GetFiles(currentPath)
            For Each filePath As String In files
                SetStausTextnew(GetPathNameFromUNCPath(filePath), "", "Collecting permissions report...", "")
                If String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    CollectSelectedAccountFilePermissions(filePath)
                ElseIf String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                    btnCollectSelectedPathFilePermissions(filePath)
                ElseIf String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    ProcessOrphanedAccountFilePermission(filePath)
                End If
            Next
            subDirectories = Directory.GetDirectories(currentPath)
            For Each directoryPath As String In subDirectories
                SetStausTextnew(GetPathNameFromUNCPath(directoryPath), "", "Collecting permissions report...", "")
                ' A failing subfolder is caught in its own call, so the remaining siblings are
                ' still walked.
                TraverseFilestoRevokeAccount(directoryPath, selection)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Only leaf folders, those with no subfolders, are collected. The folders above them are
    ''' walked but never checked. For example, with share\A\B and share\C, B and C are collected,
    ''' while A and the share are not; the share itself is collected by the caller.
    ''' </summary>
    Private Sub TraverseDirstoCollectRevokeAccountfromLeafNodes(ByVal directorypath As String, ByVal selection As String, ByVal applyfilepermission As Boolean)
        Dim subDirectoriesEntries As String()
        Dim subDirectory As String

        Try
            subDirectoriesEntries = Directory.GetDirectories(directorypath)
            ' A folder with no subfolders is a leaf. TraverseFilestoRevokeAccount is started only
            ' from leaves, so files in folders that have subfolders are never collected. For a
            ' leaf, that call collects only the leaf's own files.
            If subDirectoriesEntries.Count = 0 Then
                SetStausTextnew(GetPathNameFromUNCPath(directorypath), "", "Collecting permissions report...", "")
                ' A share without subfolders is itself a leaf. This check keeps it from being
                ' collected here as well, though its files are still collected when
                ' applyfilepermission is set.
                If directorypath <> currentSharedPath Then CheckPatternAndCollectRevokeAccount(directorypath, selection)
                If applyfilepermission Then
                    TraverseFilestoRevokeAccount(directorypath, selection)
                End If
            End If
            For Each subDirectory In subDirectoriesEntries
                TraverseDirstoCollectRevokeAccountfromLeafNodes(subDirectory, selection, applyfilepermission)
            Next subDirectory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirstoCollectRevokeAccountfromLeafNodes")
        End Try
    End Sub

#End Region
#Region "Shares Specific Level Collect AccessRight"

    ''' <summary>
    ''' Collects only the folders exactly Subfolderlevel levels below the share, plus their files
    ''' when applyfilepermission is set. Each direct subfolder starts its countdown at
    ''' Subfolderlevel. The share itself and its own files are not collected here, and a share
    ''' without subfolders yields nothing.
    ''' </summary>
    Private Sub TraverseSharetoNthleveltoCollectRevokeAccounts(ByVal sharepath As String, ByVal selection As String, ByVal applyfilepermission As Boolean)
        Try
            Dim dirinfo As DirectoryInfo = Nothing
            Dim folderpath As String = String.Empty
            dirinfo = New DirectoryInfo(sharepath)
            If dirinfo.GetDirectories().Count() <> 0 Then
                For Each di As DirectoryInfo In dirinfo.GetDirectories()
                    folderpath = di.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(folderpath), "", "Collecting permissions report...", "")
                    'Check And Process all subdirectory
                    ProcessFoldersOnNthleveltoCollectRevokePermissions(folderpath, selection, Subfolderlevel, applyfilepermission)
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoNthleveltoCollectRevokeAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Lowers level1 by one per step. A folder is collected only when it arrives with 1, and
    ''' recursion continues while level1 is above 0. With Subfolderlevel 2, share\A (2) is only
    ''' walked, share\A\B (1) is collected with its files, and B's children are called with 0 and
    ''' return at once. A zero or negative start collects nothing.
    ''' </summary>
    Private Sub ProcessFoldersOnNthleveltoCollectRevokePermissions(ByVal directorypath As String, ByVal selection As String, ByVal level1 As Integer, ByVal applyfilepermission As Boolean)
        Dim dirinfo As DirectoryInfo = Nothing
        Try
            If level1 = 1 Then
                dirinfo = New DirectoryInfo(directorypath)
                SetStausTextnew(GetPathNameFromUNCPath(directorypath), "", "Collecting permissions report...", "")
                ' The folder goes through the name filters, but its files below are collected
                ' without any filtering.
                CheckPatternAndCollectRevokeAccount(directorypath, selection)
                If applyfilepermission Then
                    'Process Each file
                    For Each fi As FileInfo In dirinfo.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Collecting permissions report...", "")
                        ' Uses the same three file collectors as TraverseFilestoRevokeAccount,
                        ' chosen the same way.
                        If (String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            CollectSelectedAccountFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            btnCollectSelectedPathFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            ProcessOrphanedAccountFilePermission(fi.FullName)
                        End If
                    Next
                End If
            End If

            ' At level 1 this still lists the subfolders and updates the status for each, although
            ' the calls made with 0 do nothing.
            If level1 > 0 Then
                dirinfo = New DirectoryInfo(directorypath)
                If dirinfo.GetDirectories().Count() <> 0 Then
                    For Each di As DirectoryInfo In dirinfo.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(di.FullName), "", "Collecting permissions report...", "")
                        ProcessFoldersOnNthleveltoCollectRevokePermissions(di.FullName, selection, level1 - 1, applyfilepermission)

                    Next

                End If

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthleveltoCollectRevokePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Same shape as the depth-limited revoke. Subfolders go through
    ''' ProcessFoldersUptoNlevelstoCollectRevokePermissions with Subfolderlevel first, then the
    ''' share's own files; the share itself is collected by the caller.
    ''' </summary>
    Private Sub TraverseShareforSpecificleveltoCollectRevokeAccount(ByVal sharepath As String, ByVal selection As String, ByVal applyfilepermission As Boolean)
        ' Any failure, including an unreadable share, ends the whole method, so files not yet
        ' reached are skipped.
        Try
            Dim dirinfo As DirectoryInfo = Nothing
            Dim folderpath As String = String.Empty
            dirinfo = New DirectoryInfo(sharepath)
            If dirinfo.GetDirectories().Count() <> 0 Then
                For Each di As DirectoryInfo In dirinfo.GetDirectories()
                    folderpath = di.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(folderpath), "", "Collecting permissions report...", "")
                    'Check And Process all subdirectory
                    ProcessFoldersUptoNlevelstoCollectRevokePermissions(folderpath, selection, Subfolderlevel, applyfilepermission)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Collecting permissions report...", "")
                ' The share's files are collected whenever applyfilepermission is set.
                If applyfilepermission Then
                    ' Only files directly in the share are listed here; files in subfolders are
                    ' not touched by this loop.
                    For Each fi As FileInfo In dirinfo.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Collecting permissions report...", "")
                        If (String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            CollectSelectedAccountFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            btnCollectSelectedPathFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            ProcessOrphanedAccountFilePermission(fi.FullName)
                        End If
                    Next
                End If
            Else
                ' With no subfolders, the share's own files are the only thing this method can
                ' collect.
                SetStausTextnew(GetPathNameFromUNCPath(sharepath), "", "Collecting permissions report...", "")
                If applyfilepermission Then
                    For Each fi As FileInfo In dirinfo.GetFiles()
                        SetStausTextnew(GetPathNameFromUNCPath(fi.FullName), "", "Collecting permissions report...", "")
                        If (String.Equals(selection, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            CollectSelectedAccountFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            btnCollectSelectedPathFilePermissions(fi.FullName)
                        ElseIf (String.Equals(selection, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase)) Then
                            ProcessOrphanedAccountFilePermission(fi.FullName)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseShareforSpecificleveltoCollectRevokeAccount")
        End Try
    End Sub
#End Region
#End Region
End Class
