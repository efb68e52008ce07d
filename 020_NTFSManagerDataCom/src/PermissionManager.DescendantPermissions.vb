' Walks every path in SharedFolderList and changes the NTFS access rules beneath it, either
' through central access policy helpers or by adding, replacing or stripping explicit rules on
' descendants. Each public entry point loops over the list, reports progress through
' SetStausTextnew, hands each existing directory to a worker, and records paths that are neither
' folder nor file in ErrorDescription and the log. The descendant workers recurse depth first:
' they finish a folder's subfolders, then its files, then the folder itself, and they change only
' items whose access rules are protected from inheritance. The private fields carry the current
' ACL, rule, selected flags and account from call to call. Each call overwrites them, so they
' always describe the most recent item.
Imports Microsoft.VisualBasic.CallType
Imports System.IO
Imports System.Management.Automation
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports System.DirectoryServices

Partial Public Class PermissionManager
    ''' <summary>
    ''' Becomes True once any explicit rule has been removed, or when removal fails; when True,
    ''' CheckandAllowInheritance runs after the ACL is written.
    ''' </summary>
    Private isItemInherited As Boolean
    ''' <summary>
    ''' True when the item currently inherits from its parent, meaning its access rules are not
    ''' protected. Each method recomputes it from the ACL it has just read and passes it to
    ''' CheckandAllowInheritance.
    ''' </summary>
    Private continueInheritanceParent As Boolean
    ''' <summary>
    ''' Directory ACL, Access section only, most recently read by a directory method; it is edited
    ''' in memory and then written back with SetAccessControl.
    ''' </summary>
    Private pdsnFile As System.Security.AccessControl.DirectorySecurity
    ''' <summary>
    ''' File ACL, Access section only, most recently read by a file method; it is edited and written
    ''' back the same way.
    ''' </summary>
    Private pdsnNew As System.Security.AccessControl.FileSecurity
    ''' <summary>
    ''' Serves as the For Each variable while explicit rules are scanned, so after a scan it holds
    ''' the last rule visited.
    ''' </summary>
    Private pfsrItem As System.Security.AccessControl.FileSystemAccessRule
    ''' <summary>
    ''' These four values are read from the current selection once per ApplynewPermissiontoDirectory
    ''' call and shared by the rule built for every selected account.
    ''' </summary>
    Private controlType As System.Security.AccessControl.AccessControlType
    Private inheritanceFlag As System.Security.AccessControl.InheritanceFlags
    Private selectedPropagationFlag As System.Security.AccessControl.PropagationFlags
    Private fileSystemRight As System.Security.AccessControl.FileSystemRights
    ''' <summary>
    ''' Trimmed name of the account being processed, used in progress text and error messages.
    ''' </summary>
    Private accountNameString As String
    ''' <summary>
    ''' SID string returned by GetSidValue; an empty value marks an account that could not be
    ''' resolved, and no rule is added for it.
    ''' </summary>
    Private SID_value As String
    ''' <summary>
    ''' Root entry of SharedFolderList being processed; every progress message for items under that
    ''' root is reported against it.
    ''' </summary>
    Private folderPath_String As String

    ''' <summary>
    ''' Revokes central access policy from the files under each listed folder through
    ''' RemoveFilePermission. A listed path that exists as a file is skipped without a message. Only
    ''' a path that is neither a directory nor a file is reported as not found, and the Contains
    ''' check keeps one message per path even if the path is listed twice.
    ''' </summary>
    Sub RevokingCAPfromSubFiles()
        Try
            'For Revoking CAP from files Project
            For Each folderPath As String In SharedFolderList
                folderPath_String = folderPath
                SetStausTextnew(folderPath_String, "", "Revoking central access policy from files...", "")

                If Directory.Exists(folderPath) = True Then
                    RemoveFilePermission(folderPath)
                ElseIf Not File.Exists(folderPath) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(folderPath & " not found") Then
                        ErrorDescription.Add(folderPath & " not found")
                    End If
                    WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "RemovingCAPfromSubFiles")
                End If
            Next
        Catch ex As Exception
            ' An exception here ends the For Each, so any listed folders after the failing one are
            ' not processed. The error text is added to ErrorDescription once but logged every
            ' time.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemovingCAPfromSubFiles")
        End Try

    End Sub
    ''' <summary>
    ''' Same loop and not-found handling as RevokingCAPfromSubFiles, but each existing folder is
    ''' handed to ApplyPermissionOnFiles.
    ''' </summary>
    Sub ApplyingCAPtoSubFiles()
        Try
            For Each folderPath As String In SharedFolderList
                folderPath_String = folderPath
                SetStausTextnew(folderPath_String, "", "Applying central access policy to files...", "")
                If Directory.Exists(folderPath) = True Then
                    ApplyPermissionOnFiles(folderPath)
                ElseIf Not File.Exists(folderPath) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(folderPath & " not found") Then
                        ErrorDescription.Add(folderPath & " not found")
                    End If
                    WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "ApplyingCAPtoSubFiles")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyingCAPtoSubFiles")
        End Try

    End Sub
    ''' <summary>
    ''' Same loop and not-found handling again, handing each existing folder to
    ''' ApplyPermissionOnFolderDirectoryTree for its subfolders.
    ''' </summary>
    Sub ApplyingCAPtoSubNode()
        Try
            For Each folderPath As String In SharedFolderList
                folderPath_String = folderPath
                SetStausTextnew(folderPath_String, "", "Applying central access policy to the sub-folders...", "")
                If Directory.Exists(folderPath) = True Then
                    ApplyPermissionOnFolderDirectoryTree(folderPath)
                ElseIf Not File.Exists(folderPath) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(folderPath & " not found") Then
                        ErrorDescription.Add(folderPath & " not found")
                    End If
                    WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "ApplyingCAPtoSubNode")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyingCAPtoSubNode")

        End Try

    End Sub
    ''' <summary>
    ''' Entry point for descendant permission changes. The per-item workers test the three flags in
    ''' the order Add, Replace, Remove, so if more than one is True only the first takes effect. The
    ''' listed root folder's own ACL is not changed, because the traversal below handles only the
    ''' root's contents.
    ''' </summary>
    Sub ApplyPermissionOnDescendants(ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        Try
            For Each folderPath As String In SharedFolderList
                folderPath_String = folderPath
                SetStausTextnew(folderPath_String, "", "Applying Permissions on descendants...", "")
                If Directory.Exists(folderPath) = True Then
                    TraverseShareFolderforApplyPermissions(folderPath, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                ElseIf Not File.Exists(folderPath) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(folderPath & " not found") Then
                        ErrorDescription.Add(folderPath & " not found")
                    End If
                    WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "ApplyPermissionOnDescendants")
                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionOnDescendants")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the immediate contents of one root share. Each subfolder goes to the recursive
    ''' walker and each file goes straight to the file worker. Example: for root R with subfolder
    ''' R\A and file R\f.txt, the whole R\A subtree is processed first, then R\f.txt, and R itself
    ''' is never passed to ApplyPermissionsOnNoninheritedDir.
    ''' </summary>
    Private Sub TraverseShareFolderforApplyPermissions(ByVal ShareSubFolder As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        Dim di As DirectoryInfo = Nothing
        Dim Folderstr As String = String.Empty
        Dim Filestr As String = String.Empty
        Try
            di = New DirectoryInfo(ShareSubFolder)

            For Each dir As DirectoryInfo In di.GetDirectories()
                Folderstr = dir.FullName
                ' The progress call puts the root in the first slot and the current item in the
                ' second, so the display stays grouped by root.
                SetStausTextnew(folderPath_String, Folderstr, "Applying permissions on descendants...", "")


                TraverseDirectoryforRootShareToApplyPermissions(Folderstr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            Next
            For Each file As FileInfo In di.GetFiles()
                Filestr = file.FullName
                SetStausTextnew(folderPath_String, Filestr, "Applying permissions on descendants...", "")

                ApplyPermissionsOnNoninheritedFiles(Filestr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            Next
        Catch ex As Exception

            ' If listing or a call here throws, the rest of this root's items are skipped, but the
            ' caller's loop goes on to the next root. The folder path is recorded only when the
            ' error description is new.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
                ErrorDescription.Add("Folder Path: " & ShareSubFolder)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoApplyPermissions")
            WriteToLog(Err.Number, "Folder Path: " & ShareSubFolder, "DataCom-Permission Manager", "TraverseSharetoApplyPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive post-order walk: every child folder is finished before this folder's files, and
    ''' this folder's own ACL comes last, so its changes follow those of all its descendants. All
    ''' four branches (folders and files, folders only, files only, empty) end with
    ''' ApplyPermissionsOnNoninheritedDir on this folder; they differ only in which loops run.
    ''' Example: folder A holding an empty subfolder A\B and a file A\x is handled as A\B, then A\x,
    ''' then A.
    ''' </summary>
    Private Sub TraverseDirectoryforRootShareToApplyPermissions(ByVal ShareSubFolder As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        Dim di As DirectoryInfo = Nothing
        Dim Folderstr As String = String.Empty
        Dim Filestr As String = String.Empty
        Try
            di = New DirectoryInfo(ShareSubFolder)
            ' Each GetDirectories and GetFiles call lists the folder from disk again, and And
            ' evaluates both operands, so this test lists the folder several times.
            If Not (di.GetDirectories().Count = 0 And di.GetFiles().Count = 0) Then
                If di.GetDirectories().Count > 0 And di.GetFiles().Count > 0 Then

                    For Each dir As DirectoryInfo In di.GetDirectories()
                        Folderstr = dir.FullName
                        SetStausTextnew(folderPath_String, Folderstr, "Applying Permissions on descendants...", "")

                        ' Each recursive call has its own Try, so a failure inside one subtree is
                        ' logged there and the remaining siblings in this loop still run.
                        TraverseDirectoryforRootShareToApplyPermissions(Folderstr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    For Each file As FileInfo In di.GetFiles()
                        Filestr = file.FullName
                        SetStausTextnew(folderPath_String, Filestr, "Applying Permissions on descendants...", "")

                        ApplyPermissionsOnNoninheritedFiles(Filestr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    SetStausTextnew(folderPath_String, ShareSubFolder, "Applying Permissions on descendants...", "")

                    ApplyPermissionsOnNoninheritedDir(ShareSubFolder, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)

                ElseIf di.GetDirectories().Count > 0 Then

                    For Each dir As DirectoryInfo In di.GetDirectories()
                        Folderstr = dir.FullName
                        SetStausTextnew(folderPath_String, Folderstr, "Applying Permissions on descendants...", "")
                        TraverseDirectoryforRootShareToApplyPermissions(Folderstr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    SetStausTextnew(folderPath_String, ShareSubFolder, "Applying Permissions on descendants...", "")

                    ApplyPermissionsOnNoninheritedDir(ShareSubFolder, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)


                ElseIf di.GetFiles().Count > 0 Then
                    For Each file As FileInfo In di.GetFiles()
                        Filestr = file.FullName
                        SetStausTextnew(folderPath_String, Filestr, "Applying Permissions on descendants...", "")

                        ApplyPermissionsOnNoninheritedFiles(Filestr, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                    Next
                    SetStausTextnew(folderPath_String, ShareSubFolder, "Applying Permissions on descendants...", "")

                    ApplyPermissionsOnNoninheritedDir(ShareSubFolder, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
                End If
            Else
                SetStausTextnew(folderPath_String, ShareSubFolder, "Applying Permissions on descendants...", "")

                ' An empty folder still has its own ACL considered for the change.
                ApplyPermissionsOnNoninheritedDir(ShareSubFolder, AddPermissions, ReplacePermissions, RemoveExplicitPermissions)
            End If

        Catch ex As Exception

            ' An exception thrown before the final ApplyPermissionsOnNoninheritedDir call means
            ' this folder's own ACL is not updated.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
                ErrorDescription.Add("Folder Path: " & ShareSubFolder)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectoryforRootShareToApplyPermissions")
            WriteToLog(Err.Number, "Folder Path: " & ShareSubFolder, "DataCom-Permission Manager", "TraverseDirectoryforRootShareToApplyPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Changes one file, but only when its access rules are protected; a file that inherits from
    ''' its parent is left as it is. The operation is picked by the first True flag among Add,
    ''' Replace and Remove, and then by grant mode (IsGrantActive) before copy mode (IsCopyActive).
    ''' If neither mode is on, nothing happens. Example: Replace with copy mode calls
    ''' LoadSharePermissionProperty with the file and CopyPermission, then ApplynewPermissiontoFile.
    ''' </summary>
    Private Sub ApplyPermissionsOnNoninheritedFiles(ByVal FilePath As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        Try
            Dim di As FileInfo = New FileInfo(FilePath)
            ' Only the Access section is read, so owner and audit entries are not part of this ACL
            ' object.
            pdsnNew = File.GetAccessControl(FilePath, System.Security.AccessControl.AccessControlSections.Access)
            If pdsnNew.AreAccessRulesProtected = True Then
                continueInheritanceParent = False
            Else
                continueInheritanceParent = True
            End If

            If continueInheritanceParent = False Then
                If AddPermissions Then 'Checking Add permissions condition
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not 
                        ApplynewFilepermissionfromParentnew(FilePath, False)
                    ElseIf IsCopyActive Then 'Checking whether Apply Existing Permissions Is selected or not 
                        ApplynewPermissiontoFile(FilePath, False)
                    End If
                ElseIf ReplacePermissions Then 'Checking Replace permissions condition
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not
                        ReplaceAllImmediateChildrenOfFile(FilePath)
                    ElseIf IsCopyActive Then ' Checking whether Apply Existing Permissions Is selected or not 
                        LoadSharePermissionProperty(FilePath, CopyPermission)
                        ApplynewPermissiontoFile(FilePath, False)
                    End If
                ElseIf RemoveExplicitPermissions Then 'Checking Remove Permissions conditions
                    ' Explicit rules are stripped first, so the grant or copy step that follows
                    ' starts from an ACL without them.
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not
                        RemoveSpecificAccountallpermissionforFile(FilePath)
                        ApplynewFilepermissionfromParentnew(FilePath, False)
                    ElseIf IsCopyActive Then 'Checking whether Apply Existing Permissions Is selected or not
                        RemoveSpecificAccountallpermissionforFile(FilePath)
                        ApplynewPermissiontoFile(FilePath, False)
                    End If
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionsOnNoninheritedFiles")
        End Try
    End Sub
    ''' <summary>
    ''' Directory counterpart of ApplyPermissionsOnNoninheritedFiles, with the same protection test
    ''' and the same flag and mode order. The helpers differ: Add uses ApplynewPermissiontoDirectory
    ''' for grant or AddnewPermissiontoDirectory for copy. Replace uses
    ''' Replaceexistingaccountpermissions or ResetExistPermissionInDirectoryforCopy.
    ''' </summary>
    Private Sub ApplyPermissionsOnNoninheritedDir(ByVal dirPath As String, ByVal AddPermissions As Boolean, ByVal ReplacePermissions As Boolean, ByVal RemoveExplicitPermissions As Boolean)
        Try
            Dim di As DirectoryInfo = New DirectoryInfo(dirPath)
            pdsnFile = Directory.GetAccessControl(dirPath, System.Security.AccessControl.AccessControlSections.Access)
            If pdsnFile.AreAccessRulesProtected = True Then
                continueInheritanceParent = False
            Else
                continueInheritanceParent = True
            End If

            If continueInheritanceParent = False Then
                If AddPermissions Then 'Checking Add permissions condition
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not 
                        ' CheckTrust is False here, so descendants skip the domain trust check
                        ' that ApplynewPermissiontoDirectory can run.
                        ApplynewPermissiontoDirectory(dirPath, False)
                    ElseIf IsCopyActive Then 'Checking whether Apply Existing Permissions Is selected or not 
                        AddnewPermissiontoDirectory(dirPath, False)
                    End If
                ElseIf ReplacePermissions Then 'Checking Replace permissions condition
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not
                        Replaceexistingaccountpermissions(dirPath)
                    ElseIf IsCopyActive Then ' Checking whether Apply Existing Permissions Is selected or not 
                        ResetExistPermissionInDirectoryforCopy(dirPath)
                    End If
                ElseIf RemoveExplicitPermissions Then 'Checking Remove Permissions conditions
                    If IsGrantActive Then 'Checking whether Grant Permission option is selected or not
                        RemoveSpecificAccountallpermissionforFile(dirPath)
                        ApplynewPermissiontoDirectory(dirPath, False)
                    ElseIf IsCopyActive Then 'Checking whether Apply Existing Permissions Is selected or not
                        RemoveSpecificAccountallpermissionforFile(dirPath)
                        AddnewPermissiontoDirectory(dirPath, False)
                    End If
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissionsOnNoninheritedDir")
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for stripping explicit accounts beneath each listed folder through
    ''' TraverseDirectoryToRemoveExplicitAccounts, with the same not-found handling as the other
    ''' entry points.
    ''' </summary>
    Sub RemoveExplicitPermissionfromSubNode()
        Try
            For Each folderPath As String In SharedFolderList
                folderPath_String = folderPath
                SetStausTextnew(folderPath_String, "", "Removing all existing explicit accounts from the descendants...", "")
                If Directory.Exists(folderPath) = True Then
                    TraverseDirectoryToRemoveExplicitAccounts(folderPath)
                ElseIf Not File.Exists(folderPath) Then
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(folderPath & " not found") Then
                        ErrorDescription.Add(folderPath & " not found")
                    End If
                    WriteToLog(Err.Number, folderPath & " not found", "DataCom-Permission Manager", "RemoveExplicitPermissionfromSubNode")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveExplicitPermissionfromSubNode")

        End Try
    End Sub
    ''' <summary>
    ''' Removes all explicit rules from one directory and writes the ACL back. GetAccessRules(True,
    ''' False, ...) returns only explicit rules, with identities as SIDs, so the IsInherited test
    ''' passes for each rule returned. The returned collection is separate from the ACL, so removing
    ''' rules during the loop does not disturb the enumeration.
    ''' </summary>
    Private Sub RemoveDirectoryExplicitAccounts(ByVal dirPath As String)
        Try
            Dim di As New IO.DirectoryInfo(dirPath)
            pdsnFile = System.IO.Directory.GetAccessControl(dirPath, System.Security.AccessControl.AccessControlSections.Access)
            isItemInherited = False
            If pdsnFile.AreAccessRulesProtected = True Then
                continueInheritanceParent = False
            Else
                continueInheritanceParent = True
            End If
            For Each pfsrItem In pdsnFile.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If pfsrItem.IsInherited = False Then
                    ' RemoveAccessRuleAll matches on identity and on allow/deny type, so the
                    ' FullControl rights and copied flags do not narrow the match. Example:
                    ' explicit Allow Read and Allow Modify rules for one SID are both removed in
                    ' the first pass, and the second pass finds nothing left for that SID.
                    Dim userDirrule As FileSystemAccessRule = New System.Security.AccessControl.FileSystemAccessRule(pfsrItem.IdentityReference, System.Security.AccessControl.FileSystemRights.FullControl, pfsrItem.InheritanceFlags, pfsrItem.PropagationFlags, pfsrItem.AccessControlType)
                    pdsnFile.RemoveAccessRuleAll(userDirrule)
                    isItemInherited = True
                End If
            Next
            ' The ACL is written back even when no rule was removed.
            setDirectoryController(pdsnFile, di)
            ' Inheritance handling runs only after an actual removal, and it uses the protection
            ' state read before any change.
            If isItemInherited = True Then
                CheckandAllowInheritance(dirPath, continueInheritanceParent)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryExplicitAccounts")
            isItemInherited = True
        End Try
    End Sub
    ''' <summary>
    ''' Writes a directory ACL and records a failure instead of throwing, so the caller goes on to
    ''' its inheritance step.
    ''' </summary>
    Private Sub setDirectoryController(ByVal rule As DirectorySecurity, ByVal dirinfo As DirectoryInfo)
        Try
            dirinfo.SetAccessControl(rule)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAccountallpermissionforDir")
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart of setDirectoryController, also recording a failure rather than throwing.
    ''' </summary>
    Private Sub setFilecontroller(ByVal rule As FileSecurity, ByVal filename As FileInfo)
        Try
            filename.SetAccessControl(rule)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAccountallpermissionforFile")
        End Try
    End Sub
    ''' <summary>
    ''' File version of RemoveDirectoryExplicitAccounts. It reads and writes through the file APIs
    ''' and uses the same rule selection and SID/type matching.
    ''' </summary>
    Private Sub RemoveSpecificAccountallpermissionforFile(ByVal FilePath As String)
        Try
            Dim fi As New FileInfo(FilePath)
            pdsnNew = File.GetAccessControl(FilePath, System.Security.AccessControl.AccessControlSections.Access)
            isItemInherited = False
            If pdsnNew.AreAccessRulesProtected = True Then
                continueInheritanceParent = False
            Else
                continueInheritanceParent = True
            End If

            For Each pfsrItem In pdsnNew.GetAccessRules(True, False, GetType(SecurityIdentifier))
                If pfsrItem.IsInherited = False Then
                    Dim userfileRule As FileSystemAccessRule = New System.Security.AccessControl.FileSystemAccessRule(pfsrItem.IdentityReference, System.Security.AccessControl.FileSystemRights.FullControl, pfsrItem.InheritanceFlags, pfsrItem.PropagationFlags, pfsrItem.AccessControlType)
                    pdsnNew.RemoveAccessRuleAll(userfileRule)
                    isItemInherited = True
                End If
            Next
            setFilecontroller(pdsnNew, fi)
            If isItemInherited = True Then
                CheckandAllowInheritance(FilePath, continueInheritanceParent)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileExplicitAccounts")
            isItemInherited = True
        End Try
    End Sub
    ''' <summary>
    ''' Adds one rule per selected account to a directory's ACL and writes the ACL once. An account
    ''' whose SID cannot be resolved is reported and skipped; every other account gets a rule keyed
    ''' by its SID. Example: for accounts " acctA " and "acctB" where only acctA resolves, one rule
    ''' is added for acctA's SID and a message is recorded for acctB. The ACL is then saved and
    ''' CheckandAllowInheritance runs.
    ''' </summary>
    Sub ApplynewPermissiontoDirectory(ByVal pathdir As String, ByVal CheckTrust As Boolean)
        Try

            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(pathdir)
            pdsnFile = System.IO.Directory.GetAccessControl(pathdir, System.Security.AccessControl.AccessControlSections.Access)

            If pdsnFile.AreAccessRulesProtected = True Then
                continueInheritanceParent = False
            Else
                continueInheritanceParent = True
            End If

            controlType = GetselectedAccessControlType()
            inheritanceFlag = GetselectedInheritenceflag()
            selectedPropagationFlag = GetselectedPropagationflag()
            fileSystemRight = CollectSelectedPermission()
            For Each accountName As String In SelectedAccounts

                Dim UserDirrule As System.Security.AccessControl.FileSystemAccessRule
                accountNameString = accountName.Trim
                WriteToLog(Err.Number, "Username: " & accountNameString, "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                SetStausTextnew(folderPath_String, accountNameString, "Applying new permissions to the share's existing permissions...", "")

                SID_value = GetSidValue(accountNameString, pathdir)
                If SID_value <> String.Empty Then 'CHECKING FOR VALID SID

                    ' With CheckTrust on, a domain mismatch without trust only adds a warning
                    ' message. The rule is still added, and IsErrorFreeStatus is not changed.
                    If CheckTrust Then
                        If Not CheckUserandShareDomainName(pathdir, accountNameString) Then '-- CHECK FOR TRUST RELATIONSHIP AVAILABLE FOR USERS AND PATH DOMAIN
                            If Not CheckTrustedDomain(pathdir, accountNameString) Then
                                ErrorDescription.Add("The domains for the share path """ & pathdir & """ and the user name """ & accountNameString & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                WriteToLog(Err.Number, "The domains for the share path """ & pathdir & """ and the user name """ & accountNameString & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                            End If

                        End If


                    End If
                    UserDirrule = New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(SID_value), fileSystemRight, inheritanceFlag, selectedPropagationFlag, controlType)
                    ' AddAccessRule merges with an existing explicit rule that has the same SID,
                    ' type and flags instead of adding a second entry.
                    pdsnFile.AddAccessRule(UserDirrule)

                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to add the account " & accountNameString & " to the directory " & pathdir & " permission list")
                    WriteToLog(Err.Number, "Unable to add the account " & accountNameString & " to the directory " & pathdir & " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                End If


            Next

            WriteToLog(Err.Number, "AddpermissiontoDir - Started", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
            ' All accounts' rules are written in a single SetAccessControl call. If that call
            ' fails, the error is recorded inside the helper, and CheckandAllowInheritance below
            ' still runs.
            AddSelectedPermissiontoDirectory(pdsnFile, di)
            WriteToLog(Err.Number, "AddpermissiontoDir - Started", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
            ' Receives the protection state captured before the rules were added.
            CheckandAllowInheritance(pathdir, continueInheritanceParent)

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
        End Try

    End Sub
    ''' <summary>
    ''' Writes the directory ACL and records a failure in ErrorDescription and the log rather than
    ''' throwing.
    ''' </summary>
    Private Sub AddSelectedPermissiontoDirectory(ByVal DirectorySecurity As DirectorySecurity, ByVal di As DirectoryInfo)
        Try
            di.SetAccessControl(DirectorySecurity)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddpermissiontoDir")
        End Try


    End Sub
End Class
