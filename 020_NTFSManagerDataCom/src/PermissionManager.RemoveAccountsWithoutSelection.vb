' Removes explicit access entries from NTFS folders and files in three ways: entries of the
' accounts listed in SelectedAccounts, every explicit entry, or the rights returned by
' CollectSelectedPermission filtered by Allow/Deny type. Each tree routine walks subfolders
' recursively, children before parents, and passes each folder to
' ProcessDirectoryforRevokePermissions with a mode string; three of these strings match the names
' of per-item routines here. Each per-item routine follows the same sequence: read the Access
' section, record whether inheritance was on, edit the rules in memory, pass the ACL to
' setFilecontroller or setDirectoryController, then call CheckandAllowInheritance if anything
' changed or failed. The routines share class fields (currentFileAcl, currentFolderAcl,
' targetRule, currentAccountSid, the two inheritance flags), so they must run one at a time. No
' error is thrown out: each one clears IsErrorFreeStatus, adds its message to ErrorDescription
' once, and is written to the log.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class PermissionManager

    ''' <summary>
    ''' Entry point for removing the selected accounts across a whole tree. Only folders are
    ''' enumerated here, through GetDirectories. Files are never listed by this walk.
    ''' </summary>
    Private Sub RemoveselectedDirAccountwithoutpermissionSelectionwithApplySubDir(ByVal strDirPath As String)
        Dim rootDir As DirectoryInfo = Nothing
        Dim subDirName As String = String.Empty
        Try
            rootDir = New DirectoryInfo(strDirPath)

            SetStausTextnew(statusRootPath, strDirPath, "Removing the selected accounts...", "")
            ' Both branches end with the same ProcessDirectoryforRevokePermissions call. A
            ' non-empty listing only adds the walk and a status reset. Example: a root with
            ' children A and B is handled in the order A's subtree, B's subtree, then the root.
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    subDirName = dir.FullName

                    SetStausTextnew(statusRootPath, subDirName, "Removing the selected accounts...", "")
                    TraverseRemoveselectedDirAccountwithoutpermissionSelection(subDirName)
                Next
                ' The last recursive call leaves the status on a deeper path, so it is pointed
                ' back at the root before the root itself is processed.
                SetStausTextnew(statusRootPath, strDirPath, "Removing the selected accounts...", "")
                ProcessDirectoryforRevokePermissions("RemoveselectedDirAccountwithoutpermissionSelection", strDirPath)
            Else
                ProcessDirectoryforRevokePermissions("RemoveselectedDirAccountwithoutpermissionSelection", strDirPath)
            End If
        Catch ex As Exception
            ' A failure in this Try, such as a missing root or a denied listing, ends the whole
            ' call. The remaining siblings and the root itself are not processed.
            IsErrorFreeStatus = False
            ' Inside a Catch, VB fills Err from the caught exception, so Err.Description is ex's
            ' message. The Contains check keeps one copy of a message however many folders raise
            ' it.
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelectionwithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive step of the folder walk: children first, then this folder. An error is recorded
    ''' and the walk moves on to the next sibling. If listing this folder's subfolders fails, the
    ''' folder's own entries are left unchanged, because ProcessDirectoryforRevokePermissions sits inside the same Try.
    ''' </summary>
    Private Sub TraverseRemoveselectedDirAccountwithoutpermissionSelection(ByVal subDirName As String)
        Dim rootDir As DirectoryInfo = Nothing
        ' The DirectoryInfo is built outside the Try, so an invalid path throws to the caller's
        ' Catch. That ends the caller's sibling loop and skips the caller's own folder.
        rootDir = New DirectoryInfo(subDirName)
        Try
            SetStausTextnew(statusRootPath, subDirName, "Removing the selected accounts...", "")
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    SetStausTextnew(statusRootPath, dir.FullName, "Removing the selected accounts...", "")
                    TraverseRemoveselectedDirAccountwithoutpermissionSelection(dir.FullName)
                Next
                SetStausTextnew(statusRootPath, subDirName, "Removing the selected accounts...", "")

                ProcessDirectoryforRevokePermissions("RemoveselectedDirAccountwithoutpermissionSelection", subDirName)
            Else
                ProcessDirectoryforRevokePermissions("RemoveselectedDirAccountwithoutpermissionSelection", subDirName)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveselectedDirAccountwithoutpermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Removes, from one file, every explicit entry whose SID matches an account in
    ''' SelectedAccounts, whatever rights it holds. The ACL, SID and rule live in class fields, not
    ''' locals.
    ''' </summary>
    Private Sub RemoveselectedfileAccountwithoutpermissionSelection(ByVal filePath As String)
        Dim ffileInfo As FileInfo
        Dim AccountorGroupName As String
        Try
            ffileInfo = New FileInfo(filePath)
            ' Only the Access section (the DACL) is read, so owner and audit data are not in the
            ' object later passed to setFilecontroller.
            currentFileAcl = File.GetAccessControl(filePath, AccessControlSections.Access)

            ' blnRecheckInheritance starts False and turns True once any entry is removed or
            ' fails. blnInheritanceEnabled keeps the state from before any edit, where protected
            ' rules mean inheritance is off.
            blnRecheckInheritance = False
            If currentFileAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If

            'Get Current User or Group SID Value
            For Each AccountorGroupName In SelectedAccounts
                ' An empty SID string means the name did not resolve for this path. That account
                ' is then skipped without any error being recorded here.
                currentAccountSid = GetSidValue(AccountorGroupName, filePath)
                If currentAccountSid <> String.Empty Then
                    'Match the Access Rule for the File and Remove it
                    For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try

                            ' The comparison ignores case. Example: if one selected name resolves
                            ' to a SID that owns both an Allow entry and a Deny entry, both are
                            ' removed, each through its own rebuilt rule.
                            If existingRule.IsInherited = False And String.Equals(currentAccountSid, existingRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' The rule is rebuilt from the entry's own rights, flags and type,
                                ' so RemoveAccessRule targets that entry as it stands.
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFileAcl.RemoveAccessRule(targetRule)
                                blnRecheckInheritance = True
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileAccountwithoutpermissionSelection")
                            ' A failed entry still marks the file as changed, so CheckandAllowInheritance is still
                            ' called below.
                            blnRecheckInheritance = True
                        End Try
                    Next
                End If
            Next

            ' This runs even when nothing matched, so setFilecontroller always receives the ACL.
            ' Edits to a FileSecurity object stay in memory until they are applied to the file.
            setFilecontroller(currentFileAcl, ffileInfo)

            ' The recheck receives the protection state captured before the edits. It is skipped
            ' only when no entry was removed and none failed.
            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(filePath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' Failures reading the ACL or inside setFilecontroller land here, and
            ' CheckandAllowInheritance is then not called for this file.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedfileAccountwithoutpermissionSelection")
            blnRecheckInheritance = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes every explicit entry on one folder, for any account. RemoveAccessRuleAll matches
    ''' only on identity and Allow/Deny type, ignoring rights and flags. One call therefore clears
    ''' all of that identity's explicit entries of that type, and later iterations for the same
    ''' identity find nothing left.
    ''' </summary>
    Private Sub RemoveallDirAccountwithoutpermissionSelection(ByVal strDirPath As String)
        Dim objDirInfo As DirectoryInfo
        Try
            objDirInfo = New DirectoryInfo(strDirPath)
            currentFolderAcl = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)

            blnRecheckInheritance = False
            If currentFolderAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False Then
                        ' The three raw rights values tested here get a rule that carries
                        ' FullControl instead of their own value; all other values are used as
                        ' read. Because RemoveAccessRuleAll ignores rights, both branches clear
                        ' the same entries.
                        If existingRule.FileSystemRights <> 268435456 And existingRule.FileSystemRights <> -536805376 And existingRule.FileSystemRights <> -1610612736 Then
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFolderAcl.RemoveAccessRuleAll(targetRule)
                            blnRecheckInheritance = True
                        Else
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, FileSystemRights.FullControl, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFolderAcl.RemoveAccessRuleAll(targetRule)
                            blnRecheckInheritance = True
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelection")
                    ' A failed entry still counts as a change, so inheritance is rechecked for
                    ' this folder.
                    blnRecheckInheritance = True
                End Try
            Next
            ' Until this call, only the in-memory copy of the folder's ACL has changed.
            setDirectoryController(currentFolderAcl, objDirInfo)

            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(strDirPath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelection")
            blnRecheckInheritance = True
        End Try

    End Sub
    ''' <summary>
    ''' Tree entry point for removing all explicit entries. Subfolders go through
    ''' TraverseSubDirpath, children before parents, and the root is last. The mode string matches
    ''' the name of the folder routine above.
    ''' </summary>
    Private Sub RemoveallDirAccountwithoutpermissionSelectionwithApplySubDirs(ByVal strDirPath As String)
        Dim rootDir As DirectoryInfo = Nothing
        Dim subDirName As String = String.Empty
        Try
            rootDir = New DirectoryInfo(strDirPath)

            SetStausTextnew(statusRootPath, strDirPath, "Removing all existing explicit accounts...", "")
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    SetStausTextnew(statusRootPath, subDirName, "Removing all existing explicit accounts...", "")
                    subDirName = dir.FullName
                    TraverseSubDirpath(subDirName)
                Next
                SetStausTextnew(statusRootPath, strDirPath, "Removing all existing explicit accounts...", "")
                ProcessDirectoryforRevokePermissions("RemoveallDirAccountwithoutpermissionSelection", strDirPath)
            Else
                ProcessDirectoryforRevokePermissions("RemoveallDirAccountwithoutpermissionSelection", strDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallDirAccountwithoutpermissionSelectionwithApplySubDirs")
        End Try
    End Sub
    ''' <summary>
    ''' Same post-order walk as the selected-accounts traversal. A listing failure caught here
    ''' leaves this folder unprocessed, but the parent's loop goes on to the next sibling.
    ''' </summary>
    Private Sub TraverseSubDirpath(ByVal strTraverseDirPath As String)
        Dim rootDir As DirectoryInfo = Nothing
        Try
            rootDir = New DirectoryInfo(strTraverseDirPath)
            SetStausTextnew(statusRootPath, strTraverseDirPath, "Removing all existing explicit accounts...", "")
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    SetStausTextnew(statusRootPath, dir.FullName, "Removing all existing explicit accounts...", "")
                    TraverseSubDirpath(dir.FullName)
                Next
                SetStausTextnew(statusRootPath, strTraverseDirPath, "Removing all existing explicit accounts...", "")
                ProcessDirectoryforRevokePermissions("RemoveallDirAccountwithoutpermissionSelection", strTraverseDirPath)
            Else
                ProcessDirectoryforRevokePermissions("RemoveallDirAccountwithoutpermissionSelection", strTraverseDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSubDirpath")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of the all-entries folder routine, but it uses RemoveAccessRule. That call
    ''' removes only the rights named in targetRule from entries with matching identity, type and
    ''' flags, instead of deleting all of an identity's entries of one type.
    ''' </summary>
    Private Sub RemoveallFileAccountwithoutpermissionSelection(ByVal filePath As String)
        Dim ffileInfo As FileInfo
        Try
            ffileInfo = New FileInfo(filePath)
            currentFileAcl = File.GetAccessControl(filePath, AccessControlSections.Access)
            blnRecheckInheritance = False
            If currentFileAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False Then
                        If existingRule.FileSystemRights <> 268435456 And existingRule.FileSystemRights <> -536805376 And existingRule.FileSystemRights <> -1610612736 Then
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFileAcl.RemoveAccessRule(targetRule)
                            blnRecheckInheritance = True
                        Else
                            ' For the three special raw values, the removal is requested in terms
                            ' of FullControl rather than the stored value.
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, FileSystemRights.FullControl, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFileAcl.RemoveAccessRule(targetRule)
                            blnRecheckInheritance = True
                        End If
                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelection")
                    blnRecheckInheritance = True
                End Try
            Next
            ' As with folders, the edits reach the file only through setFilecontroller. A throw
            ' there goes to the outer Catch and skips the inheritance recheck.
            setFilecontroller(currentFileAcl, ffileInfo)

            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(filePath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelection")
            blnRecheckInheritance = True
        End Try
    End Sub

    ''' <summary>
    ''' Takes the rights chosen by CollectSelectedPermission away from every explicit entry on one
    ''' folder, for any account, filtered by the Allow/Deny choice in SelectedAceTypelist.
    ''' </summary>
    Private Sub RemoveDirectoryAllAccounts(ByVal strDirPath As String)
        Dim objDirInfo As DirectoryInfo
        Try
            objDirInfo = New DirectoryInfo(strDirPath)
            ' This class field is set once per folder and reused for every entry below, and for
            ' every folder of a tree walk, since each folder calls this again.
            selectedPermissionRights = CollectSelectedPermission()
            currentFolderAcl = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)

            blnRecheckInheritance = False
            If currentFolderAcl.AreAccessRulesProtected Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If existingRule.IsInherited = False Then
                        ' The list is tested in a fixed order: "Both", then "Allow", then "Deny".
                        ' Example: a list holding "Allow" and "Deny" but not "Both" reduces only
                        ' Allow entries, because the ElseIf stops at the first match.
                        If SelectedAceTypelist.Contains("Both") Then
                            ' RemoveAccessRule takes away only the selected rights in selectedPermissionRights. An entry
                            ' holding more than that keeps the rest.
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            currentFolderAcl.RemoveAccessRule(targetRule)
                            blnRecheckInheritance = True
                        ElseIf SelectedAceTypelist.Contains("Allow") Then
                            If existingRule.AccessControlType = AccessControlType.Allow Then
                                ' targetRule keeps the entry's own type and flags and carries only
                                ' the selected rights, so RemoveAccessRule reduces just this kind
                                ' of entry.
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFolderAcl.RemoveAccessRule(targetRule)
                                blnRecheckInheritance = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") Then
                            If existingRule.AccessControlType = AccessControlType.Deny Then
                                targetRule = New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                currentFolderAcl.RemoveAccessRule(targetRule)
                                blnRecheckInheritance = True
                            End If
                        End If

                    End If
                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccounts")
                    blnRecheckInheritance = True
                End Try
            Next

            ' The first write is followed by a second pass only when Allow entries may have been
            ' reduced. Deny-only runs skip it.
            setDirectoryController(currentFolderAcl, objDirInfo)
            If SelectedAceTypelist.Contains("Both") Or SelectedAceTypelist.Contains("Allow") Then
                ' The ACL is read again after setDirectoryController, so the second pass sees the
                ' folder's state at that moment, not the edited copy.
                currentFolderAcl = Directory.GetAccessControl(strDirPath, AccessControlSections.Access)
                ' This loop has no per-entry Try. A failure here jumps to the outer Catch,
                ' skipping the second setDirectoryController call and the inheritance recheck.
                For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    If existingRule.IsInherited = False Then
                        ' Only entries whose rights are exactly Synchronize qualify, and with
                        ' "Both" this includes Deny entries. Example: an entry left holding only
                        ' Synchronize after the first pass, or one that held only Synchronize
                        ' before it, is removed here.
                        If existingRule.FileSystemRights = FileSystemRights.Synchronize Then
                            targetRule = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                            ' RemoveAccessRuleSpecific removes only an entry that matches
                            ' identity, rights, flags and type exactly, so entries holding more
                            ' rights stay.
                            currentFolderAcl.RemoveAccessRuleSpecific(targetRule)
                            blnRecheckInheritance = True
                        End If
                    End If
                Next
                setDirectoryController(currentFolderAcl, objDirInfo)
            End If
            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(strDirPath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' On any failure outside the per-entry Try, including reading the ACL or either write,
            ' CheckandAllowInheritance is not called for this folder.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccounts")
            blnRecheckInheritance = True
        End Try
    End Sub

    ''' <summary>
    ''' Tree entry point for the selected-rights removal. Subfolders are handled through
    ''' TraverseSubDirpathforRemoveDirAllAccounts before the root, each with the mode string that
    ''' matches the folder routine above.
    ''' </summary>
    Private Sub RemoveDirectoryAllAccountswithApplySubdir(ByVal strDirPath As String)
        Dim rootDir As DirectoryInfo = Nothing
        Dim subDirName As String = String.Empty
        Try
            rootDir = New DirectoryInfo(strDirPath)
            SetStausTextnew(statusRootPath, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    subDirName = dir.FullName
                    SetStausTextnew(statusRootPath, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                    TraverseSubDirpathforRemoveDirAllAccounts(subDirName)
                Next
                SetStausTextnew(statusRootPath, strDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccounts", strDirPath)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccounts", strDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithApplySubdir")
        End Try
    End Sub

    ''' <summary>
    ''' Post-order recursion for the selected-rights removal. A failure while listing is caught
    ''' here, so this folder is left unchanged and the parent continues with its next sibling.
    ''' </summary>
    Private Sub TraverseSubDirpathforRemoveDirAllAccounts(ByVal strTraverseDirPath As String)
        Dim rootDir As DirectoryInfo = Nothing
        Try
            rootDir = New DirectoryInfo(strTraverseDirPath)
            SetStausTextnew(statusRootPath, strTraverseDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
            If rootDir.GetDirectories.Count <> 0 Then
                For Each dir As DirectoryInfo In rootDir.GetDirectories
                    SetStausTextnew(statusRootPath, dir.FullName, "Removing all existing explicit accounts with the selected permissions...", "")
                    TraverseSubDirpathforRemoveDirAllAccounts(dir.FullName)
                Next
                SetStausTextnew(statusRootPath, strTraverseDirPath, "Removing all existing explicit accounts with the selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccounts", strTraverseDirPath)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccounts", strTraverseDirPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSubDirpathforRemoveDirAllAccounts")
        End Try
    End Sub

End Class
