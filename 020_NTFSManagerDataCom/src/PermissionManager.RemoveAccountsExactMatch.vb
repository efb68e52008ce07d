' Removes explicit access entries from file and directory ACLs: the entries that carry the rights
' chosen through CollectSelectedPermission and the selected Allow/Deny type, for every identity or
' only for the selected accounts. Each per-path method reads the Access section, notes whether
' inheritance is blocked, and walks the explicit rules by SID. For each rule it builds a removal
' rule with that rule's identity, flags and type but the selected rights. It then passes the
' edited security object to setFilecontroller or setDirectoryController, and calls
' CheckandAllowInheritance when anything was attempted or failed. Directory runs go depth-first
' through ProcessDirectoryforRevokePermissions, with children before their parent. Per-path state
' lives in class fields that every call overwrites, so calls have to run one at a time, and errors
' are collected without stopping the run.
Imports System,System.Collections.Generic,System.Text,System.Management.Automation,System.IO
Imports System.DirectoryServices,System.Security.Principal
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager
#Region "Global Parameters"

    ''' <summary>
    ''' Set to False at the start of each per-path method and to True whenever a removal is
    ''' attempted or an error is caught. If it is still True at the end, CheckandAllowInheritance
    ''' runs for that path.
    ''' </summary>
    Private HasSubinherited As Boolean
    ''' <summary>
    ''' Holds the inverse of AreAccessRulesProtected for the current path. It is True when the ACL
    ''' still takes inherited entries and False when inheritance is blocked, and it is passed to
    ''' CheckandAllowInheritance.
    ''' </summary>
    Private IsProtected As Boolean
    ''' <summary>
    ''' Working security objects. Each per-path method replaces them with a fresh read, edits them
    ''' in memory, then passes them on to setDirectoryController or setFilecontroller.
    ''' </summary>
    Private objDirectorySecurity As DirectorySecurity
    Private objFileSecurity As FileSecurity
    ''' <summary>
    ''' Used as the For Each loop variable in every method, so after a loop it still holds the last
    ''' rule visited.
    ''' </summary>
    Private AccessRule As FileSystemAccessRule
    ''' <summary>
    ''' Rights returned by CollectSelectedPermission, refreshed on each per-path call. Every removal
    ''' rule built here carries these rights, not the rights of the entry it was copied from.
    ''' </summary>
    Private RightsPositon As FileSystemRights
    ''' <summary>
    ''' Removal template: identity, inheritance flags, propagation flags and Allow/Deny type come
    ''' from an existing entry, and the rights come from RightsPositon.
    ''' </summary>
    Private NewAccessRule As FileSystemAccessRule
    ''' <summary>
    ''' Only read here, in the error text written when an account's SID cannot be resolved.
    ''' </summary>
    Private NTAccountName As String
    ''' <summary>
    ''' SID string from GetSidValue for the current account. An empty string means the lookup
    ''' failed, and that account is then skipped for the path.
    ''' </summary>
    Private AccountSid As String
    ''' <summary>
    ''' Passed unchanged as the first argument of every SetStausTextnew call during traversal.
    ''' </summary>
    Private ApplySubFolderPath As String
#End Region
    ''' <summary>
    ''' Non-exact variant for files and every identity. RemoveAccessRule clears the selected rights
    ''' bits from matching entries, so an entry that grants more keeps what is left. For example,
    ''' with Write selected, an entry granting Modify stays, minus the Write bits.
    ''' </summary>
    Private Sub RemoveFileAllAccounts(ByVal filepath As String)
        Try
            Dim objFileInfo As FileInfo = New FileInfo(filepath)
            ' Read once per file, so the same rights are applied to every entry below.
            RightsPositon = CollectSelectedPermission()


            ' Only the DACL is requested. Owner, group and audit data are not needed, and reading
            ' the audit section would need extra privilege.
            objFileSecurity = System.IO.File.GetAccessControl(filepath, AccessControlSections.Access)
            ' Reset because the field carries over from the previous path. A stale True would
            ' otherwise start CheckandAllowInheritance on an untouched file.
            HasSubinherited = False
            ' Inverted mapping: AreAccessRulesProtected True (inheritance blocked) gives
            ' IsProtected False, and an inheriting ACL gives True.
            If objFileSecurity.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If


            ' Requests explicit rules only, with identities as SecurityIdentifier, so no name
            ' translation is needed. The collection is built when this is called, so removals on
            ' objFileSecurity inside the loop don't change what is iterated.
            For Each AccessRule In objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                ' Per-rule Try: a failure on one entry is recorded and the loop goes on to the
                ' next entry.
                Try


                    If AccessRule.IsInherited = False Then
                        ' The ElseIf chain takes the first match. "Both" handles every explicit
                        ' entry, and a list holding "Allow" and "Deny" but not "Both" handles only
                        ' Allow entries.
                        If SelectedAceTypelist.Contains("Both") = True Then
                            ' Identity, flags and type are copied so the removal aims at this
                            ' entry's identity and flags, while the bits cleared are the selected
                            ' rights.
                            NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                            objFileSecurity.RemoveAccessRule(NewAccessRule)
                            ' Set even if the removal changed nothing, so the flag means a removal
                            ' was attempted, not that the ACL changed.
                            HasSubinherited = True
                        ElseIf SelectedAceTypelist.Contains("Allow") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Allow Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objFileSecurity.RemoveAccessRule(NewAccessRule)
                                HasSubinherited = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Deny Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objFileSecurity.RemoveAccessRule(NewAccessRule)
                                HasSubinherited = True
                            End If
                        End If

                    End If

                Catch ex As Exception
                    ' IsErrorFreeStatus is cleared, and the text is added to ErrorDescription only
                    ' once even when many paths fail alike, though every occurrence is still
                    ' logged. HasSubinherited is set so the inheritance step still runs after a
                    ' partial failure.
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description.ToString) = False Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccounts")
                    HasSubinherited = True
                End Try

            Next

            ' Passes on the result of the first pass. The pass below reads the ACL back from the
            ' file instead of reusing objFileSecurity, so it sees what is on disk after this call.
            setFilecontroller(objFileSecurity, objFileInfo)

            ' Runs only when Allow entries may have been touched ("Both" or "Allow"), so a
            ' Deny-only selection skips it. It drops explicit entries left holding nothing but
            ' Synchronize.
            If SelectedAceTypelist.Contains("Both") = True Or SelectedAceTypelist.Contains("Allow") = True Then
                objFileSecurity = System.IO.File.GetAccessControl(filepath, AccessControlSections.Access)
                For Each AccessRule In objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    ' This is an equality test, not a bit test, so an entry holding Synchronize
                    ' plus Read does not match. VB's And evaluates both sides.
                    If AccessRule.IsInherited = False And AccessRule.FileSystemRights = FileSystemRights.Synchronize Then
                        NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, AccessRule.FileSystemRights, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                        ' RemoveAccessRuleSpecific removes only the entry that holds exactly these
                        ' rights and flags, so the identity's other rules on the object stay.
                        objFileSecurity.RemoveAccessRuleSpecific(NewAccessRule)
                        ' Set so the inheritance step runs even when the first pass removed
                        ' nothing.
                        HasSubinherited = True
                    End If
                Next
                setFilecontroller(objFileSecurity, objFileInfo)
            End If


            ' Files where nothing was attempted and nothing failed skip the inheritance step.
            ' IsProtected is the value read before any change.
            If HasSubinherited = True Then
                CheckandAllowInheritance(filepath, IsProtected)
            End If

        Catch ex As Exception
            ' An error from building FileInfo, reading the ACL or the hand-off ends this path
            ' only. The exception is not rethrown, so the caller moves on to other paths.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccounts")
            HasSubinherited = True
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for a directory and its subtree, in post-order: each subfolder's subtree is
    ''' handled through the Traverse method before DirectoryPath itself. For example, A with
    ''' subfolders B (holding D) and C is processed D, B, C, A.
    ''' </summary>
    Private Sub RemoveDirectorySelectedAccountswithExactMatchwithApplySubDir(ByVal DirectoryPath As String)
        Dim currentfolderpath As String
        Try
            Dim objDirectoryInfo As DirectoryInfo = Nothing
            currentfolderpath = String.Empty
            objDirectoryInfo = New DirectoryInfo(DirectoryPath)
            SetStausTextnew(ApplySubFolderPath, DirectoryPath, "Removing the selected accounts with the selected permissions...", "")
            ' If listing subfolders throws, for example on access denied, control jumps to Catch,
            ' and DirectoryPath itself is then not processed.
            If objDirectoryInfo.GetDirectories.Count <> 0 Then
                Dim subfolder As DirectoryInfo
                For Each subfolder In objDirectoryInfo.GetDirectories
                    currentfolderpath = subfolder.FullName
                    SetStausTextnew(ApplySubFolderPath, currentfolderpath, "Removing the selected accounts with the selected permissions...", "")
                    ' Each recursive call has its own Try, so an error inside one subfolder's
                    ' subtree is caught there and the loop goes on with its siblings.
                    TraverseRemoveDirectorySelectedAccountswithExactMatch(currentfolderpath)
                Next
                SetStausTextnew(ApplySubFolderPath, DirectoryPath, "Removing the selected accounts with the selected permissions...", "")
                ' Both branches end with the same call; the branch only decides whether recursion
                ' and the extra status updates happen. The per-directory routine is named by a
                ' string and passed along with the path.
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccountswithExactMatch", DirectoryPath)
            Else
                'Called Where there is No Sub-folders.
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccountswithExactMatch", DirectoryPath)
            End If


        Catch ex As Exception
            ' Only failures at this level land here, such as listing DirectoryPath. Failures
            ' deeper down were already caught by the Traverse calls.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatchwithApplySubDir")
        End Try
    End Sub


    ''' <summary>
    ''' Exact-match removal for selected accounts on one directory. RemoveSpecific removes an entry
    ''' only if its rights, flags and type all equal the template's. For example, with
    ''' ReadAndExecute selected, an account entry granting Modify stays, while one granting exactly
    ''' ReadAndExecute with the same flags goes.
    ''' </summary>
    Private Sub RemoveDirectorySelectedAccountswithExactMatch(ByVal filepath As String)
        Try
            Dim objDirectoryInfo As DirectoryInfo = New DirectoryInfo(filepath)

            RightsPositon = CollectSelectedPermission()

            ' Directories keep their inheritance and propagation flags in each entry, and these
            ' are copied into the template, so ContainerInherit or ObjectInherit entries can still
            ' match exactly.
            objDirectorySecurity = System.IO.Directory.GetAccessControl(filepath, AccessControlSections.Access)
            HasSubinherited = False
            If objDirectorySecurity.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If

            Dim AccountName As String

            ' GetAccessRules is called again for each account, so each pass sees what was removed
            ' for earlier accounts.
            For Each AccountName In SelectedAccounts
                ' The path is passed along with the account name. An empty result is treated as a
                ' failed lookup below.
                AccountSid = GetSidValue(AccountName, filepath)
                If AccountSid <> String.Empty Then ' checking whether we  able to get the Sid value of the specified account or not.

                    For Each AccessRule In objDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            ' VB precedence reads this as Not (IsInherited = True). The SID is
                            ' compared case-insensitively with IdentityReference.ToString, which
                            ' is in SID string form because SecurityIdentifier was requested.
                            If Not AccessRule.IsInherited = True And String.Equals(AccountSid, AccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                If SelectedAceTypelist.Contains("Both") = True Then
                                    NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                    ' ModifyAccessRule reports through its last ByRef argument
                                    ' whether anything changed. A literal is passed, so that
                                    ' result is not read, and HasSubinherited is set whether or
                                    ' not a matching entry existed.
                                    objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                    HasSubinherited = True
                                ElseIf SelectedAceTypelist.Contains("Allow") = True Then
                                    If AccessRule.AccessControlType = AccessControlType.Allow Then
                                        NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                        objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                        HasSubinherited = True
                                    End If
                                ElseIf SelectedAceTypelist.Contains("Deny") = True Then
                                    If AccessRule.AccessControlType = AccessControlType.Deny Then
                                        NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                        objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                        HasSubinherited = True
                                    End If
                                End If

                            End If


                        Catch ex As Exception
                            ' Same error pattern as the other loops: record once, log each time,
                            ' and keep the inheritance step alive.
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")
                            HasSubinherited = True
                        End Try
                    Next
                Else
                    ' An unresolved account adds its message without the duplicate check used
                    ' elsewhere, so each such account adds an entry. HasSubinherited is set so the
                    ' inheritance step still runs for the directory.
                    IsErrorFreeStatus = False
                    ErrorDescription.Add("Unable to remove the selected ACL entry: " & NTAccountName & " from the path " & filepath)
                    mGlob.WriteToLog(Err.Number, "Unable to remove the selected ACL entry: " & NTAccountName & " from the path " & filepath, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")

                    HasSubinherited = True
                End If
            Next


            ' Called once after all accounts, so every removal for this directory is passed on
            ' together.
            setDirectoryController(objDirectorySecurity, objDirectoryInfo)


            ' IsProtected reflects the ACL as first read, before any removal on this path.
            If HasSubinherited = True Then
                CheckandAllowInheritance(filepath, IsProtected)
            End If
        Catch ex As Exception
            ' If the ACL read fails, nothing was changed and no account is processed for this
            ' directory.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedAccountswithExactMatch")
            HasSubinherited = True
        End Try
    End Sub


    ''' <summary>
    ''' Recursive worker with the same post-order as the entry method. Recursion depth equals folder
    ''' depth, and each level's own Try keeps a failure inside that folder's subtree.
    ''' </summary>
    Private Sub TraverseRemoveDirectorySelectedAccountswithExactMatch(ByVal DirectoryPath As String)
        Dim objDirectoryInfo As DirectoryInfo = Nothing
        Try
            objDirectoryInfo = New DirectoryInfo(DirectoryPath)
            SetStausTextnew(ApplySubFolderPath, DirectoryPath, "Removing the selected accounts with the selected permissions...", "")
            ' If the listing fails here, this folder is skipped along with everything below it,
            ' but the caller's loop goes on.
            If objDirectoryInfo.GetDirectories.Count <> 0 Then
                Dim subfolder As DirectoryInfo
                For Each subfolder In objDirectoryInfo.GetDirectories
                    SetStausTextnew(ApplySubFolderPath, subfolder.FullName, "Removing the selected accounts with the selected permissions...", "")
                    TraverseRemoveDirectorySelectedAccountswithExactMatch(subfolder.FullName)
                Next
                SetStausTextnew(ApplySubFolderPath, DirectoryPath, "Removing the selected accounts with the selected permissions...", "")
                ' Runs only after every child subtree has been handled, so a parent's ACL is
                ' processed after its children's.
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccountswithExactMatch", DirectoryPath)
            Else
                'Called Where there is No Sub-folders.
                ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccountswithExactMatch", DirectoryPath)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectorySelectedAccountswithExactMatch")
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart of the selected-account exact match. It keeps the same order: resolve each
    ''' account, remove matching explicit entries, pass on once, then the inheritance step.
    ''' </summary>
    Private Sub RemoveFileSelectedAccountswithExactMatch(ByVal filepath As String)
        Try
            Dim objFileInfo As FileInfo = New FileInfo(filepath)
            RightsPositon = CollectSelectedPermission()


            ' Read once before the account loop, so every account's removals build up on the same
            ' in-memory object.
            objFileSecurity = System.IO.File.GetAccessControl(filepath, AccessControlSections.Access)
            HasSubinherited = False
            If objFileSecurity.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If


            For Each AccountName As String In SelectedAccounts
                AccountSid = GetSidValue(AccountName, filepath)
                ' An empty SID skips the rule scan for that account but not for the others in
                ' SelectedAccounts.
                If AccountSid <> String.Empty Then ' checking whether we  able to get the Sid value of the specified account or not.

                    For Each AccessRule In objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                        Try
                            ' Only explicit entries of the resolved SID qualify. Entries of other
                            ' identities are left alone even under "Both".
                            If Not AccessRule.IsInherited = True And String.Equals(AccountSid, AccessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                If SelectedAceTypelist.Contains("Both") = True Then
                                    NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                    ' An entry is removed only if its rights equal RightsPositon
                                    ' exactly and its flags and type match. Partial overlaps
                                    ' remain unchanged.
                                    objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                    HasSubinherited = True
                                ElseIf SelectedAceTypelist.Contains("Allow") = True Then
                                    If AccessRule.AccessControlType = AccessControlType.Allow Then
                                        NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                        objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                        HasSubinherited = True
                                    End If
                                ElseIf SelectedAceTypelist.Contains("Deny") = True Then
                                    If AccessRule.AccessControlType = AccessControlType.Deny Then
                                        NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                        objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                        HasSubinherited = True
                                    End If
                                End If


                            End If

                        Catch ex As Exception
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                                ErrorDescription.Add(Err.Description)
                            End If
                            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
                            HasSubinherited = True
                        End Try

                    Next
                Else
                    IsErrorFreeStatus = False
                    ' The path is included in the message so failures can be told apart when one
                    ' account fails on many files.
                    ErrorDescription.Add("Unable to remove the selected ACL entry: " & NTAccountName & " from the path " & filepath)
                    mGlob.WriteToLog(Err.Number, "Unable to remove the selected ACL entry: " & NTAccountName & " from the path " & filepath, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
                    HasSubinherited = True
                End If
            Next

            ' Called once after every account has been processed, as in the directory version.
            setFilecontroller(objFileSecurity, objFileInfo)

            If HasSubinherited = True Then
                CheckandAllowInheritance(filepath, IsProtected)
            End If

        Catch ex As Exception
            ' On an outer failure, changes built up in objFileSecurity before the error are not
            ' passed on by this method.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatch")
            HasSubinherited = True
        End Try
    End Sub
    ''' <summary>
    ''' Exact-match removal on a directory for every identity. There is no SID lookup, so
    ''' unresolved-account errors cannot occur, and only the ACE-type selection and the exact rights
    ''' limit what is removed.
    ''' </summary>
    Private Sub RemoveDirectoryAllAccountswithExactMatch(ByVal filepath As String)
        Try

            Dim objDirectoryInfo As DirectoryInfo = New DirectoryInfo(filepath)
            objDirectorySecurity = System.IO.Directory.GetAccessControl(filepath, AccessControlSections.Access)
            HasSubinherited = False
            If objDirectorySecurity.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If
            ' Rights are collected after the ACL read here. It only has to happen before the loop.
            RightsPositon = CollectSelectedPermission()
            For Each AccessRule In objDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try
                    If AccessRule.IsInherited = False Then
                        ' Under "Both", every explicit entry is tried, whatever its identity or
                        ' type. Only entries whose rights equal the selection are removed.
                        If SelectedAceTypelist.Contains("Both") = True Then
                            NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                            ' RemoveSpecific with the template's copied flags: an entry granting
                            ' exactly the selected rights with ContainerInherit goes, and one with
                            ' the same rights but no inheritance flags is matched by its own
                            ' template.
                            objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                            HasSubinherited = True
                        ElseIf SelectedAceTypelist.Contains("Allow") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Allow Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                HasSubinherited = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Deny Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objDirectorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                HasSubinherited = True
                            End If
                        End If

                    End If


                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description.ToString) = False Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    ' The method name in the log tells which variant failed, since the bodies are
                    ' alike.
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatch")
                    HasSubinherited = True
                End Try

            Next

            ' A single hand-off after the loop covers every entry changed on this directory.
            setDirectoryController(objDirectorySecurity, objDirectoryInfo)


            ' The inheritance step uses the protection state read at the start, before any entry
            ' was removed.
            If HasSubinherited = True Then
                CheckandAllowInheritance(filepath, IsProtected)
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatch")
            HasSubinherited = True
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart for every identity. Unlike RemoveFileAllAccounts it removes whole entries
    ''' only on an exact rights match and has no Synchronize clean-up pass.
    ''' </summary>
    Private Sub RemoveFileAllAccountswithExactMatch(ByVal filepath As String)
        Try
            Dim objFileInfo As FileInfo = New FileInfo(filepath)
            objFileSecurity = System.IO.File.GetAccessControl(filepath, AccessControlSections.Access)
            HasSubinherited = False
            If objFileSecurity.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If

            RightsPositon = CollectSelectedPermission()

            ' Explicit entries only, as SIDs. Edits to objFileSecurity inside the loop do not
            ' change the collection being iterated.
            For Each AccessRule In objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Try


                    If AccessRule.IsInherited = False Then
                        If SelectedAceTypelist.Contains("Both") = True Then
                            NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                            ' Entries whose rights differ from the selection in any bit stay on
                            ' the file.
                            objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                            HasSubinherited = True
                        ElseIf SelectedAceTypelist.Contains("Allow") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Allow Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                HasSubinherited = True
                            End If
                        ElseIf SelectedAceTypelist.Contains("Deny") = True Then
                            If AccessRule.AccessControlType = AccessControlType.Deny Then
                                NewAccessRule = New FileSystemAccessRule(AccessRule.IdentityReference, RightsPositon, AccessRule.InheritanceFlags, AccessRule.PropagationFlags, AccessRule.AccessControlType)
                                objFileSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, NewAccessRule, True)
                                HasSubinherited = True
                            End If
                        End If

                    End If

                Catch ex As Exception
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(Err.Description.ToString) = False Then
                        ErrorDescription.Add(Err.Description)
                    End If
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatch")
                    HasSubinherited = True
                End Try

            Next

            ' Passes on the edited object once, after every explicit entry has been tried.
            setFilecontroller(objFileSecurity, objFileInfo)

            If HasSubinherited = True Then
                CheckandAllowInheritance(filepath, IsProtected)
            End If

        Catch ex As Exception
            ' Errors outside the per-rule loop, such as a failed ACL read, end processing of this
            ' file and are recorded once in ErrorDescription.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description.ToString) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatch")
            HasSubinherited = True
        End Try
    End Sub
End Class
