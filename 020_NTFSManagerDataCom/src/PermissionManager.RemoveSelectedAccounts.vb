' Removes explicit NTFS access rules for accounts from folders and files in two ways: it either
' trims only the selected rights from the selected accounts, or it drops the selected accounts'
' explicit rules whole. The public entry points walk SharedFolderList and pick one traversal mode
' from their flags and the class-level level settings. Per-path workers are handed to traversal
' helpers by a name string. Each worker reads the ACL, resolves each account to a SID through
' GetSidValue, edits rules in memory, writes back through setDirectoryController or
' setFilecontroller, then calls CheckandAllowInheritance if anything changed or failed. Workers
' keep their working state in class fields, and failures collect in IsErrorFreeStatus and
' ErrorDescription instead of propagating.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager

    ''' <summary>
    ''' Set when any rule is removed or any error occurs, and only then is CheckandAllowInheritance called at the end of a
    ''' remove method. Shared by all remove methods; each one resets it to False before its own
    ''' pass.
    ''' </summary>
    Private blnRecheckInheritance As Boolean
    ''' <summary>
    ''' False when the access rules were already protected, True otherwise. It is captured before
    ''' any change and passed to CheckandAllowInheritance.
    ''' </summary>
    Private blnInheritanceEnabled As Boolean
    ''' <summary>
    ''' Holds one folder's ACL between read, edit and write-back inside a folder worker; the
    ''' Synchronize pass replaces it with a fresh read from disk.
    ''' </summary>
    Private currentFolderAcl As DirectorySecurity
    ''' <summary>
    ''' File counterpart of currentFolderAcl, used by RemoveFileSelectedAccounts in the same read,
    ''' edit, write-back order.
    ''' </summary>
    Private currentFileAcl As FileSecurity
    ''' <summary>
    ''' Serves as the loop variable of every For Each over access rules in this file, so each loop
    ''' overwrites it.
    ''' </summary>
    Private existingRule As FileSystemAccessRule
    ''' <summary>
    ''' Rights mask from CollectSelectedPermission, read again at the start of each trim worker, so
    ''' every matching rule on one path is trimmed by the same bits.
    ''' </summary>
    Private selectedPermissionRights As FileSystemRights
    ''' <summary>
    ''' Rule object built for removal in RemoveselectedDirAccountwithoutpermissionSelection; it is
    ''' rebuilt for each matching rule and for the fallback.
    ''' </summary>
    Private targetRule As FileSystemAccessRule
    ''' <summary>
    ''' SID string of the account now being processed; it is compared case-insensitively to each
    ''' rule's IdentityReference, and an empty value means the account was not resolved.
    ''' </summary>
    Private currentAccountSid As String
    ''' <summary>
    ''' Shared root path currently being processed, set by the public entry points and passed as the
    ''' first argument of every SetStausTextnew call in this file.
    ''' </summary>
    Private statusRootPath As String

#Region "Folder Removal"

    ''' <summary>
    ''' Strips only the selected rights (selectedPermissionRights) from the selected accounts' explicit rules on one
    ''' folder. Failures are logged and collected without stopping the remaining accounts.
    ''' </summary>
    Private Sub RemoveDirectorySelectedAccounts(ByVal path As String)
        Try
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(path)
            ' The rights are collected on every call, so each path uses the selection as it stands
            ' when that path is processed.
            selectedPermissionRights = CollectSelectedPermission()
            ' Only the Access section is requested, so this descriptor carries the rule list and
            ' its protection flag, not owner, group or audit data.
            currentFolderAcl = System.IO.Directory.GetAccessControl(path, AccessControlSections.Access)
            blnRecheckInheritance = False
            If currentFolderAcl.AreAccessRulesProtected = True Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each account As String In SelectedAccounts
                ' An empty result means the account could not be resolved. It is reported and
                ' skipped, and blnRecheckInheritance is still set so CheckandAllowInheritance runs.
                currentAccountSid = GetSidValue(account, path)
                If Not currentAccountSid = String.Empty Then
                    ' Explicit rules are included and inherited ones excluded, and identities come
                    ' back as SecurityIdentifier, so ToString yields a SID string comparable with
                    ' currentAccountSid.
                    For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            If existingRule.IsInherited = False And String.Equals(currentAccountSid, existingRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' Allow is tested before Deny and Both, so a list holding "Allow"
                                ' trims only Allow rules even if "Deny" is also present; Both is
                                ' reached only when neither of the others matches.
                                If (SelectedAceTypelist.Contains("Allow")) Then
                                    If existingRule.AccessControlType = AccessControlType.Allow Then
                                        ' The rule keeps the existing inheritance and propagation
                                        ' flags, so RemoveAccessRule matches this rule and clears
                                        ' only the bits in selectedPermissionRights, leaving the rule's other rights in
                                        ' place.
                                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        ' For example, an Allow rule of ReadAndExecute plus Write,
                                        ' trimmed with a selection of Write, is left as
                                        ' ReadAndExecute; if the selection covers all of the
                                        ' rule's rights, the rule is gone.
                                        currentFolderAcl.RemoveAccessRule(ruleToRemove)
                                        blnRecheckInheritance = True
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Deny")) Then
                                    If existingRule.AccessControlType = AccessControlType.Deny Then
                                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        currentFolderAcl.RemoveAccessRule(ruleToRemove)
                                        blnRecheckInheritance = True
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Both")) Then
                                    ' In the Both mode every explicit rule of the account is
                                    ' trimmed, Allow and Deny alike.
                                    Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                    currentFolderAcl.RemoveAccessRule(ruleToRemove)
                                    blnRecheckInheritance = True
                                End If
                            End If
                        Catch ex As Exception
                            ' Errors are caught per rule, so one bad rule does not stop the
                            ' remaining rules or accounts; the same text is stored only once in
                            ' ErrorDescription.
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccounts")
                            blnRecheckInheritance = True
                        End Try
                    Next
                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to Remove the Selected Account: " & account & " from the Directory " & path & " permission list")
                    mGlob.WriteToLog(Err.Number, "Unable to Remove the Selected Account: " & account & " from the Directory " & path & " permission list", "DataCom-Permission Manager", "RemoveDirectorySelectedAccount")
                    blnRecheckInheritance = True
                End If
            Next
            ' The trimmed ACL must be written before the Synchronize pass, because that pass reads
            ' the descriptor from disk again.
            setDirectoryController(currentFolderAcl, dirInfo)
            If SelectedAceTypelist.Contains("Both") = True Or SelectedAceTypelist.Contains("Allow") = True Then
                ' Read again so this pass sees the descriptor as it is after setDirectoryController.
                currentFolderAcl = System.IO.Directory.GetAccessControl(path, AccessControlSections.Access)
                For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' This pass matches any explicit rule whose rights are exactly Synchronize,
                    ' whatever its account, not only the selected accounts; it runs only in Allow
                    ' or Both mode.
                    If existingRule.IsInherited = False And existingRule.FileSystemRights = FileSystemRights.Synchronize Then
                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                        ' RemoveAccessRuleSpecific removes only a rule whose rights, flags and
                        ' type all match, so rules holding more than Synchronize stay.
                        currentFolderAcl.RemoveAccessRuleSpecific(ruleToRemove)
                        blnRecheckInheritance = True
                    End If
                Next
                ' A second write-back is needed because the removals above changed only the
                ' in-memory copy.
                setDirectoryController(currentFolderAcl, dirInfo)
            End If
            ' Runs after both write-backs, so CheckandAllowInheritance sees the folder's final
            ' rule set.
            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' Reached when reading or writing the ACL fails. The rest of this path is abandoned,
            ' but the caller goes on with other paths.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccounts")
            blnRecheckInheritance = True
        End Try
    End Sub

    ''' <summary>
    ''' Applies the selected-rights trim to a folder tree. Each child subtree goes through
    ''' TraverseRemoveDirectorySelectedAccounts, then the root goes through
    ''' ProcessDirectoryforRevokePermissions with the worker name "RemoveDirectorySelectedAccounts".
    ''' </summary>
    Private Sub RemoveDirectorySelectedAccountswithApplySubDir(ByVal path As String)
        Dim dirInfo As DirectoryInfo = Nothing
        Dim subDirPath As String = String.Empty
        Try
            dirInfo = New DirectoryInfo(path)
            SetStausTextnew(statusRootPath, path, "Removing the selected accounts with selected permissions...", "")
            ' GetDirectories is called once for the count and again for the loop. Both branches
            ' end in the same call, so the check decides only whether children are visited.
            If dirInfo.GetDirectories().Count <> 0 Then
                For Each subDir As DirectoryInfo In dirInfo.GetDirectories()
                    subDirPath = subDir.FullName
                    SetStausTextnew(statusRootPath, subDirPath, "Removing the selected accounts with selected permissions...", "")
                    ' Each child catches its own failures, so one failing subtree does not stop
                    ' its siblings; a failure listing this folder's children skips the root call
                    ' as well.
                    TraverseRemoveDirectorySelectedAccounts(subDirPath)
                Next
                ' The worker is identified only by this string, which must match the name the
                ' dispatcher expects.
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccounts", path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccounts", path)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Post-order walk: every child subtree is finished before ProcessDirectoryforRevokePermissions runs on this folder. An exception
    ''' stops this folder's subtree only.
    ''' </summary>
    Private Sub TraverseRemoveDirectorySelectedAccounts(ByVal path As String)
        Dim dirInfo As DirectoryInfo = Nothing
        Try
            dirInfo = New DirectoryInfo(path)
            SetStausTextnew(statusRootPath, path, "Removing the selected accounts with selected permissions...", "")
            If dirInfo.GetDirectories().Count <> 0 Then
                For Each subDir As DirectoryInfo In dirInfo.GetDirectories()
                    SetStausTextnew(statusRootPath, subDir.FullName, "Removing the selected accounts with selected permissions...", "")
                    TraverseRemoveDirectorySelectedAccounts(subDir.FullName)
                Next
                ' The status is reset to this folder after the children, because their calls left
                ' it showing a descendant path.
                SetStausTextnew(statusRootPath, path, "Removing the selected accounts with selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccounts", path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccounts", path)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectorySelectedAccounts")
        End Try
    End Sub
#End Region

#Region "File Removal"

    ''' <summary>
    ''' File counterpart of RemoveDirectorySelectedAccounts, with the same Allow, Deny and Both
    ''' precedence, the same per-rule error handling, a write-back through setFilecontroller, a
    ''' Synchronize-only cleanup and the inheritance check.
    ''' </summary>
    Private Sub RemoveFileSelectedAccounts(ByVal path As String)
        Try
            Dim fileInfo As FileInfo = New FileInfo(path)
            selectedPermissionRights = CollectSelectedPermission()
            ' Only the Access section is read, matching the folder version.
            currentFileAcl = System.IO.File.GetAccessControl(path, AccessControlSections.Access)
            blnRecheckInheritance = False
            If currentFileAcl.AreAccessRulesProtected = True Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each account As String In SelectedAccounts
                currentAccountSid = GetSidValue(account, path)
                If Not currentAccountSid = String.Empty Then
                    For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            If existingRule.IsInherited = False And String.Equals(currentAccountSid, existingRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' As in the folder version, Allow wins over Deny and Both when the
                                ' list holds more than one type.
                                If (SelectedAceTypelist.Contains("Allow")) Then
                                    If existingRule.AccessControlType = AccessControlType.Allow Then
                                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        currentFileAcl.RemoveAccessRule(ruleToRemove)
                                        blnRecheckInheritance = True
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Deny")) Then
                                    If existingRule.AccessControlType = AccessControlType.Deny Then
                                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        currentFileAcl.RemoveAccessRule(ruleToRemove)
                                        blnRecheckInheritance = True
                                    End If
                                ElseIf (SelectedAceTypelist.Contains("Both")) Then
                                    Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                    currentFileAcl.RemoveAccessRule(ruleToRemove)
                                    blnRecheckInheritance = True
                                End If
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccounts")
                            blnRecheckInheritance = True
                        End Try
                    Next
                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to Remove the Selected Account: " + account + " from the path " + path)
                    mGlob.WriteToLog(Err.Number, "Unable to Remove the Selected Account: " + account + " from the path " + path, "DataCom-Permission Manager", "RemoveFileSelectedAccount")
                    blnRecheckInheritance = True
                End If
            Next
            ' Written back before the cleanup pass, which reads the file's descriptor from disk
            ' again.
            setFilecontroller(currentFileAcl, fileInfo)
            If SelectedAceTypelist.Contains("Both") = True Or SelectedAceTypelist.Contains("Allow") = True Then
                currentFileAcl = System.IO.File.GetAccessControl(path, AccessControlSections.Access)
                For Each existingRule In currentFileAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    If existingRule.IsInherited = False And existingRule.FileSystemRights = FileSystemRights.Synchronize Then
                        Dim ruleToRemove As New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                        ' Removal uses the rule's own rights, flags and type, which clears its
                        ' Synchronize bits and so removes that rule.
                        currentFileAcl.RemoveAccessRule(ruleToRemove)
                        blnRecheckInheritance = True
                    End If
                Next
                setFilecontroller(currentFileAcl, fileInfo)
            End If
            ' Runs only if a rule was removed or a failure was recorded during this call.
            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccounts")
            blnRecheckInheritance = True
        End Try
    End Sub

#End Region

#Region "Revokation"

    ''' <summary>
    ''' For each shared path, folders go through the chosen level mode, then the root itself, then,
    ''' if requested, every file in the tree. A single file goes straight to RemoveallFileAccountwithoutpermissionSelection.
    ''' </summary>
    Public Sub RemoveallAccountswithoutPermissionSelection(ByVal ApplySubDirs As Boolean, ByVal ApplySubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Dim path As String
        Try
            For Each path In SharedFolderList
                ' Set before any work on this root, so every status line for the tree uses it.
                statusRootPath = path
                SetStausTextnew(statusRootPath, "", "Removing all existing explicit accounts...", "")
                If Directory.Exists(path) Then
                    ' Modes are tried in a fixed order (leaf nodes, on level, up to level, after
                    ' level, plain subfolders). Only the first that matches runs, and with
                    ' ApplySubDirs False no subfolder pass runs at all.
                    If ApplySubDirs = True And ApplyLeafNodes = True Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveallDirAccountwithoutpermissionSelection", path, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ApplyonNlevel = True Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveallDirAccountwithoutpermissionSelection", path, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ApplyUptoNlevel = True Then
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveallDirAccountwithoutpermissionSelection", path, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ApplyafterNlevel = True Then
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveallDirAccountwithoutpermissionSelection", path, ApplySubFiles)
                    ElseIf ApplySubDirs = True Then
                        RemoveallDirAccountwithoutpermissionSelectionwithApplySubDirs(path)
                    End If
                    ' TraverseFolderFilestoRevokeAccount runs only in plain subfolder mode. The level modes receive ApplySubFiles
                    ' themselves.
                    If ApplySubFiles = True And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveallDirAccountwithoutpermissionSelection", path)
                    End If
                    ' The root folder itself is processed after its subfolders and before any file
                    ' pass.
                    RemoveallDirAccountwithoutpermissionSelection(path)
                    If ApplySubFiles = True Then
                        ' This file pass runs whenever ApplySubFiles is True, level modes
                        ' included, and it visits every file in the tree.
                        RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles(path)
                    End If
                ElseIf System.IO.File.Exists(path) Then
                    RemoveallFileAccountwithoutpermissionSelection(path)
                Else
                    IsErrorFreeStatus = False
                    ' A path that is neither a folder nor a file is reported here and the loop
                    ' moves on to the next shared path.
                    ErrorDescription.Add(path & " not found")
                    mGlob.WriteToLog(Err.Number, path & " not found", "DataCom-Permission Manager", "RemoveallAccountswithoutPermissionSelection")
                End If
            Next
        Catch ex As Exception
            ' Because this Try wraps the whole loop, an exception escaping a callee here stops all
            ' remaining shared paths.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallAccountswithoutPermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk: the files of this folder go first, then each subfolder recursively. Since
    ''' each level catches its own errors, a folder that cannot be listed loses only its own
    ''' subtree, and the parent carries on with the next sibling.
    ''' </summary>
    Private Sub RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles(ByVal path As String)
        Dim fpaths As String()
        Dim dpaths As String()
        Dim fpath As String
        Dim dpath As String
        Try
            fpaths = Directory.GetFiles(path)
            For Each fpath In fpaths
                SetStausTextnew(statusRootPath, fpath, "Removing all existing explicit accounts...", "")
                ' Each file goes to RemoveallFileAccountwithoutpermissionSelection, with the
                ' status updated to that file first.
                RemoveallFileAccountwithoutpermissionSelection(fpath)
            Next
            dpaths = Directory.GetDirectories(path)
            For Each dpath In dpaths
                RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles(dpath)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors RemoveallAccountswithoutPermissionSelection with the same mode order and file-pass
    ''' conditions, but each step uses the selected-account workers.
    ''' </summary>
    Public Sub RemoveselectedAccountwithoutpermissionSelection(ByVal ApplysubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Dim path As String
        Try
            For Each path In SharedFolderList
                statusRootPath = path
                SetStausTextnew(statusRootPath, "", "Removing the selected accounts...", "")
                If Directory.Exists(path) Then
                    If ApplysubDir = True And ApplyLeafNodes = True Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveselectedDirAccountwithoutpermissionSelection", path, ApplysubFiles)
                    ElseIf ApplysubDir = True And ApplyonNlevel = True Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveselectedDirAccountwithoutpermissionSelection", path, ApplysubFiles)
                    ElseIf ApplysubDir = True And ApplyUptoNlevel = True Then
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveselectedDirAccountwithoutpermissionSelection", path, ApplysubFiles)
                    ElseIf ApplysubDir = True And ApplyafterNlevel = True Then
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveselectedDirAccountwithoutpermissionSelection", path, ApplysubFiles)
                    ElseIf ApplysubDir = True Then
                        RemoveselectedDirAccountwithoutpermissionSelectionwithApplySubDir(path)
                    End If
                    ' In a level mode, files are handled only through the ApplysubFiles argument
                    ' that the level traversal received.
                    If ApplysubFiles = True And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveselectedDirAccountwithoutpermissionSelection", path)
                    End If
                    RemoveselectedDirAccountwithoutpermissionSelection(path)
                    If ApplysubFiles = True Then
                        RemoveselectedFileAccountwithoutpermissionSelectionwithApplySubFiles(path)
                    End If
                ElseIf System.IO.File.Exists(path) Then
                    RemoveselectedfileAccountwithoutpermissionSelection(path)
                Else
                    IsErrorFreeStatus = False
                    ' Unlike the all-accounts version, the not-found message is stored only once
                    ' even when the same path repeats.
                    If Not ErrorDescription.Contains(path & " not found") Then
                        ErrorDescription.Add(path & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, path & " not found", "DataCom-Permission Manager", "RemoveselectedAccountwithoutpermissionSelection")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedAccountwithoutpermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Same walk as RemoveallFileAccountwithoutpermissionSelectionwithApplySubFiles, applying
    ''' RemoveselectedfileAccountwithoutpermissionSelection to each file.
    ''' </summary>
    Private Sub RemoveselectedFileAccountwithoutpermissionSelectionwithApplySubFiles(ByVal path As String)
        Dim fpaths As String()
        Dim dpaths As String()
        Dim fpath As String
        Dim dpath As String
        Try
            fpaths = Directory.GetFiles(path)
            For Each fpath In fpaths
                SetStausTextnew(statusRootPath, fpath, "Removing the selected accounts...", "")
                RemoveselectedfileAccountwithoutpermissionSelection(fpath)
            Next
            dpaths = Directory.GetDirectories(path)
            For Each dpath In dpaths
                RemoveselectedFileAccountwithoutpermissionSelectionwithApplySubFiles(dpath)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedFileAccountwithoutpermissionSelectionwithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected accounts' explicit rules from one folder entirely, ignoring the rights
    ''' selection and the Allow, Deny or Both choice, then writes the ACL back and checks
    ''' inheritance.
    ''' </summary>
    Private Sub RemoveselectedDirAccountwithoutpermissionSelection(ByVal path As String)
        Dim dirInfo As DirectoryInfo
        Dim account As String
        Dim identityFailed As Boolean
        Try
            dirInfo = New DirectoryInfo(path)
            currentFolderAcl = System.IO.Directory.GetAccessControl(path, AccessControlSections.Access)
            ' Reset before this folder's pass, so a value left over from a previous path cannot
            ' trigger CheckandAllowInheritance.
            blnRecheckInheritance = False
            If currentFolderAcl.AreAccessRulesProtected = True Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each account In SelectedAccounts
                currentAccountSid = GetSidValue(account, path)
                ' An account that resolves to no SID is skipped here without being added to
                ' ErrorDescription.
                If Not currentAccountSid = String.Empty Then
                    For Each existingRule In currentFolderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            ' Reset for each rule, so a failure on one rule does not trigger the
                            ' fallback for the next.
                            identityFailed = False
                            If existingRule.IsInherited = False And String.Equals(currentAccountSid, existingRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                Try
                                    ' Three specific raw rights values take the
                                    ' RemoveAccessRuleAll branch; any other mask is removed by
                                    ' rebuilding the rule with its own rights.
                                    If existingRule.FileSystemRights <> -1610612736 And existingRule.FileSystemRights <> -536805376 And existingRule.FileSystemRights <> 268435456 Then
                                        ' Passing the rule's full rights, flags and type to
                                        ' RemoveAccessRule clears all of its bits, so nothing of
                                        ' this rule remains.
                                        targetRule = New FileSystemAccessRule(existingRule.IdentityReference, existingRule.FileSystemRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        currentFolderAcl.RemoveAccessRule(targetRule)
                                        blnRecheckInheritance = True
                                    Else
                                        targetRule = New FileSystemAccessRule(existingRule.IdentityReference, FileSystemRights.FullControl, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                        ' RemoveAccessRuleAll drops every rule with this identity
                                        ' and access type, whatever the rights and flags of the
                                        ' rule passed in.
                                        currentFolderAcl.RemoveAccessRuleAll(targetRule)
                                        blnRecheckInheritance = True
                                    End If
                                Catch ex As Exception
                                    ' A failure in either branch is only logged here; the fallback
                                    ' below retries with RemoveAccessRuleAll, and if that throws
                                    ' too, the outer catch records the error.
                                    identityFailed = True
                                    mGlob.WriteToLog(Err.Number, ex.Message, "DataCom-Permission Manager", "RemoveSelectedDirAccountWithoutPermissionsSelection-Identity")
                                End Try
                                If identityFailed Then
                                    ' The fallback uses the same identity, flags and type as the
                                    ' failed attempt, with FullControl as the rights argument.
                                    targetRule = New FileSystemAccessRule(existingRule.IdentityReference, FileSystemRights.FullControl, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                                    currentFolderAcl.RemoveAccessRuleAll(targetRule)
                                    blnRecheckInheritance = True
                                End If
                            End If
                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelection")
                            blnRecheckInheritance = True
                        End Try
                    Next
                End If
            Next
            ' The ACL is written once, after all accounts, so the changes from every account reach
            ' the folder together.
            setDirectoryController(currentFolderAcl, dirInfo)
            If blnRecheckInheritance = True Then
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            ' A failure here (reading the ACL or writing it back) abandons this folder and marks
            ' the run as not error-free.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveselectedDirAccountwithoutpermissionSelection")
            blnRecheckInheritance = True
        End Try
    End Sub

#End Region

End Class
