' Removes the selected rights of orphaned accounts, meaning SIDs listed in OrphanedSID, from NTFS
' directory and file ACLs. It works in two modes: a partial mode that subtracts the selected
' rights bits from each matching explicit entry, and an exact-match mode that removes an entry
' only when its rights equal the selection. It also holds the entry point that collects an
' orphaned-account report. The public methods loop over SharedFolderList and choose a traversal
' from the Apply flags; directory walks recurse and hand each folder to
' ProcessDirectoryforRevokePermissions with a task name, while file walks call a per-file remover.
' Each per-object remover reads the Access section into a shared ACL field, records whether
' inheritance was on, edits explicit entries, saves, and then calls CheckandAllowInheritance if
' anything was touched.
Imports System.IO
Imports System.Threading
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager
#Region "RemoveOrphandAccountswithApplySubDir"
    ''' <summary>
    ''' Extracting all Folders from given path
    ''' </summary>
    Private Sub RemoveDirectoryOrphandAccountswithApplySubDir(ByVal path As String)
        Dim objDir As DirectoryInfo = Nothing
        Dim strExtractedPath As String = String.Empty
        Try
            objDir = New DirectoryInfo(path)
            ' statusRootPath stays the top-level entry, so status lines show both the root being
            ' processed and the folder currently reached.
            SetStausTextnew(statusRootPath, path, "Removing the selected accounts with selected permissions...", "")
            ' Both branches end with the same call on path; the test only decides whether the
            ' subfolders are walked first. The walk is post-order, so for A containing B
            ' containing C, the order is C, B, A.
            If objDir.GetDirectories.Count <> 0 Then
                For Each oDir As DirectoryInfo In objDir.GetDirectories
                    strExtractedPath = oDir.FullName
                    SetStausTextnew(statusRootPath, strExtractedPath, "Removing the selected accounts with selected permissions...", "")
                    ' Each child call has its own Try, so a failure deep in one branch is logged
                    ' there and the remaining siblings are still walked.
                    TraverseRemoveDirectoryOrphandAccountswithApplySubDir(strExtractedPath)
                Next
                ' The task name string selects the partial-removal behaviour in
                ' ProcessDirectoryforRevokePermissions. The exact-match walk below passes a
                ' different name.
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccounts", path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccounts", path)
            End If
        Catch ex As Exception
            ' Any exception here, for example GetDirectories being denied on the root, skips the
            ' root's own processing. It is recorded in the shared error state rather than
            ' rethrown.
            IsErrorFreeStatus = False
            ' ErrorDescription collects distinct messages only; a repeated failure with the same
            ' text adds nothing new but is still logged each time.
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccountswithApplySubDir")
        End Try
    End Sub
    ''' <summary>
    ''' Applying Security to the sub directory
    ''' </summary>
    ''' <param name="SharedFolders"></param>
    Private Sub TraverseRemoveDirectoryOrphandAccountswithApplySubDir(ByVal SharedFolders As String)
        Dim objDir As DirectoryInfo = Nothing
        Try
            objDir = New DirectoryInfo(SharedFolders)
            SetStausTextnew(statusRootPath, SharedFolders, "Removing the selected accounts with selected permissions...", "")
            ' Same post-order shape as the caller: children are recursed first and this folder is
            ' processed last.
            If objDir.GetDirectories.Count <> 0 Then
                For Each oDir As DirectoryInfo In objDir.GetDirectories
                    SetStausTextnew(statusRootPath, oDir.FullName, "Removing the selected accounts with selected permissions...", "")
                    TraverseRemoveDirectoryOrphandAccountswithApplySubDir(oDir.FullName)
                Next
                ' The status is reset to this folder after the children have moved it deeper, so
                ' the display matches the folder about to be processed.
                SetStausTextnew(statusRootPath, SharedFolders, "Removing the selected accounts with selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccounts", SharedFolders)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccounts", SharedFolders)
            End If
        Catch ex As Exception
            ' A failure here is absorbed inside this recursion level, so the parent's loop moves
            ' on to the next sibling and the parent is still processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectoryOrphandAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Removing Orphandaccount for the given folders and subdirectories
    ''' </summary>
    ''' <param name="FileName"></param>
    Private Sub RemoveFileOrphandAccountswithApplySubDir(ByVal FileName As String)
        ' Holds the rule built for each removal; it is local here, while the exact-match methods
        ' use the shared targetRule field.
        Dim _Rule3 As FileSystemAccessRule
        Try
            Dim MyFile As New System.IO.FileInfo(FileName)
            ' The selection is recomputed for every file, so each file in a walk uses the current
            ' selection.
            selectedPermissionRights = CollectSelectedPermission()
            ' Only the Access section is read and later written, so owner and audit settings are
            ' not part of this edit.
            currentFileAcl = File.GetAccessControl(FileName, AccessControlSections.Access)
            blnRecheckInheritance = False
            ' This is captured before any change. blnInheritanceEnabled is True when the object still inherits
            ' rules from its parent, and this original state is what gets passed on after the
            ' save.
            If currentFileAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            ' Passing True, False returns explicit entries only, with identities as
            ' SecurityIdentifier. The SID string from ToString is therefore what must match the
            ' OrphanedSID entries. The loop walks the returned collection, so removals on the ACL
            ' do not disturb it.
            For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False And OrphanedSID.Contains(existingRule.IdentityReference.ToString) Then
                        ' This ElseIf chain checks Allow, then Deny, then Both, and only the first
                        ' string found applies. For example, a list holding both "Allow" and
                        ' "Deny" strips only Allow entries.
                        If SelectedAceTypelist.Contains("Allow") Then
                            If existingRule.AccessControlType = AccessControlType.Allow Then
                                ' The rule copies identity, flags and type from the entry and
                                ' swaps in selectedPermissionRights as rights. RemoveAccessRule then strips just those
                                ' rights bits from matching entries and keeps the rest. Example:
                                ' an entry with Modify and selectedPermissionRights = Write is left holding Modify minus
                                ' the Write bits.
                                _Rule3 = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFileAcl.RemoveAccessRule(_Rule3)
                                blnRecheckInheritance = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If existingRule.AccessControlType = AccessControlType.Deny Then
                                _Rule3 = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFileAcl.RemoveAccessRule(_Rule3)
                                blnRecheckInheritance = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Both") Then
                            ' With "Both" no type filter applies; the entry's own type is copied,
                            ' so Allow and Deny entries alike lose the selected bits.
                            _Rule3 = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFileAcl.RemoveAccessRule(_Rule3)
                            blnRecheckInheritance = True
                        End If
                    End If
                Catch ex As Exception
                    ' This inner Try keeps one bad entry from ending the loop; the remaining
                    ' entries of the same file are still examined.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccounts")
                    ' A failed entry still sets blnRecheckInheritance, so the inheritance step below runs even when
                    ' nothing was removed.
                    blnRecheckInheritance = True
                End Try
            Next
            ' The ACL is saved even when no entry matched, and before the Synchronize pass, which
            ' re-reads from the file.
            setFilecontroller(currentFileAcl, MyFile)
            ' The Synchronize cleanup runs only for the Allow and Both selections; a Deny-only
            ' selection saves once and goes straight to the inheritance step.
            If SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow") Then
                ' The ACL is read again from the file so that this pass sees the entries as they
                ' stand after the first save.
                currentFileAcl = File.GetAccessControl(FileName, AccessControlSections.Access)
                For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' Stripping rights can leave an entry holding only Synchronize. This pass
                    ' removes any explicit entry of an orphaned SID whose rights are exactly
                    ' Synchronize.
                    If existingRule.IsInherited = False And OrphanedSID.Contains(existingRule.IdentityReference.ToString) And existingRule.FileSystemRights = FileSystemRights.Synchronize Then
                        ' The rule uses the entry's own rights, which are exactly Synchronize
                        ' here, so RemoveAccessRule takes away that last bit and the entry
                        ' disappears.
                        _Rule3 = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                        currentFileAcl.RemoveAccessRule(_Rule3)
                        blnRecheckInheritance = True
                    End If
                Next
                setFilecontroller(currentFileAcl, MyFile)
            End If
            ' The inheritance step runs only if an entry was edited or an entry failed. It
            ' receives the protection state captured before any change, not the state after the
            ' saves.
            If blnRecheckInheritance Then
                CheckandAllowInheritance(FileName, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' An outer failure, such as GetAccessControl being denied, skips both saves and the
            ' inheritance step for this file.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccounts")
            ' The shared flag is left True after an outer failure; this method does not act on it
            ' again.
            blnRecheckInheritance = True
        End Try
    End Sub
    ''' <summary>
    ''' Walks every file below strSharedfolders at any depth and runs the partial remover on each
    ''' one; folders' own ACLs are not touched here.
    ''' </summary>
    Private Sub TraverseRemoveFileOrphandAccountswithApplySubDir(ByVal strSharedfolders As String)
        Try
            Dim files() As String = Nothing
            Dim strFile As String = Nothing
            Dim directories() As String = Nothing
            Dim strDirectory As String = Nothing
            ' Files are listed before subfolders. If GetFiles fails, for example access denied,
            ' neither this folder's files nor any of its subfolders are visited.
            files = Directory.GetFiles(strSharedfolders)
            ' First, process all the files directly under this folder
            For Each strFile In files
                SetStausTextnew(statusRootPath, strFile, "Removing the selected accounts with selected permissions...", "")
                ' The per-file remover catches its own errors, so one failing file does not stop
                ' the rest of this folder.
                RemoveFileOrphandAccountswithApplySubDir(strFile)
            Next strFile
            ' Now find all the subdirectories under this directory.
            directories = Directory.GetDirectories(strSharedfolders)
            For Each strDirectory In directories
                ' Each recursive call has its own Try, so a subfolder that cannot be listed is
                ' logged and its siblings are still walked.
                TraverseRemoveFileOrphandAccountswithApplySubDir(strDirectory)
            Next strDirectory
        Catch ex As Exception
            ' Reached mainly when GetFiles or GetDirectories fails for this folder; files already
            ' processed keep their changes.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccountswithApplySubFiles")
        End Try
    End Sub
#End Region
#Region "RemoveOrphandAccountwithExactPermission"
    ''' <summary>
    ''' Removing an orphand account with exact permission for the given path
    ''' </summary>
    ''' <param name="ApplysubDir"></param>
    ''' <param name="ApplysubFiles"></param>
    ''' <param name="ApplyLeafNodes"></param>
    ''' <remarks></remarks>
    Public Sub RemoveOrphandAccountwithExactPermission(ByVal ApplysubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        ' Exact-match entry point: each SharedFolderList entry is handled as a directory, a single
        ' file or a missing path, in that order of checks.
        Try

            ' currentSharedPath and statusRootPath are set per entry. statusRootPath stays the top-level path shown in every status
            ' update from the nested calls.
            For Each Folders As String In SharedFolderList
                currentSharedPath = Folders
                statusRootPath = currentSharedPath
                SetStausTextnew(statusRootPath, "", "Removing the selected accounts with the selected permissions...", "")
                ' A path that is a directory takes this branch even if a file check would also
                ' succeed; File.Exists is tried only for non-directories.
                If Directory.Exists(currentSharedPath) Then
                    ' Subfolder work needs ApplysubDir. The level options are then checked in a
                    ' fixed priority: leaf nodes, on level N, up to level N, after level N, and
                    ' finally the plain full walk. For example, ApplysubDir with both
                    ' ApplyLeafNodes and ApplyonNlevel set runs only the leaf-node traversal.
                    If ApplysubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectoryOrphanedAccountswithExactMatch", currentSharedPath, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectoryOrphanedAccountswithExactMatch", currentSharedPath, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyUptoNlevel Then
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectoryOrphanedAccountswithExactMatch", currentSharedPath, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyafterNlevel Then
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectoryOrphanedAccountswithExactMatch", currentSharedPath, ApplysubFiles)
                    ElseIf ApplysubDir Then
                        ' The plain walk processes every subfolder and the root itself through
                        ' ProcessDirectoryforRevokePermissions.
                        RemoveDirectoryOrphandAccountswithApplySubDirwithExactMatch(currentSharedPath)
                    End If

                    ' Only when no level option is set is the root also passed to
                    ' ProcessDirectoryforRevokePermissions with ApplysubFiles, whether or not
                    ' ApplysubDir was set.
                    If ApplysubFiles And Not ApplyafterNlevel And Not ApplyUptoNlevel And Not ApplyonNlevel And Not ApplyLeafNodes Then
                        ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", currentSharedPath)
                    End If
                    ' The root folder's own ACL always gets the exact-match removal, after any
                    ' subfolder work.
                    RemoveDirectoryOrphandAccountwithExactPermission(currentSharedPath)
                    If ApplysubFiles Then
                        ' This file walk covers every file at every depth below the root and is
                        ' not limited by the level options. A level traversal that already
                        ' received ApplysubFiles can therefore be followed by this full file pass.
                        RemoveFileOrphandAccountswithApplySubFileswithExactMatch(currentSharedPath)
                    End If
                ElseIf System.IO.File.Exists(currentSharedPath) Then
                    ' A plain file entry receives only the exact-match file removal; the Apply
                    ' flags do not affect it.
                    RemoveFileOrphandAccountwithExactPermission(currentSharedPath)
                Else
                    ' A missing path is recorded, and the loop continues with the next entry.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(currentSharedPath & " not found") Then
                        ErrorDescription.Add(currentSharedPath & " not found")
                    End If
                    WriteToLog(Err.Number, currentSharedPath & " not found", "DataCom-Permission Manager", "RemoveOrphandAccountwithExactPermission")
                End If
            Next
        Catch ex As Exception
            ' Only an exception that escapes the per-entry calls lands here. It ends the loop, so
            ' the remaining SharedFolderList entries are not processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveOrphandAccountwithExactPermission")
        End Try
    End Sub
    ''' <summary>
    ''' Remove an orphand account with exact permission without applysubdirectory and it's files
    ''' </summary>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectoryOrphandAccountwithExactPermission(ByVal path As String)
        ' Directory version of the exact-match remover. It follows the same read, edit, save and
        ' inheritance order as the file versions, but writes through setDirectoryController.
        Try
            Dim MybyDirectoryrules As DirectoryInfo
            MybyDirectoryrules = New DirectoryInfo(path)
            selectedPermissionRights = CollectSelectedPermission()
            currentFolderAcl = Directory.GetAccessControl(path, AccessControlSections.Access)
            blnRecheckInheritance = False
            ' The protection state is captured before editing; True from AreAccessRulesProtected
            ' means inheritance was already off.
            If currentFolderAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            ' Only explicit entries are returned, so inherited entries of an orphaned SID stay;
            ' they can only change through the parent or the inheritance step.
            For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False And OrphanedSID.Contains(existingRule.IdentityReference.ToString) Then
                        ' Here "Both" is checked first, unlike the partial file remover. A list
                        ' holding "Both" therefore always matches entries of either type.
                        If SelectedAceTypelist.Contains("Both") Then
                            ' RemoveSpecific removes an entry only when identity, type, flags and
                            ' rights all match, so only entries whose rights equal selectedPermissionRights exactly are
                            ' removed. Example: selectedPermissionRights = ReadAndExecute removes an entry with
                            ' ReadAndExecute but leaves one with Modify untouched.
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFolderAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                            blnRecheckInheritance = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            ' The entry's type is tested before building the rule, so with the
                            ' Allow selection a Deny entry of the same SID is skipped entirely.
                            If existingRule.AccessControlType = AccessControlType.Allow Then
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFolderAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                                blnRecheckInheritance = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If existingRule.AccessControlType = AccessControlType.Deny Then
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFolderAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                                blnRecheckInheritance = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' One failing entry is logged and the loop continues. The recheck flag is set
                    ' so the inheritance step still runs for this folder.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccountswithExactMatch")
                    blnRecheckInheritance = True
                End Try
            Next
            ' The edited ACL is saved whether or not any entry matched. No Synchronize pass
            ' follows, because RemoveSpecific either removes a whole entry or leaves it unchanged.
            setDirectoryController(currentFolderAcl, MybyDirectoryrules)

            If blnRecheckInheritance Then
                ' The original protection state is passed on, so the inheritance step works from
                ' how the folder was before this edit.
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' A failure before or during the save skips the inheritance step for this folder.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccountswithExactMatch")
            blnRecheckInheritance = True
        End Try
    End Sub
    ''' <summary>
    ''' Remove the orphand account with Apply sub Dir and exact match
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectoryOrphandAccountswithApplySubDirwithExactMatch(ByVal Path As String)
        ' Same post-order walk as the partial-mode directory walk, but it passes the exact-match
        ' task name, so ProcessDirectoryforRevokePermissions applies exact matching to every
        ' folder.
        Try
            Dim MybyDirectoryrules As DirectoryInfo = Nothing
            Dim strExtractedPath As String = String.Empty
            MybyDirectoryrules = New DirectoryInfo(Path)
            SetStausTextnew(statusRootPath, Path, "Removing the selected accounts with the selected permissions...", "")
            If MybyDirectoryrules.GetDirectories.Count <> 0 Then
                For Each oDir As DirectoryInfo In MybyDirectoryrules.GetDirectories
                    strExtractedPath = oDir.FullName
                    SetStausTextnew(statusRootPath, strExtractedPath, "Removing the selected accounts with the selected permissions...", "")
                    TraverseRemoveDirectoryOrphandAccountswithApplySubDirwithExactMatch(strExtractedPath)
                Next
                ' The status is pointed back at the root after the subfolders have moved it
                ' deeper.
                SetStausTextnew(statusRootPath, Path, "Removing the selected accounts with the selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", Path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", Path)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryOrphandAccountswithExactMatchwithApplySubDir")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive helper for the exact-match walk: each subfolder's subtree is finished before the
    ''' subfolder itself is processed.
    ''' </summary>
    Private Sub TraverseRemoveDirectoryOrphandAccountswithApplySubDirwithExactMatch(ByVal SharedFolders As String)
        Dim objDir As DirectoryInfo = Nothing
        Try
            objDir = New DirectoryInfo(SharedFolders)
            SetStausTextnew(statusRootPath, SharedFolders, "Removing the selected accounts with the selected permissions...", "")
            If objDir.GetDirectories.Count <> 0 Then
                For Each oDir As DirectoryInfo In objDir.GetDirectories
                    SetStausTextnew(statusRootPath, oDir.FullName, "Removing the selected accounts with the selected permissions...", "")
                    TraverseRemoveDirectoryOrphandAccountswithApplySubDirwithExactMatch(oDir.FullName)
                Next
                SetStausTextnew(statusRootPath, SharedFolders, "Removing the selected accounts with the selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", SharedFolders)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", SharedFolders)
            End If
        Catch ex As Exception
            ' A failure is absorbed at this level, so the caller's loop continues with the next
            ' sibling folder.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectoryOrphandAccountswithExactMatch")
        End Try
    End Sub
    ''' <summary>
    ''' Exact-match remover for one file. An orphaned SID's explicit entry is removed only when its
    ''' rights equal selectedPermissionRights and its type passes the selection.
    ''' </summary>
    Private Sub RemoveFileOrphandAccountwithExactPermission(ByVal FileName As String)
        Try
            Dim MyFile As New System.IO.FileInfo(FileName)
            selectedPermissionRights = CollectSelectedPermission()
            ' The shared currentFileAcl is overwritten on every call, so it holds only the file
            ' currently being edited.
            currentFileAcl = File.GetAccessControl(FileName, AccessControlSections.Access)
            blnRecheckInheritance = False
            If currentFileAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False And OrphanedSID.Contains(existingRule.IdentityReference.ToString) Then
                        ' The order is Both, then Allow, then Deny, matching the directory
                        ' exact-match remover. The first string found in SelectedAceTypelist
                        ' decides which entries qualify.
                        If SelectedAceTypelist.Contains("Both") Then
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            ' A mismatch in rights leaves the entry untouched. For example, a
                            ' selection of Read leaves an entry granting ReadAndExecute exactly as
                            ' it was.
                            currentFileAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                            blnRecheckInheritance = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If existingRule.AccessControlType = AccessControlType.Allow Then
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFileAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                                blnRecheckInheritance = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If existingRule.AccessControlType = AccessControlType.Deny Then
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFileAcl.ModifyAccessRule(AccessControlModification.RemoveSpecific, targetRule, True)
                                blnRecheckInheritance = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(Err.Description) Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccountswithExactMatch")
                    blnRecheckInheritance = True
                End Try
            Next
            ' The file is saved once, after all entries have been examined, including the case
            ' where nothing matched.
            setFilecontroller(currentFileAcl, MyFile)
            ' The inheritance step runs only if an entry was targeted or an entry failed;
            ' otherwise the file is left as saved.
            If blnRecheckInheritance Then
                CheckandAllowInheritance(FileName, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccountswithExactMatch")
            blnRecheckInheritance = True
        End Try
    End Sub
    ''' <summary>
    ''' Recursive file walk for exact matching: files directly in the folder first, then each
    ''' subfolder. Folder ACLs are not edited here.
    ''' </summary>
    Private Sub RemoveFileOrphandAccountswithApplySubFileswithExactMatch(ByVal strSharedfolders As String)
        Try
            Dim files() As String = Nothing
            Dim strFile As String = Nothing
            Dim directories() As String = Nothing
            Dim strDirectory As String = Nothing
            ' If listing files fails, this folder's subfolders are not reached either, because
            ' they are listed afterwards.
            files = Directory.GetFiles(strSharedfolders)
            ' First, process all the files directly under this folder
            For Each strFile In files
                SetStausTextnew(statusRootPath, strFile, "Removing the selected accounts with the selected permissions...", "")
                RemoveFileOrphandAccountwithExactPermission(strFile)
            Next strFile
            ' Now find all the subdirectories under this directory.
            directories = Directory.GetDirectories(strSharedfolders)
            For Each strDirectory In directories
                ' Each recursive call catches its own errors, so one unreadable subfolder does not
                ' stop its siblings.
                RemoveFileOrphandAccountswithApplySubFileswithExactMatch(strDirectory)
            Next strDirectory
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileOrphandAccountswithExactMatchwithApplySubFiles")
        End Try
    End Sub
#End Region
#Region "SearchOrphanedAccountpathPermissions"
    ''' <summary>
    ''' To find out the orphand account permissions for the given path
    ''' </summary>
    ''' <param name="strTaskName"></param>
    ''' <param name="ApplySubDir"></param>
    Public Sub SearchOrphanedAccountpathPermissions(ByVal strTaskName As String, ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)

        ' Collects the orphaned-account report instead of changing ACLs; ZapDataTable runs once
        ' before the loop, not once per entry.
        Try
            ZapDataTable()
            For Each Folders As String In SharedFolderList
                currentSharedPath = Folders
                statusRootPath = currentSharedPath
                SetStausTextnew(statusRootPath, "", "Collecting permissions report...", "")
                If Directory.Exists(currentSharedPath) Then
                    ' Unlike the exact-match removal, the level options here apply without
                    ' ApplySubDir. ApplySubDir alone selects the full subfolder walk only when no
                    ' level option is set.
                    If ApplyLeafNodes Then
                        TraverseDirstoCollectRevokeAccountfromLeafNodes(currentSharedPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyonNlevel Then
                        TraverseSharetoNthleveltoCollectRevokeAccounts(currentSharedPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyUptoNlevel Then
                        TraverseShareforSpecificleveltoCollectRevokeAccount(currentSharedPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyafterNlevel Then
                        TraverseSharesAfterNthleveltoCollectRevokeAccount(currentSharedPath, strTaskName, ApplysubFiles)
                    ElseIf ApplySubDir Then
                        ProcessOrphanedAccountDirPermissionswithSubdir(currentSharedPath)
                    End If

                    ' Files are gathered with TraverseFilestoRevokeAccount when no level option is
                    ' set; otherwise ProcessOrphanedAccountFilePermissionswithSubfiles is used.
                    If ApplysubFiles And Not ApplyafterNlevel And Not ApplyUptoNlevel And Not ApplyonNlevel And Not ApplyLeafNodes Then
                        TraverseFilestoRevokeAccount(currentSharedPath, strTaskName)
                    ElseIf ApplysubFiles Then
                        ProcessOrphanedAccountFilePermissionswithSubfiles(currentSharedPath)
                    End If
                    ' The root folder's own entries are collected last, after its subfolders and
                    ' files.
                    ProcessOrphanedAccountDirPermission(currentSharedPath)
                ElseIf System.IO.File.Exists(currentSharedPath) Then
                    ProcessOrphanedAccountFilePermission(currentSharedPath)
                Else
                    IsErrorFreeStatus = False
                    ' Here the not-found message is added without the Contains check used
                    ' elsewhere, so a path listed twice yields two identical entries.
                    ErrorDescription.Add(currentSharedPath & " not found")
                    WriteToLog(Err.Number, currentSharedPath & " not found", "DataCom-Permission Manager", "SearchOrphanedAccountpathPermissions")
                End If
            Next
        Catch ex As Exception
            ' An exception escaping the per-entry calls ends the loop, so the report lacks every
            ' later SharedFolderList entry.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchOrphanedAccountpathPermissions")
        End Try
    End Sub
#End Region
End Class
