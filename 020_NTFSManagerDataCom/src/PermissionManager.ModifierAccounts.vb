' Adds, replaces and removes Windows access-control entries for the accounts a user picked,
' against the path held in SharedFolder, which may be a file or a folder. Each worker first reads
' the current access rules and notes whether they are protected from inheritance. It then loops
' over the chosen account names or the chosen indexes into mGlob.shareEnum.Shares, and on
' non-local drives calls CheckandAllowInheritance at the end. The methods share instance fields
' instead of passing values, so calls on one instance overwrite each other's targets, SIDs and
' names. Problems are gathered in ErrorDescription, each message once, IsErrorFreeStatus is
' cleared, and every occurrence is logged.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Partial Public Class PermissionManager

    ''' <summary>
    ''' Holds True when the target's access rules were not protected from inheritance at the moment
    ''' they were read. Each worker hands it to CheckandAllowInheritance for non-local drives.
    ''' </summary>
    Private isdirectory As Boolean
    ''' <summary>
    ''' Directory security read from SharedFolder by the directory replace and remove workers.
    ''' </summary>
    Private objDirecSecurity As DirectorySecurity
    ''' <summary>
    ''' DirectoryInfo for SharedFolder, rebuilt each time a directory worker starts.
    ''' </summary>
    Private objdirectory As DirectoryInfo
    ''' <summary>
    ''' FileInfo for SharedFolder. The file workers write the edited objfilesecurity back through
    ''' it.
    ''' </summary>
    Private objFileInfo As FileInfo
    ''' <summary>
    ''' Access type (allow or deny) given to each rule that AddSelectedModifierAccountsforFile
    ''' builds.
    ''' </summary>
    Private acc As AccessControlType
    ''' <summary>
    ''' Rights mask given to each rule that AddSelectedModifierAccountsforFile builds.
    ''' </summary>
    Private right As FileSystemRights
    ''' <summary>
    ''' Trimmed name of the account being processed. It is reused in status text and error messages,
    ''' so it always reflects the latest loop pass.
    ''' </summary>
    Private selectedModifierAVname As String
    ''' <summary>
    ''' Account name looked up from SelectedAccountIndex for the entry being replaced. It is Nothing
    ''' when the index has no entry.
    ''' </summary>
    Private selectedModifierAName As String
    ''' <summary>
    ''' Root path recorded when a replace run starts, before any traversal works below it.
    ''' </summary>
    Private actualFolderName As String
#Region "Multithreading for ADD Account"
    ''' <summary>
    ''' Adds one access rule per selected account to a single file's ACL. The rules are gathered in
    ''' objfilesecurity and then applied together after the loop.
    ''' </summary>
    Private Sub AddSelectedModifierAccountsforFile()
        Dim mod_acc As String = String.Empty
        Dim selaccname As String
        Try
            objFileInfo = New FileInfo(SharedFolder)
            objfilesecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)
            ' Captured before any rule is added, so the inheritance check at the end sees the
            ' ACL's original protection state.
            If objfilesecurity.AreAccessRulesProtected Then
                isdirectory = False
            Else
                isdirectory = True
            End If
            For Each selaccname In SelectedAccounts
                selectedModifierAVname = selaccname.Trim
                SetStausTextnew(SharedFolder, selectedModifierAVname, "Adding permissions for the selected accounts...", "")
                ' Resolves the name to a SID string. An empty result means the account could not
                ' be resolved and sends it to the error branch.
                sid_Value = GetSidValue(selectedModifierAVname, SharedFolder)
                If sid_Value <> String.Empty Then
                    ' The empty branches mean a same-domain or trusted-domain account goes
                    ' straight on. Otherwise a warning is recorded, but the rule is still added
                    ' below.
                    If CheckUserandShareDomainName(SharedFolder, selectedModifierAVname) Then
                    ElseIf CheckTrustedDomain(SharedFolder, selectedModifierAVname) Then
                    Else
                        ErrorDescription.Add("The domains for the share path """ & SharedFolder & """ and the user name """ & selectedModifierAVname & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                        WriteToLog(Err.Number, "The domains for the share path """ & SharedFolder & """ and the user name """ & selectedModifierAVname & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
                    End If
                    ' Files cannot pass permissions on, so the rule carries no inheritance or
                    ' propagation flags. It is built from the resolved SID, not the name.
                    Dim objacessrule As New FileSystemAccessRule(New SecurityIdentifier(sid_Value), right, InheritanceFlags.None, PropagationFlags.None, acc)
                    objfilesecurity.AddAccessRule(objacessrule)
                Else
                    IsErrorFreeStatus = False
                    ' The Contains check keeps ErrorDescription free of repeats when the same
                    ' account fails again. The log line is still written every time.
                    If Not ErrorDescription.Contains("Unable to add the account """ & selectedModifierAVname & """ to the file """ & SharedFolder & """permission list") Then
                        ErrorDescription.Add("Unable to add the account """ & selectedModifierAVname & """ to the file """ & SharedFolder & """permission list")
                    End If
                    WriteToLog(Err.Number, "Unable to add the account """ & selectedModifierAVname & """ to the file """ & SharedFolder & """permission list", "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
                End If
            Next
            ' Runs once after the loop, so all accounts added above are written in a single call.
            ' If one account fails to resolve, the others are still applied.
            setFilecontroller(objfilesecurity, objFileInfo)
            If Not IslocalDrive Then
                CheckandAllowInheritance(SharedFolder, isdirectory)

            End If
        Catch ex As Exception
            ' Any exception stops the remaining accounts. Rules not yet passed to
            ' setFilecontroller are not written.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddSelectedModifierAccountsforFile")
        End Try
    End Sub


#End Region
#Region "Multithreading for replace account"
    ''' <summary>
    ''' Entry point for replacing accounts. It picks one traversal strategy for sub-folders,
    ''' optionally handles files, and then always processes the root. The level options are checked
    ''' in a fixed order: leaf nodes first, then on-level, up-to-level, after-level, and finally
    ''' plain sub-folders. So if both ApplyLeafNodes and ApplyonNlevel are set, only the leaf-node
    ''' routine runs.
    ''' </summary>
    Public Sub ReplaceSelectedModifierAccounts(ByVal ReplaceSid As SecurityIdentifier, ByVal ApplySubDirs As Boolean, ByVal ApplySubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        SetStausTextnew(GetPathNameFromUNCPath(SharedFolder), "", "Replacing permissions for the selected accounts...", "")
        actualFolderName = SharedFolder
        If Directory.Exists(SharedFolder) Then
            If ApplySubDirs And ApplyLeafNodes Then
                TraverseDirstoReplaceModifierAccountOnLeafNodes(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplySubDirs And ApplyonNlevel Then
                TraverseShareforOnlyNthLevelFolderstoReplaceModifierAccount(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplySubDirs And ApplyUptoNlevel Then
                TraverseShareforSpecificleveltoReplaceModifierAccount(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplySubDirs And ApplyafterNlevel Then
                TraverseSharesAfterNthleveltoReplaceModifierAccount(ReplaceSid, SharedFolder, ApplySubFiles)
            ElseIf ApplySubDirs Then
                TraverseSharetoReplaceModifierAccount(ReplaceSid, SharedFolder)
            End If
            ' When sub-folders and a level option or leaf nodes are chosen, that routine handles
            ' sub-files through ApplySubFiles, so they are not processed a second time here.
            If ApplySubFiles And (Not ApplySubDirs Or (Not ApplyafterNlevel And Not ApplyUptoNlevel And Not ApplyonNlevel And Not ApplyLeafNodes)) Then
                TraverseFilestoReplaceModifierAccount(ReplaceSid, SharedFolder)
            End If
            ' The root folder is replaced last, after any children, whichever traversal ran.
            ReplaceSelectedModifierRootDirAccounts(ReplaceSid, SharedFolder)
        ElseIf File.Exists(SharedFolder) Then
            ' A plain file target skips all traversal and only its own ACL is changed.
            ReplaceSelectedModifierRootFileAccounts(ReplaceSid, SharedFolder)
        Else
            ' The path is neither an existing directory nor an existing file, so the run is
            ' recorded as failed without touching any ACL.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                ErrorDescription.Add(SharedFolder & " not found")
            End If

            WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "ReplaceSelectedModifierAccounts")
        End If
    End Sub

    ''' <summary>
    ''' Replaces each selected ACL entry of the root directory with each selected account. Every
    ''' index in lstSelectedIndex is paired with every name in SelectedAccounts, so 2 indexes and 3
    ''' accounts make 6 ReplaceselectedACL calls.
    ''' </summary>
    Private Sub ReplaceSelectedModifierAccountsforDir(ByVal ReplaceSid As SecurityIdentifier)
        Dim selectedIndex As Integer
        Dim selectedaccountname As String
        Dim selectedindexes As Integer
        Dim selectedaccount As String
        Try
            objdirectory = New DirectoryInfo(SharedFolder)
            objDirecSecurity = Directory.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If objDirecSecurity.AreAccessRulesProtected Then
                isdirectory = False
            Else
                isdirectory = True
            End If

            ' The two branches do the same work. They differ only in the last argument to
            ' ReplaceselectedACL: True when more than one entry is selected, False for a single
            ' entry or none.
            If lstSelectedIndex.Count > 1 Then
                For Each selectedIndex In lstSelectedIndex
                    For Each selectedaccountname In SelectedAccounts
                        selectedModifierAVname = selectedaccountname.Trim
                        SetStausTextnew(SharedFolder, selectedModifierAVname, "Replacing permissions for the selected accounts...", "")
                        ' The SID is resolved again for every index, because the inner loop reruns
                        ' for each selected entry.
                        sid_Value = GetSidValue(selectedModifierAVname, SharedFolder)
                        If sid_Value <> String.Empty Then
                            ' TryGetValue leaves selectedModifierAName as Nothing when the index
                            ' is missing, and that Nothing is passed on.
                            SelectedAccountIndex.TryGetValue(selectedIndex, selectedModifierAName)
                            ReplaceselectedACL(selectedIndex, selectedModifierAName, sid_Value, True)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(selectedIndex, selectedModifierAName)
                            ' The message names both the old and new account, so the same failure
                            ' for the same pair is listed once.
                            If Not ErrorDescription.Contains("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            WriteToLog(Err.Number, "Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                Next

            Else
                For Each selectedindexes In lstSelectedIndex

                    For Each selectedaccount In SelectedAccounts
                        selectedModifierAVname = selectedaccount.Trim
                        SetStausTextnew(SharedFolder, selectedModifierAVname, "Replacing permissions for the selected accounts...", "")
                        sid_Value = GetSidValue(selectedModifierAVname, SharedFolder)
                        If sid_Value <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(selectedindexes, selectedModifierAName)
                            ReplaceselectedACL(selectedindexes, selectedModifierAName, sid_Value, False)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(selectedindexes, selectedModifierAName)
                            If Not ErrorDescription.Contains("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            WriteToLog(Err.Number, "Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
                        End If
                    Next
                Next
            End If

            ' The directory's own ACL is not written in this method. Only the inheritance check
            ' runs here, and only for non-local drives.
            If Not IslocalDrive Then
                CheckandAllowInheritance(SharedFolder, isdirectory)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforDir")
        End Try
    End Sub

    ''' <summary>
    ''' File counterpart of the directory replace. It pairs each selected entry index with each
    ''' selected account and hands the pair to ReplaceFileACL.
    ''' </summary>
    Private Sub ReplaceSelectedModifierAccountsforFile(ByVal ReplaceSid As SecurityIdentifier)
        Dim selectedIndex As Integer
        Dim selectedaccountname As String
        Dim selectedindexes As Integer
        Dim selectedaccount As String
        Try
            objFileInfo = New FileInfo(SharedFolder)
            objfilesecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)

            If objfilesecurity.AreAccessRulesProtected Then
                isdirectory = False
            Else
                isdirectory = True
            End If

            ' Unlike the directory version, both branches call ReplaceFileACL with identical
            ' arguments. The count test does not change the result here.
            If lstSelectedIndex.Count > 1 Then
                For Each selectedIndex In lstSelectedIndex
                    For Each selectedaccountname In SelectedAccounts
                        selectedModifierAVname = selectedaccountname.Trim
                        SetStausTextnew(SharedFolder, selectedModifierAVname, "Replacing permissions for the selected accounts...", "")
                        sid_Value = GetSidValue(selectedModifierAVname, SharedFolder)
                        If sid_Value <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(selectedIndex, selectedModifierAName)
                            ReplaceFileACL(selectedIndex, selectedModifierAName, sid_Value)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(selectedIndex, selectedModifierAName)
                            ' The text says "directory" although the target here is a file. The
                            ' same wording is used for the duplicate check, the list and the log.
                            If Not ErrorDescription.Contains("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            WriteToLog(Err.Number, "Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
                        End If
                    Next
                Next

            Else
                For Each selectedindexes In lstSelectedIndex
                    For Each selectedaccount In SelectedAccounts
                        selectedModifierAVname = selectedaccount.Trim
                        SetStausTextnew(SharedFolder, selectedModifierAVname, "Replacing permissions for the selected accounts...", "")
                        sid_Value = GetSidValue(selectedModifierAVname, SharedFolder)
                        If sid_Value <> String.Empty Then
                            SelectedAccountIndex.TryGetValue(selectedindexes, selectedModifierAName)
                            ReplaceFileACL(selectedindexes, selectedModifierAName, sid_Value)
                        Else
                            IsErrorFreeStatus = False
                            SelectedAccountIndex.TryGetValue(selectedindexes, selectedModifierAName)
                            If Not ErrorDescription.Contains("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.") Then
                                ErrorDescription.Add("Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.")
                            End If
                            WriteToLog(Err.Number, "Unable to replace '" & selectedModifierAName & "' with '" & selectedModifierAVname & "' in the permission list of '" & SharedFolder & "' directory.", "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
                        End If
                    Next
                Next
            End If

            ' The inheritance check runs after all pairs are attempted, using the protection state
            ' read at the start.
            If Not IslocalDrive Then
                CheckandAllowInheritance(SharedFolder, isdirectory)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedModifierAccountsforfile")
        End Try
    End Sub

#End Region
#Region "Multithreading for remove account"
    ''' <summary>
    ''' Removes each selected ACL entry from the directory. It tells
    ''' checkandRemoveSelectedAccountforDir whether more than one entry was picked.
    ''' </summary>
    Private Sub RemoveSelectedModifierAccountstoRemoveforDir()
        Dim mod_acc As String = String.Empty
        Dim selectedIndex As Integer
        Dim selectedindexes As Integer
        Try
            objdirectory = New DirectoryInfo(SharedFolder)
            objDirecSecurity = Directory.GetAccessControl(SharedFolder, AccessControlSections.Access)

            If objDirecSecurity.AreAccessRulesProtected Then
                isdirectory = False
            Else
                isdirectory = True
            End If
            If lstSelectedIndex.Count > 1 Then
                For Each selectedIndex In lstSelectedIndex
                    ' Each index maps to the display name used in status text. The name is Nothing
                    ' if the index is absent from SelectedAccountIndex.
                    Me.SelectedAccountIndex.TryGetValue(selectedIndex, mod_acc)
                    SetStausTextnew(SharedFolder, mod_acc, "Removing the selected account...", "")
                    ' The True/False argument is the only difference between the two branches.
                    checkandRemoveSelectedAccountforDir(selectedIndex, mod_acc, True)
                Next
            Else
                For Each selectedindexes In lstSelectedIndex
                    Me.SelectedAccountIndex.TryGetValue(selectedindexes, mod_acc)
                    SetStausTextnew(SharedFolder, mod_acc, "Removing the selected account...", "")
                    checkandRemoveSelectedAccountforDir(selectedindexes, mod_acc, False)
                Next
            End If
            If Not IslocalDrive Then
                CheckandAllowInheritance(SharedFolder, isdirectory)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemoveforDir")
        End Try
    End Sub

    ''' <summary>
    ''' Removes each selected ACL entry from a single file. Both branches make the same call, so the
    ''' entry count does not change the outcome.
    ''' </summary>
    Private Sub RemoveSelectedModifierAccountstoRemoveforFile()
        Dim mod_acc As String = String.Empty
        Dim selectedIndex As Integer
        Dim selectedindexes As Integer
        Try
            objFileInfo = New FileInfo(SharedFolder)
            objfilesecurity = File.GetAccessControl(SharedFolder, AccessControlSections.Access)
            If objfilesecurity.AreAccessRulesProtected Then
                isdirectory = False
            Else
                isdirectory = True
            End If
            ' Each entry is handled and written back on its own. A failure on one index is caught
            ' inside the helper, and the loop goes on to the next.
            If lstSelectedIndex.Count > 1 Then
                For Each selectedIndex In lstSelectedIndex
                    Me.SelectedAccountIndex.TryGetValue(selectedIndex, mod_acc)
                    SetStausTextnew(SharedFolder, mod_acc, "Removing the selected account...", "")
                    checkandremoveSelectedAccountforFile(selectedIndex, mod_acc)
                Next
            Else
                For Each selectedindexes In lstSelectedIndex
                    Me.SelectedAccountIndex.TryGetValue(selectedindexes, mod_acc)
                    SetStausTextnew(SharedFolder, mod_acc, "Removing the selected account...", "")
                    checkandremoveSelectedAccountforFile(selectedindexes, mod_acc)
                Next
            End If

            ' The inheritance check runs once after every selected entry has been tried.
            If Not IslocalDrive Then
                CheckandAllowInheritance(SharedFolder, isdirectory)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemoveforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Removes one entry from the file's ACL, taking its SID, inheritance flags, propagation flags
    ''' and access type from mGlob.shareEnum.Shares at that index. The rule is then rebuilt to match
    ''' the stored entry.
    ''' </summary>
    Private Sub checkandremoveSelectedAccountforFile(ByVal selIndex As Integer, ByVal selectAccountName As String)
        Try
            ' Only explicit entries can be removed. An inherited entry belongs to the parent, so
            ' it is reported as an error instead.
            If Not mGlob.shareEnum.Shares(selIndex).Isinherited Then

                sid_Value = mGlob.shareEnum.Shares(selIndex).Sidvalue.ToString
                ' Example: if the stored Permissions equals 268435456, or either of the other two
                ' values listed, the else branch uses RemoveAccessRuleAll. Any other value goes
                ' through RemoveAccessRule with FullControl.
                If Not (mGlob.shareEnum.Shares(selIndex).Permissions = CType(-1610612736, System.Security.AccessControl.FileSystemRights) Or mGlob.shareEnum.Shares(selIndex).Permissions = CType(-536805376, System.Security.AccessControl.FileSystemRights) Or mGlob.shareEnum.Shares(selIndex).Permissions = CType(268435456, System.Security.AccessControl.FileSystemRights)) Then
                    ' Flags and access type are copied from the stored entry so the rule matches
                    ' that entry's identity, flags and type. Passing FullControl as the rights
                    ' asks for all rights of the matching rule to be removed.
                    Dim objFileSystemAccessRule As New FileSystemAccessRule(New SecurityIdentifier(sid_Value), FileSystemRights.FullControl, CType(CInt(mGlob.shareEnum.Shares(selIndex).inheritanceflag), System.Security.AccessControl.InheritanceFlags), CType(CInt(mGlob.shareEnum.Shares(selIndex).Propagationflag), System.Security.AccessControl.PropagationFlags), CType(CInt(mGlob.shareEnum.Shares(selIndex).AccessType), System.Security.AccessControl.AccessControlType))
                    objfilesecurity.RemoveAccessRule(objFileSystemAccessRule)
                    ' Written back straight away, so each removal is saved even if a later index
                    ' fails.
                    objFileInfo.SetAccessControl(objfilesecurity)
                Else
                    Dim objFileSystemAccessRule As New FileSystemAccessRule(New SecurityIdentifier(sid_Value), FileSystemRights.FullControl, CType(CInt(mGlob.shareEnum.Shares(selIndex).inheritanceflag), System.Security.AccessControl.InheritanceFlags), CType(CInt(mGlob.shareEnum.Shares(selIndex).Propagationflag), System.Security.AccessControl.PropagationFlags), CType(CInt(mGlob.shareEnum.Shares(selIndex).AccessType), System.Security.AccessControl.AccessControlType))
                    ' RemoveAccessRuleAll drops every rule for this SID with the same access type,
                    ' whatever its rights. This covers stored masks that a plain rights match
                    ' would not remove.
                    objfilesecurity.RemoveAccessRuleAll(objFileSystemAccessRule)
                    objFileInfo.SetAccessControl(objfilesecurity)
                End If
            Else
                IsErrorFreeStatus = False
                ' Added without the Contains check used elsewhere, so removing the same inherited
                ' account twice lists the message twice.
                ErrorDescription.Add("Unable to remove the account: " & selectAccountName & " from the file " & SharedFolder & " permission list, because the account permissions are inherited from its parent")
                WriteToLog(Err.Number, "Unable to remove the account: " & selectAccountName & " from the file " & SharedFolder & " permission list, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandRemoveSelectedAccountforFile")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "checkandRemoveSelectedAccountforFile")
        End Try
    End Sub

#End Region
End Class
