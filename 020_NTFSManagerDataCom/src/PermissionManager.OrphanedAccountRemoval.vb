' Removes access rules for orphaned accounts from every entry in SharedFolderList, and also walks
' folder trees to collect data for permission reports. A rule is orphaned when its SID string is
' listed in OrphanedSID. The two public entry points visit each listed entry and choose one
' traversal mode from the flags, checked in a fixed order. They then process the top-level
' directory itself and, if requested, its files. RemoveOrphanedAccountwithoutpermissionSelection
' drops whole explicit rules of an orphaned SID. RemoveOrphandAccountandPermissions removes only
' the rights from CollectSelectedPermission, and only for the rule types in SelectedAceTypelist.
' The ACL helpers share the class fields below, and each one resets them at its start. Errors
' never stop the run: each is recorded once in ErrorDescription, clears IsErrorFreeStatus and is
' logged.
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Partial Public Class PermissionManager
    ''' <summary>
    ''' Each ACL helper sets this to False before its loop and to True when it removes a rule or a
    ''' rule fails. Only when it is True does the helper call CheckandAllowInheritance.
    ''' </summary>
    Dim applypermission As Boolean
    ''' <summary>
    ''' Taken from AreAccessRulesProtected before any edit: True when the object was still
    ''' inheriting rules, False when inheritance was blocked. It is later passed to
    ''' CheckandAllowInheritance.
    ''' </summary>
    Dim applyinheritancefinal As Boolean
    ''' <summary>
    ''' The For Each loops in the ACL helpers use this field as their loop variable, so it is shared
    ''' between them and keeps the last rule visited.
    ''' </summary>
    Dim TargetADObjectAces As FileSystemAccessRule
    ''' <summary>
    ''' Filled from CollectSelectedPermission at the start of
    ''' ProcessFolderPermissionsinOrphandAccount; it is the set of rights to strip from matching
    ''' rules.
    ''' </summary>
    Dim TargetAclRights As FileSystemRights
    ''' <summary>
    ''' A rebuilt copy of the current orphaned rule, with the same identity, rights, flags and type.
    ''' It is passed to the removal call so that the removal matches that rule.
    ''' </summary>
    Dim objAce As FileSystemAccessRule
    ''' <summary>
    ''' RemoveOrphandAccountandPermissions names this field in its For Each, so the loop writes each
    ''' top-level entry into it.
    ''' </summary>
    Dim startpath As String
    ''' <summary>
    ''' Holds the top-level entry being processed. The traversal helpers pass it as the first status
    ''' argument, so the status shows the root next to the current item.
    ''' </summary>
    Dim startpath2 As String

    ''' <summary>
    ''' Visits the tree bottom-up, with n counting the levels still allowed. A directory called with
    ''' n = 0 is not processed. For example, n = 2 at a share processes its children (called with n
    ''' = 1) and then the share itself, but not its grandchildren.
    ''' </summary>
    Private Sub ProcessFoldersUptoNlevelstoCollectRevokePermissions(path As String, ParamName As String, n As Integer, ApplyinheritanceSubFiles As Boolean)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        Dim subDirectory As System.IO.DirectoryInfo
        Dim fileItem As System.IO.FileInfo
        Try
            If n > 0 Then
                dirInfo = New System.IO.DirectoryInfo(path)
                ' Both branches do the same work on this directory; the only difference is that
                ' this branch first recurses into the subdirectories.
                If dirInfo.GetDirectories().Count <> 0 Then
                    For Each subDirectory In dirInfo.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(subDirectory.FullName), "", "Collecting permissions report...", "")
                        ProcessFoldersUptoNlevelstoCollectRevokePermissions(subDirectory.FullName, ParamName, (n - 1), ApplyinheritanceSubFiles)
                    Next subDirectory

                    SetStausTextnew(GetPathNameFromUNCPath(path), "", "Collecting permissions report...", "")
                    ' The directory itself is checked only after all its subdirectories, so the
                    ' whole tree is handled from the deepest allowed level upward.
                    CheckPatternAndCollectRevokeAccount(path, ParamName)
                    If ApplyinheritanceSubFiles Then
                        For Each fileItem In dirInfo.GetFiles()
                            SetStausTextnew(GetPathNameFromUNCPath(fileItem.FullName), "", "Collecting permissions report...", "")
                            ' Files go to a different collector for each mode name. A ParamName
                            ' matching none of the three names leaves the files untouched,
                            ' although the directory check still runs.
                            If String.Equals(ParamName, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                CollectSelectedAccountFilePermissions(fileItem.FullName)
                            ElseIf String.Equals(ParamName, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                                btnCollectSelectedPathFilePermissions(fileItem.FullName)
                            ElseIf String.Equals(ParamName, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                ProcessOrphanedAccountFilePermission(fileItem.FullName)
                            End If

                        Next fileItem


                    End If
                Else

                    SetStausTextnew(GetPathNameFromUNCPath(path), "", "Collecting permissions report...", "")
                    ' A directory with no subdirectories is still checked, so a leaf within the
                    ' allowed depth is included.
                    CheckPatternAndCollectRevokeAccount(path, ParamName)
                    If ApplyinheritanceSubFiles Then
                        For Each fileItem In dirInfo.GetFiles()
                            SetStausTextnew(GetPathNameFromUNCPath(fileItem.FullName), "", "Collecting permissions report...", "")
                            If String.Equals(ParamName, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                CollectSelectedAccountFilePermissions(fileItem.FullName)
                            ElseIf String.Equals(ParamName, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                                btnCollectSelectedPathFilePermissions(fileItem.FullName)
                            ElseIf String.Equals(ParamName, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                                ProcessOrphanedAccountFilePermission(fileItem.FullName)
                            End If

                        Next fileItem

                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as access being denied on GetDirectories, ends the work for this
            ' directory only. The caller's loop continues with the next sibling because the
            ' exception is caught here.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevelstoCollectRevokePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' The start path itself is never processed here. Each of its immediate subdirectories begins a
    ''' countdown from the class value Subfolderlevel.
    ''' </summary>
    Private Sub TraverseSharesAfterNthleveltoCollectRevokeAccount(path As String, ParamName As String, ApplyinheritanceSubFiles As Boolean)
        Dim parentpath As String
        Dim dirInfo As System.IO.DirectoryInfo
        Dim subDirectory As System.IO.DirectoryInfo
        Try
            dirInfo = Nothing
            parentpath = String.Empty
            dirInfo = New System.IO.DirectoryInfo(path)
            If dirInfo.GetDirectories().Count <> 0 Then
                For Each subDirectory In dirInfo.GetDirectories()
                    parentpath = subDirectory.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(parentpath), "", "Collecting permissions report...", "")
                    ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(parentpath, ParamName, Subfolderlevel, ApplyinheritanceSubFiles)
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharesAfterNthleveltoCollectRevokeAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Descends while n is above zero and acts only where n reaches zero (or is below zero). Only
    ''' directories exactly n levels below the starting folder are processed. For example, n = 2 on
    ''' folder C processes C's grandchildren and skips C, C's children and anything deeper.
    ''' </summary>
    Private Sub ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(path As String, ParamName As String, n As Integer, ApplyinheritanceSubFiles As Boolean)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        Dim subDirectory As System.IO.DirectoryInfo

        Try
            ' At this depth nothing is collected; the call only passes n - 1 down to each
            ' subdirectory.
            If n > 0 Then

                dirInfo = New System.IO.DirectoryInfo(path)
                If dirInfo.GetDirectories().Count <> 0 Then
                    For Each subDirectory In dirInfo.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(subDirectory.FullName), "", "Collecting permissions report...", "")
                        ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(subDirectory.FullName, ParamName, (n - 1), ApplyinheritanceSubFiles)
                    Next subDirectory

                End If
            Else
                SetStausTextnew(GetPathNameFromUNCPath(path), "", "Collecting permissions report...", "")
                ' The two search modes both use the pattern check, passing the same mode name on.
                ' The orphaned mode uses the directory-specific handler instead. Any other name
                ' skips the directory but still reaches the file step below.
                If String.Equals(ParamName, "SearchselectedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    CheckPatternAndCollectRevokeAccount(path, "SearchselectedAccountpath")
                ElseIf String.Equals(ParamName, "Searchselectedpath", StringComparison.InvariantCultureIgnoreCase) Then
                    CheckPatternAndCollectRevokeAccount(path, "Searchselectedpath")
                ElseIf String.Equals(ParamName, "SearchOrphanedAccountpath", StringComparison.InvariantCultureIgnoreCase) Then
                    ProcessOrphanedAccountDirPermission(path)
                End If

                If ApplyinheritanceSubFiles Then
                    SetStausTextnew(GetPathNameFromUNCPath(path), "", "Collecting permissions report...", "")
                    ' The files under the target directory are handled with the same mode name, so
                    ' the file work follows the same dispatch as the directory.
                    TraverseFilestoRevokeAccount(path, ParamName)


                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthleveltoCollectRevokePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every explicit rule of an orphaned SID, whatever its rights, from each
    ''' SharedFolderList entry. A directory gets the selected traversal, then its own ACL and, if
    ''' requested, every file below it. A file entry gets only its own ACL.
    ''' </summary>
    Public Sub RemoveOrphanedAccountwithoutpermissionSelection(ApplysubDir As Boolean, ApplysubFiles As Boolean, ApplyLeafNodes As Boolean)
        Try
            For Each paths In SharedFolderList
                ' Set before any helper runs, because the traversal helpers read it for their
                ' status text.
                startpath2 = paths
                SetStausTextnew(startpath2, "", "Removing the selected accounts...", "")
                If System.IO.Directory.Exists(paths) Then
                    ' Leaf-node mode wins over the three level modes, which are class fields
                    ' checked in the order shown. If ApplysubDir is False, no subdirectory
                    ' traversal happens and only the top-level directory (and files if requested)
                    ' is handled.
                    If ApplysubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveOrphanedDirAccountwithoutpermissionSelection", paths, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveOrphanedDirAccountwithoutpermissionSelection", paths, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyUptoNlevel Then
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveOrphanedDirAccountwithoutpermissionSelection", paths, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyafterNlevel Then
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveOrphanedDirAccountwithoutpermissionSelection", paths, ApplysubFiles)
                    ElseIf ApplysubDir Then
                        ' With no level mode set, the whole subtree is processed from the deepest
                        ' folders up.
                        TraverseSearchSelectedAccountinDirectory(paths)
                    End If

                    ' The folder-files traversal runs only when no level or leaf mode was chosen.
                    If ApplysubFiles And Not ApplyafterNlevel And Not ApplyUptoNlevel And Not ApplyonNlevel And Not ApplyLeafNodes Then
                        TraverseFolderFilestoRevokeAccount("RemoveOrphanedDirAccountwithoutpermissionSelection", paths)
                    End If
                    ' The top-level directory's own ACL is cleaned last, after its subfolders,
                    ' whichever mode ran.
                    ProcessFolderPermissions(paths)
                    If ApplysubFiles Then
                        ' This walks every file in the whole tree, whatever level mode was chosen.
                        ' In the plain mode it runs in addition to the folder-files traversal
                        ' above.
                        ProcessFphandAccountwithoutndepermissions(paths)
                    End If

                ElseIf System.IO.File.Exists(paths) Then

                    ' A file entry has no tree to walk; only its own ACL is processed.
                    ProcessFileOrphandAccountwithoutndepermissions(paths)

                Else

                    ' A missing entry is recorded and logged, and the loop moves on to the next
                    ' entry.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(paths & " not found") Then
                        ErrorDescription.Add(paths & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, paths & " not found", "DataCom-Permission Manager", "RemoveOrphanedAccountwithoutpermissionSelection")

                End If

            Next
        Catch ex As Exception
            ' Helpers catch their own errors, so this handler catches only failures in the loop
            ' itself. Such a failure leaves the remaining entries unprocessed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveOrphanedAccountwithoutpermissionSelection")
        End Try


    End Sub
    ''' <summary>
    ''' Strips every explicit rule whose SID is orphaned from one directory's ACL, writes the ACL
    ''' back and then restores the earlier inheritance state.
    ''' </summary>
    Private Sub ProcessFolderPermissions(Directorypath As String)
        Dim dirInfo As DirectoryInfo
        Try
            dirInfo = New DirectoryInfo(Directorypath)
            ' Only the Access section is read, so owner, group and audit data stay out of this
            ' edit.
            objDirectorySecurity = System.IO.Directory.GetAccessControl(Directorypath, System.Security.AccessControl.AccessControlSections.Access)
            applypermission = False
            ' The protection state is recorded before any rule changes, so it reflects the
            ' original inheritance setting.
            If objDirectorySecurity.AreAccessRulesProtected = True Then 'Enable the Inheritance
                applyinheritancefinal = False
            Else
                applyinheritancefinal = True
            End If

            ' Asking for explicit rules only, as SecurityIdentifier identities, makes
            ' IdentityReference.ToString give the "S-1-..." string form. That is the form compared
            ' against the OrphanedSID entries.
            For Each TargetADObjectAces In objDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If Not TargetADObjectAces.IsInherited And OrphanedSID.Contains(TargetADObjectAces.IdentityReference.ToString) Then
                        objAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetADObjectAces.FileSystemRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                        ' RemoveAccessRuleAll removes every rule with this SID and the same
                        ' Allow/Deny type, regardless of rights or flags. A second rule of the
                        ' same type for that SID is therefore gone too.
                        objDirectorySecurity.RemoveAccessRuleAll(objAce)

                        applypermission = True
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirOrphandAccountwithoutpermissionSelection")
                    ' A failed rule still counts as a change, so the inheritance step below runs
                    ' anyway.
                    applypermission = True
                End Try
            Next
            ' The security object goes to setDirectoryController even when no rule matched.
            setDirectoryController(objDirectorySecurity, dirInfo)
            If applypermission = True Then
                ' Passes the protection state from before the edit, not the current one.
                CheckandAllowInheritance(Directorypath, applyinheritancefinal)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirOrphandAccountwithoutpermissionSelection")
            applypermission = True
        End Try
    End Sub

    ''' <summary>
    ''' Handles the entire subtree below the path bottom-up, then the path itself, all in the
    ''' whole-rule removal mode.
    ''' </summary>
    Private Sub TraverseSearchSelectedAccountinDirectory(path As String)
        Dim parentpath As String
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        parentpath = String.Empty
        Dim subDirectory As System.IO.DirectoryInfo
        Try
            dirInfo = New System.IO.DirectoryInfo(path)
            SetStausTextnew(startpath2, path, "Removing the selected accounts...", "")
            If dirInfo.GetDirectories().Count <> 0 Then
                For Each subDirectory In dirInfo.GetDirectories()
                    parentpath = subDirectory.FullName
                    SetStausTextnew(startpath2, parentpath, "Removing the selected accounts...", "")
                    TraverseRemoveSelectedAccountinDirectory(parentpath)
                Next

                SetStausTextnew(startpath2, path, "Removing the selected accounts...", "")
                ' The path is processed after all its descendants, so children are always handled
                ' before their parent.
                Call ProcessDirectoryforRevokePermissions("RemoveOrphanedDirAccountwithoutpermissionSelection", path)

            Else
                ProcessDirectoryforRevokePermissions("RemoveOrphanedDirAccountwithoutpermissionSelection", path)

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirOrphandAccountwithoutpermissionSelectionwithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive worker for TraverseSearchSelectedAccountinDirectory. The DirectoryInfo is built
    ''' before the Try, so a bad path raises its exception into the caller's handler rather than
    ''' this one.
    ''' </summary>
    Private Sub TraverseRemoveSelectedAccountinDirectory(path As String)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        dirInfo = New System.IO.DirectoryInfo(path)
        Dim subDirectory As System.IO.DirectoryInfo
        Try
            SetStausTextnew(startpath2, path, "Removing the selected accounts...", "")
            If dirInfo.GetDirectories().Count <> 0 Then
                For Each subDirectory In dirInfo.GetDirectories()
                    SetStausTextnew(startpath2, subDirectory.FullName, "Removing the selected accounts...", "")
                    TraverseRemoveSelectedAccountinDirectory(subDirectory.FullName)
                Next

                SetStausTextnew(startpath2, path, "Removing the selected accounts...", "")
                Call ProcessDirectoryforRevokePermissions("RemoveOrphanedDirAccountwithoutpermissionSelection", path)

            Else
                ProcessDirectoryforRevokePermissions("RemoveOrphanedDirAccountwithoutpermissionSelection", path)

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveselectedDirOrphandAccountwithoutpermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of ProcessFolderPermissions, with the same field use and the same
    ''' inheritance step. It removes with RemoveAccessRule instead of RemoveAccessRuleAll.
    ''' </summary>
    Private Sub ProcessFileOrphandAccountwithoutndepermissions(Filepath As String)
        Dim objFileInfo As FileInfo
        Try
            objFileInfo = New FileInfo(Filepath)
            objFileSecurity = System.IO.File.GetAccessControl(Filepath, System.Security.AccessControl.AccessControlSections.Access)
            applypermission = False

            If objFileSecurity.AreAccessRulesProtected = True Then 'Enable the Inheritance
                applyinheritancefinal = False
            Else
                applyinheritancefinal = True

            End If
            For Each TargetADObjectAces In objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If Not TargetADObjectAces.IsInherited And OrphanedSID.Contains(TargetADObjectAces.IdentityReference.ToString) Then
                        objAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetADObjectAces.FileSystemRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                        ' RemoveAccessRule strips the given rights from rules with the same SID,
                        ' type and flags. Because the copy carries the rule's full rights, that
                        ' rule is removed. Another rule for the same SID with different flags
                        ' stays.
                        objFileSecurity.RemoveAccessRule(objAce)
                        applypermission = True
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileOrphandAccountwithoutpermissionSelection")
                    applypermission = True
                End Try
            Next
            ' The file's security object is passed back through setFilecontroller whether or not a
            ' rule was removed.
            setFilecontroller(objFileSecurity, objFileInfo)
            If applypermission = True Then
                CheckandAllowInheritance(Filepath, applyinheritancefinal)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileOrphandAccountwithoutpermissionSelection")
            applypermission = True
        End Try

    End Sub

    ''' <summary>
    ''' Processes the files of a directory before descending, then repeats for each subdirectory, so
    ''' every file in the tree is visited. A failure in one directory is caught in that call, and
    ''' its siblings are still processed.
    ''' </summary>
    Private Sub ProcessFphandAccountwithoutndepermissions(Directorypath As String)
        Dim AllFiles As String()
        Dim AllDirectories As String()
        Try
            AllFiles = IO.Directory.GetFiles(Directorypath)
            For Each filepath In AllFiles
                SetStausTextnew(startpath2, filepath, "Removing the selected accounts...", "")
                ProcessFileOrphandAccountwithoutndepermissions(filepath)
            Next

            AllDirectories = IO.Directory.GetDirectories(Directorypath)
            For Each directoryname In AllDirectories
                ProcessFphandAccountwithoutndepermissions(directoryname)
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedFileOrphandAccountwithoutpermissionSelectionwithApplySubFiles")

        End Try

    End Sub

    ''' <summary>
    ''' Same overall flow as RemoveOrphanedAccountwithoutpermissionSelection, but it removes only
    ''' the selected rights, and only for the rule types in SelectedAceTypelist. It uses the
    ''' matching set of helpers.
    ''' </summary>
    Public Sub RemoveOrphandAccountandPermissions(ApplySubDir As Boolean, ApplysubFiles As Boolean, ApplyLeafNodes As Boolean)
        Try
            ' The loop variable is the class field startpath, so it keeps the last entry after the
            ' loop ends.
            For Each startpath In SharedFolderList
                startpath2 = startpath
                SetStausTextnew(startpath2, "", "Removing the selected accounts with selected permissions...", "")
                If System.IO.Directory.Exists(startpath) Then
                    If ApplySubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectoryOrphanedAccounts", startpath, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectoryOrphanedAccounts", startpath, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyUptoNlevel Then
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectoryOrphanedAccounts", startpath, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyafterNlevel Then
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectoryOrphanedAccounts", startpath, ApplysubFiles)
                    ElseIf ApplySubDir Then
                        ' With no level mode set, the subtree is handled by the selected-rights
                        ' directory helper.
                        RemoveDirectoryOrphandAccountswithApplySubDir(startpath)
                    End If

                    If ApplysubFiles And Not ApplyafterNlevel And Not ApplyUptoNlevel And Not ApplyonNlevel And Not ApplyLeafNodes Then
                        TraverseFolderFilestoRevokeAccount("RemoveDirectoryOrphanedAccounts", startpath)
                    End If
                    ' The top-level directory is trimmed after its subfolders, using the selected
                    ' rights and rule types.
                    ProcessFolderPermissionsinOrphandAccount(startpath)
                    If ApplysubFiles Then
                        ' Every file below the top-level directory is handled here, whatever level
                        ' mode was chosen.
                        TraverseRemoveFileOrphandAccountswithApplySubDir(startpath)
                    End If

                ElseIf System.IO.File.Exists(startpath) Then
                    ' A file entry gets only its own ACL trimmed.
                    RemoveFileOrphandAccountswithApplySubDir(startpath)
                Else

                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(startpath & " not found") Then
                        ErrorDescription.Add(startpath & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, startpath & " not found", "DataCom-Permission Manager", "RemoveOrphandAccountandPermissions")

                End If
            Next
        Catch ex As Exception

            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveOrphandAccountandPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the selected rights from explicit rules of orphaned SIDs, filtered by rule type.
    ''' Rules left holding only Synchronize are then cleared in a second pass. Finally the original
    ''' inheritance state is restored if anything changed.
    ''' </summary>
    Private Sub ProcessFolderPermissionsinOrphandAccount(Directorypath As String)
        Dim objRevokeAce As FileSystemAccessRule
        Dim dirInfo As DirectoryInfo
        Try
            dirInfo = New DirectoryInfo(Directorypath)
            ' Read once per directory, so every matching rule in this ACL is trimmed by the same
            ' set of rights.
            TargetAclRights = CollectSelectedPermission()
            objDirectorySecurity = System.IO.Directory.GetAccessControl(Directorypath, System.Security.AccessControl.AccessControlSections.Access)
            applypermission = False
            If objDirectorySecurity.AreAccessRulesProtected = True Then 'Enable the Inheritance
                applyinheritancefinal = False
            Else
                applyinheritancefinal = True
            End If

            For Each TargetADObjectAces In objDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If Not TargetADObjectAces.IsInherited And OrphanedSID.Contains(TargetADObjectAces.IdentityReference.ToString) Then
                        ' The type choice is checked in order and the first match wins. For
                        ' example, a list holding both "Allow" and "Deny" trims only Allow rules.
                        ' A list with none of the three names removes nothing.
                        If SelectedAceTypelist.Contains("Allow") Then
                            If TargetADObjectAces.AccessControlType = AccessControlType.Allow Then
                                ' The copy keeps the rule's SID, flags and type but carries the
                                ' selected rights. RemoveAccessRule therefore strips only those
                                ' rights and leaves the rule's other rights in place.
                                objRevokeAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetAclRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                                objDirectorySecurity.RemoveAccessRule(objRevokeAce)
                                applypermission = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If TargetADObjectAces.AccessControlType = AccessControlType.Deny Then
                                objRevokeAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetAclRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                                objDirectorySecurity.RemoveAccessRule(objRevokeAce)
                                applypermission = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Both") Then
                            ' With "Both", rules of either type are trimmed.
                            objRevokeAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetAclRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                            objDirectorySecurity.RemoveAccessRule(objRevokeAce)
                            applypermission = True
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccounts")
                    ' A failing rule is still treated as a change, so the inheritance step runs.
                    applypermission = True
                End Try
            Next
            ' The trimmed ACL is passed to setDirectoryController before the second pass.
            setDirectoryController(objDirectorySecurity, dirInfo)
            ' The clean-up pass runs when "Both" or "Allow" is selected; a Deny-only choice skips
            ' it.
            If SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow") Then
                ' The ACL is read again from the directory instead of reusing the edited object.
                objDirectorySecurity = System.IO.Directory.GetAccessControl(Directorypath, System.Security.AccessControl.AccessControlSections.Access)
                For Each TargetADObjectAces In objDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' A rule trimmed above may be left holding only Synchronize. This pass
                    ' removes any explicit rule of an orphaned SID with exactly that right.
                    ' It runs only when Allow rules may have been
                    ' trimmed.
                    If Not TargetADObjectAces.IsInherited And OrphanedSID.Contains(TargetADObjectAces.IdentityReference.ToString) And TargetADObjectAces.FileSystemRights = FileSystemRights.Synchronize Then
                        objRevokeAce = New FileSystemAccessRule(TargetADObjectAces.IdentityReference, TargetADObjectAces.FileSystemRights, TargetADObjectAces.InheritanceFlags, TargetADObjectAces.PropagationFlags, TargetADObjectAces.AccessControlType)
                        ' RemoveAccessRuleSpecific removes only a rule that matches exactly, so
                        ' only this Synchronize-only rule goes.
                        objDirectorySecurity.RemoveAccessRuleSpecific(objRevokeAce)
                        applypermission = True
                    End If
                Next
                ' The cleaned ACL is passed to setDirectoryController a second time.
                setDirectoryController(objDirectorySecurity, dirInfo)
            End If
            If applypermission = True Then
                ' The inheritance step uses the protection state captured before the first pass.
                CheckandAllowInheritance(Directorypath, applyinheritancefinal)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccounts")
            applypermission = True
        End Try
    End Sub

End Class
