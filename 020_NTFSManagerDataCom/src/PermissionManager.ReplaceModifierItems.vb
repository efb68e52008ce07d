' Replaces the permission entries that one chosen account (a SID) holds on folders and files with
' entries for each account in SelectedAccounts. The new entries grant the rights in
' chkdirAccessmode and reuse the old entry's allow/deny type and, for folders, its inheritance and
' propagation flags. ProcessFoldersOnAfterNthlevel walks down a fixed number of levels. It hands
' each folder at that depth to the inheritance-aware folder method and, optionally, its files to
' TraverseFilestoReplaceModifierAccount. The Root variants handle the starting item and report
' inherited entries instead of changing them. All methods share the acldir/aclFile,
' dirInfo/fileInfo and account fields, so they only work correctly when run one after another,
' never concurrently.
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager

    ''' <summary>
    ''' True when the folder's access rules were not protected (it still inherited from its parent)
    ''' when it was read. Passed to CheckandAllowInheritance after a folder on a non-local drive is
    ''' processed.
    ''' </summary>
    Private permChangeFlag As Boolean
    ''' <summary>
    ''' Rights granted to every replacement account. It is only read here, so it must hold the
    ''' intended rights before any Replace method runs.
    ''' </summary>
    Private chkdirAccessmode As System.Security.AccessControl.FileSystemRights
    ''' <summary>
    ''' Security descriptor of the folder being changed. Each folder method reloads it and recursive
    ''' calls overwrite it, so it is only meaningful within one call.
    ''' </summary>
    Private acldir As System.Security.AccessControl.DirectorySecurity
    Private dirInfo As System.IO.DirectoryInfo
    ''' <summary>
    ''' File counterpart of acldir, reloaded by each file method before use.
    ''' </summary>
    Private aclFile As System.Security.AccessControl.FileSecurity
    Private fileInfo As System.IO.FileInfo
    ''' <summary>
    ''' Trimmed name of the selected account currently being added. It is reused across loop
    ''' iterations and methods.
    ''' </summary>
    Private adAuditAccountName As String
    ''' <summary>
    ''' SID string that GetSidValue returned for adAuditAccountName. An empty string is treated as a
    ''' failed lookup, and no rule is added for that name.
    ''' </summary>
    Private adAuditAccountSid As String

    ''' <summary>
    ''' Descends level folders below dirpath and processes only the folders at exactly that depth.
    ''' With level &gt; 0 each subfolder is visited with level - 1. At level 0 the folder's explicit
    ''' entries for sid are replaced, and its files too when isincludeSubObjects is True. Example:
    ''' level 2 from D skips D and its children and processes each grandchild, while level 0
    ''' processes D itself.
    ''' </summary>
    Private Sub ProcessFoldersOnAfterNthlevel(ByVal dirpath As String, ByVal level As Integer, ByVal sid As SecurityIdentifier, ByVal isincludeSubObjects As Boolean)
        Dim dirList As System.IO.DirectoryInfo = Nothing
        Dim subdirList As System.IO.DirectoryInfo
        Try
            If level > 0 Then
                dirList = New System.IO.DirectoryInfo(dirpath)
                ' A folder without subfolders at a level above zero ends that branch, so leaf
                ' folders shallower than the target depth are never touched.
                If dirList.GetDirectories.Count <> 0 Then
                    For Each subdirList In dirList.GetDirectories()
                        SetStausTextnew(GetPathNameFromUNCPath(subdirList.FullName), String.Empty, "Replacing permissions for the selected accounts...", String.Empty)
                        ' Each recursive call has its own Try, so a failure inside one subfolder's
                        ' subtree is logged there and this loop moves on to the next sibling.
                        ProcessFoldersOnAfterNthlevel(subdirList.FullName, level - 1, sid, isincludeSubObjects)
                    Next
                End If
            Else
                SetStausTextnew(GetPathNameFromUNCPath(dirpath), String.Empty, "Replacing permissions for the selected accounts...", String.Empty)
                ReplaceSelectedModifierDirAccountsWithofinheritance(sid, dirpath)
                If isincludeSubObjects = True Then
                    SetStausTextnew(GetPathNameFromUNCPath(dirpath), String.Empty, "Replacing permissions for the selected accounts...", String.Empty)
                    ' Files are handed on with the same sid only after the folder's own ACL has
                    ' been rewritten.
                    TraverseFilestoReplaceModifierAccount(sid, dirpath)
                End If
            End If

        Catch ex As Exception
            ' An error here, such as an unreadable folder, abandons the rest of this folder's
            ' subtree. The text is stored once, because duplicates are filtered by exact message.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
                'Do nothing
            Else
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthlevel")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites one folder's explicit entries for sid and leaves inherited ones alone. For each
    ''' match, the exact entry is removed and saved. Then a rule per selected account is added with
    ''' chkdirAccessmode rights and the old entry's flags and type, and the result is saved again.
    ''' </summary>
    Private Sub ReplaceSelectedModifierDirAccountsWithofinheritance(ByVal sid As SecurityIdentifier, ByVal dirPath As String)
        Try
            dirInfo = New System.IO.DirectoryInfo(dirPath)
            acldir = System.IO.Directory.GetAccessControl(dirPath, System.Security.AccessControl.AccessControlSections.Access)
            ' Captures the inheritance state before any write, so CheckandAllowInheritance
            ' receives the folder's original state rather than one affected by the changes below.
            If acldir.AreAccessRulesProtected Then
                permChangeFlag = False
            Else
                permChangeFlag = True
            End If

            Dim acl As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
            Dim ace As System.Security.AccessControl.FileSystemAccessRule
            Dim newAces As System.Security.AccessControl.FileSystemAccessRule
            ' Explicit entries only (includeInherited False), since inherited ones live in the
            ' parent's ACL. The collection is read once, so the loop runs over the rules as they
            ' were before any change.
            acl = acldir.GetAccessRules(True, False, GetType(SecurityIdentifier))
            For Each ace In acl
                If ace.IdentityReference = sid Then
                    ' RemoveSpecific only removes an entry whose rights, flags and type all match,
                    ' so the rule is rebuilt from the entry's own flags and the rights GetRights
                    ' gives for it.
                    newAces = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(ace.IdentityReference.ToString), GetRights(ace), ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
                    acldir.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, newAces, True)
                    ' Saving right after the removal means the old entry is gone on disk even if
                    ' none of the selected accounts resolves below.
                    setDirectoryController(acldir, dirInfo)
                    For Each samAccount As String In SelectedAccounts
                        adAuditAccountName = samAccount.Trim
                        SetStausTextnew(GetPathNameFromUNCPath(dirPath), adAuditAccountName, "Replacing permissions for the selected accounts...", String.Empty)
                        adAuditAccountSid = GetSidValue(adAuditAccountName, dirPath)
                        If adAuditAccountSid <> String.Empty Then
                            ' Copying the removed entry's inheritance and propagation flags keeps
                            ' the new account's rule applying to the same subfolders and files the
                            ' old one did.
                            Dim accessControal As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(adAuditAccountSid), chkdirAccessmode, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
                            acldir.AddAccessRule(accessControal)
                        Else
                            ' An unresolvable name is reported once per folder and name pair, and
                            ' the remaining selected accounts are still added.
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & dirPath & "' directory.") Then
                                'Do nothing
                            Else
                                ErrorDescription.Add("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & dirPath & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace the account: " & adAuditAccountName & " in the directory " & dirPath & " permission list", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                    ' Persists all added rules in one write. If several entries for sid matched,
                    ' this remove-save-add-save cycle repeats for each of them.
                    setDirectoryController(acldir, dirInfo)
                End If
            Next
            ' For non-local drives, the inheritance state captured at the start is passed on once
            ' all entries are done.
            If IslocalDrive = False Then
                CheckandAllowInheritance(dirPath, permChangeFlag)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
                'Do nothing
            Else
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierDirAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces sid's entries on the starting file. It reads inherited entries too, so it can
    ''' report that they cannot be replaced. It also warns when a selected account's domain differs
    ''' from the share's before adding that account.
    ''' </summary>
    Private Sub ReplaceSelectedModifierRootFileAccounts(ByVal sid As SecurityIdentifier, ByVal filepath As String)
        Try
            fileInfo = New System.IO.FileInfo(filepath)
            aclFile = System.IO.File.GetAccessControl(filepath, System.Security.AccessControl.AccessControlSections.Access)
            Dim acl As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
            Dim ace As System.Security.AccessControl.FileSystemAccessRule
            Dim newAces As System.Security.AccessControl.FileSystemAccessRule
            ' includeInherited True here, unlike ReplaceSelectedModifierFileAccounts, so inherited
            ' entries reach the IsInherited test below.
            acl = aclFile.GetAccessRules(True, True, GetType(SecurityIdentifier))
            'for every AccessControl Entry (ACE) in our FileSystemSecurity object
            For Each ace In acl

                If ace.IdentityReference = sid Then
                    ' Only an explicit entry can be removed from this file's ACL. An inherited one
                    ' is reported in the Else branch, and that message names the first value in
                    ' SelectedAccountIndex rather than anything derived from sid.
                    If ace.IsInherited = False Then
                        newAces = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(sid.ToString), GetRights(ace), ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
                        aclFile.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, newAces, True)
                        setFilecontroller(aclFile, fileInfo)
                        For Each samAccount As String In SelectedAccounts
                            adAuditAccountName = samAccount.Trim
                            ' The domain check only warns. The warning is added without a
                            ' duplicate test, does not clear IsErrorFreeStatus, and the account is
                            ' still added below. CheckTrustedDomain is consulted only when the
                            ' plain domain comparison fails.
                            If Not CheckUserandShareDomainName(filepath, adAuditAccountName) Then
                                If Not CheckTrustedDomain(filepath, adAuditAccountName) Then
                                    ErrorDescription.Add("The domains for the share path """ & filepath & """ and the user name """ & adAuditAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                    mGlob.WriteToLog(Err.Number, "The domains for the share path """ & filepath & """ and the user name """ & adAuditAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                                End If
                            End If
                            SetStausTextnew(GetPathNameFromUNCPath(filepath), adAuditAccountName, "Replacing permissions for the selected accounts...", String.Empty)
                            adAuditAccountSid = GetSidValue(adAuditAccountName, filepath)
                            If adAuditAccountSid <> String.Empty Then
                                ' The file rule uses the constructor without inheritance or
                                ' propagation flags, so it carries only the rights and the
                                ' allow/deny type.
                                Dim accessControal As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(adAuditAccountSid), chkdirAccessmode, ace.AccessControlType)
                                aclFile.AddAccessRule(accessControal)
                            Else
                                IsErrorFreeStatus = False
                                If ErrorDescription.Contains("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & filepath & "' directory.") Then
                                    'Do nothing
                                Else
                                    ErrorDescription.Add("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & filepath & "' directory.")
                                End If
                                mGlob.WriteToLog(Err.Number, "Unable to replace '" & adAuditAccountName & "' in the permission list of '" & filepath & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
                            End If
                        Next
                        ' Second write saves all the added rules; the first, after the removal,
                        ' already saved the entry's deletion.
                        setFilecontroller(aclFile, fileInfo)
                    Else
                        IsErrorFreeStatus = False
                        ' Deduplicated by exact text like the other messages, so the same
                        ' inherited case on this file is listed once.
                        If ErrorDescription.Contains("Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & filepath & "' directory, because the account permissions are inherited from its parent. ") Then
                            'Do nothing
                        Else
                            ErrorDescription.Add("Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & filepath & "' directory, because the account permissions are inherited from its parent. ")
                        End If
                        mGlob.WriteToLog(Err.Number, "Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & filepath & "' directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
                    End If
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
                'Do nothing
            Else
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierRootFileAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Same remove-then-add replacement as the root file method, but over explicit entries only.
    ''' Inherited entries are skipped without any message, and no domain warning is produced.
    ''' </summary>
    Private Sub ReplaceSelectedModifierFileAccounts(ByVal sid As SecurityIdentifier, ByVal filepath As String)
        Try
            fileInfo = New System.IO.FileInfo(filepath)
            aclFile = System.IO.File.GetAccessControl(filepath, System.Security.AccessControl.AccessControlSections.Access)
            Dim acl As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
            Dim ace As System.Security.AccessControl.FileSystemAccessRule
            Dim newAces As System.Security.AccessControl.FileSystemAccessRule
            ' Because inherited entries are excluded, an account that holds only an inherited
            ' entry on this file leaves it unchanged.
            acl = aclFile.GetAccessRules(True, False, GetType(SecurityIdentifier))
            'for every AccessControl Entry (ACE) in our FileSystemSecurity object
            For Each ace In acl
                If ace.IdentityReference = sid Then
                    newAces = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(sid.ToString), GetRights(ace), ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
                    aclFile.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, newAces, True)
                    setFilecontroller(aclFile, fileInfo)
                    For Each samAccount As String In SelectedAccounts
                        adAuditAccountName = samAccount.Trim
                        SetStausTextnew(GetPathNameFromUNCPath(filepath), adAuditAccountName, "Replacing permissions for the selected accounts...", String.Empty)
                        adAuditAccountSid = GetSidValue(adAuditAccountName, filepath)
                        If adAuditAccountSid <> String.Empty Then
                            ' As in the root file method, the new rule has no inheritance flags,
                            ' only rights and the allow/deny type.
                            Dim accessControal As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(adAuditAccountSid), chkdirAccessmode, ace.AccessControlType)
                            aclFile.AddAccessRule(accessControal)
                        Else
                            IsErrorFreeStatus = False
                            If ErrorDescription.Contains("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & filepath & "' directory.") Then
                                'Do nothing
                            Else
                                ErrorDescription.Add("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & filepath & "' directory.")
                            End If
                            mGlob.WriteToLog(Err.Number, "Unable to replace the account: " & adAuditAccountName & " in the directory " & filepath & " permission list", "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
                        End If
                    Next
                    ' Saves the additions; the removal was saved before the account loop.
                    setFilecontroller(aclFile, fileInfo)
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
                'Do nothing
            Else
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierFileAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces sid's entries on the starting folder. It reads inherited entries so it can report
    ''' them as unreplaceable. It checks each resolved account's domain against the share before
    ''' adding it, then hands the original inheritance state to CheckandAllowInheritance.
    ''' </summary>
    Private Sub ReplaceSelectedModifierRootDirAccounts(ByVal sid As SecurityIdentifier, ByVal dirPath As String)
        Try
            dirInfo = New System.IO.DirectoryInfo(dirPath)
            acldir = System.IO.Directory.GetAccessControl(dirPath, System.Security.AccessControl.AccessControlSections.Access)
            ' Captured before the writes below, for the same reason as in the deeper-folder
            ' method.
            If acldir.AreAccessRulesProtected Then
                permChangeFlag = False
            Else
                permChangeFlag = True
            End If
            Dim acl As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
            Dim ace As System.Security.AccessControl.FileSystemAccessRule
            Dim newAces As System.Security.AccessControl.FileSystemAccessRule
            ' includeInherited True, so inherited entries for sid reach the IsInherited test and
            ' are reported rather than skipped.
            acl = acldir.GetAccessRules(True, True, GetType(SecurityIdentifier))
            'for every AccessControl Entry (ACE) in our FileSystemSecurity object
            For Each ace In acl

                If ace.IdentityReference = sid Then

                    If ace.IsInherited = False Then
                        newAces = New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(ace.IdentityReference.ToString), GetRights(ace), ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)

                        ' Exact-match removal, hence the rule rebuilt from the entry's own rights,
                        ' flags and type.
                        acldir.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.RemoveSpecific, newAces, True)

                        setDirectoryController(acldir, dirInfo)

                        'now add ACEs for each of our selected accounts
                        For Each samAccount As String In SelectedAccounts
                            adAuditAccountName = samAccount.Trim
                            SetStausTextnew(GetPathNameFromUNCPath(dirPath), adAuditAccountName, "Replacing permissions for the selected accounts...", String.Empty)
                            adAuditAccountSid = GetSidValue(adAuditAccountName, dirPath)
                            ' Here the domain check runs only after the SID resolved, whereas the
                            ' root file method checks before the lookup.
                            If adAuditAccountSid <> String.Empty Then
                                If Not CheckUserandShareDomainName(dirPath, adAuditAccountName) Then
                                    If Not CheckTrustedDomain(dirPath, adAuditAccountName) Then
                                        ' A warning only: the account is still added below, and
                                        ' IsErrorFreeStatus is not cleared.
                                        ErrorDescription.Add("The domains for the share path """ & dirPath & """ and the user name """ & adAuditAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                        mGlob.WriteToLog(Err.Number, "The domains for the share path """ & dirPath & """ and the user name """ & adAuditAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                                    End If
                                End If
                                ' Keeps the removed entry's inheritance and propagation flags so
                                ' the replacement reaches the same children.
                                Dim accessControal As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(adAuditAccountSid), chkdirAccessmode, ace.InheritanceFlags, ace.PropagationFlags, ace.AccessControlType)
                                acldir.AddAccessRule(accessControal)
                            Else
                                IsErrorFreeStatus = False
                                If ErrorDescription.Contains("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & dirPath & "' directory.") Then
                                    'Do nothing
                                Else
                                    ErrorDescription.Add("Unable to replace '" & adAuditAccountName & "' in the permission list of '" & dirPath & "' directory.")
                                End If
                                mGlob.WriteToLog(Err.Number, "Unable to replace '" & adAuditAccountName & "' in the permission list of '" & dirPath & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                            End If
                        Next
                        setDirectoryController(acldir, dirInfo)
                    Else
                        ' An inherited entry is reported once per folder and message. Other
                        ' matching explicit entries in the same loop are still replaced.
                        IsErrorFreeStatus = False
                        If ErrorDescription.Contains("Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & dirPath & "' directory, because the account permissions are inherited from its parent. ") Then
                            'Do nothing
                        Else
                            ErrorDescription.Add("Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & dirPath & "' directory, because the account permissions are inherited from its parent. ")
                        End If
                        mGlob.WriteToLog(Err.Number, "Unable to replace '" & SelectedAccountIndex.Values.ElementAtOrDefault(0).ToString & "' in the permission list of '" & dirPath & "' directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
                    End If
                End If
            Next

            ' Runs even when no entry matched sid, passing the inheritance state read at the
            ' start.
            If IslocalDrive = False Then
                CheckandAllowInheritance(dirPath, permChangeFlag)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
                'Do nothing
            Else
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierRootDirAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the account is accepted for the share's host without a trust check. That
    ''' covers Everyone, BUILTIN and NT AUTHORITY accounts, and an account whose domain part equals
    ''' the share host's NetBIOS domain. It also covers a local-machine account when the current
    ''' user's domain equals that domain, and an account whose prefix resolves to that same NetBIOS
    ''' domain. Every other case, and any exception, gives False.
    ''' </summary>
    Private Function CheckUserandShareDomainName(ByVal uncfilePath As String, ByVal userName As String) As Boolean
        Dim parsedComputerName As String = String.Empty
        Dim parsedNetbiosDomainName As String = String.Empty
        Dim parsedDnsDomain As String = String.Empty
        Dim serverNameInAccount As String = String.Empty
        Dim trustnetBiosName As String = String.Empty
        Dim trustdnsdomainName As String = String.Empty
        Dim returnValue As Object = Nothing
        Dim checkcounter As Integer
        Try
            ' Everyone is accepted before any domain lookup is attempted.
            If String.Equals("Everyone", userName, StringComparison.InvariantCultureIgnoreCase) Then
                CheckUserandShareDomainName = True
                Exit Function
            End If
            ' Finds the host named in the UNC path and then its NetBIOS domain, which every
            ' comparison below uses.
            mGlob.GetComputerNameFromUncPath(uncfilePath, parsedComputerName)
            mGlob.GetComputerDomainName(parsedComputerName, Nothing, Nothing, True, checkcounter, parsedNetbiosDomainName, parsedDnsDomain, returnValue)
            serverNameInAccount = GetServerNameFromAccount(userName)
            ' returnValue and checkcounter are cleared before the second lookup reuses them to
            ' resolve the account's own prefix into trustnetBiosName.
            returnValue = Nothing
            checkcounter = 0
            mGlob.GetComputerDomainName(serverNameInAccount, Nothing, Nothing, True, checkcounter, trustnetBiosName, trustdnsdomainName, returnValue)
            ' Example: a share on a host in domain X and an account prefixed X match here, and
            ' True is returned.
            If String.Equals(parsedNetbiosDomainName, serverNameInAccount, StringComparison.InvariantCultureIgnoreCase) Then
                CheckUserandShareDomainName = True
                Exit Function
            ElseIf String.Equals("BUILTIN", serverNameInAccount, StringComparison.InvariantCultureIgnoreCase) Then
                CheckUserandShareDomainName = True
                Exit Function
            ElseIf String.Equals("NT AUTHORITY", serverNameInAccount, StringComparison.InvariantCultureIgnoreCase) Then
                CheckUserandShareDomainName = True
                Exit Function
            ElseIf String.Equals(System.Environment.MachineName, serverNameInAccount, StringComparison.InvariantCultureIgnoreCase) Then
                If String.Equals(System.Environment.UserDomainName, parsedNetbiosDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    CheckUserandShareDomainName = True
                    Exit Function
                End If
            ElseIf String.Equals(parsedNetbiosDomainName, trustnetBiosName, StringComparison.InvariantCultureIgnoreCase) Then
                mGlob.WriteToLog(Err.Number, "The unresolved account will be displayed as SID in the ACL editor instead of the user or group name.", "DataCom-Permission Manager", "CheckUserandShareDomainName")
                CheckUserandShareDomainName = True
                Exit Function
            End If
        Catch ex As Exception
            ' Lookup failures give False, the same result as falling through every comparison
            ' unmatched, since the function's Boolean value defaults to False.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckUserandShareDomainName")
            CheckUserandShareDomainName = False
        Finally
            ' Clearing these locals does not change the value already assigned to the function.
            parsedComputerName = Nothing
            parsedNetbiosDomainName = Nothing
            parsedDnsDomain = Nothing
            returnValue = Nothing
            checkcounter = 0
        End Try
    End Function

End Class
