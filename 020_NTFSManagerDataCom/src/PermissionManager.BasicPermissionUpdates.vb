' Updates NTFS access rules for one selected account (SelectedAccountSid) on the path in
' SharedFolder, using the entries of mGlob.shareEnum.Shares picked out by lstSelectedIndex. Public
' entry points check whether the path is a directory or a file and pass it to a private worker.
' The worker reads the Access section of the security descriptor, removes or adds
' FileSystemAccessRule objects for that SID, writes the descriptor back, and on non-local drives
' calls CheckandAllowInheritance. Workers share the class-level descriptor, info, SID and bUseDACL
' fields and overwrite them on each call, so two workers running at once would clobber each
' other's state. Except in PersistSpecialDenypermissions, failures are caught: they set
' IsErrorFreeStatus to False, add their message to ErrorDescription once, and go to the log.
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.Principal
Imports System.Security.AccessControl

Partial Public Class PermissionManager


    ''' <summary>
    ''' True when the descriptor's access rules were not protected (parent inheritance still on) at
    ''' the moment it was read. It is passed to CheckandAllowInheritance after the write, so it
    ''' reflects the state before this call's own changes.
    ''' </summary>
    Private bUseDACL As Boolean
    ''' <summary>
    ''' Access-only security descriptor of the folder being edited; each directory worker reloads it
    ''' before changing it, and the same field holds deny edits too.
    ''' </summary>
    Private sdAllowSDforFolder As DirectorySecurity
    ''' <summary>
    ''' Target of SetAccessControl for folders; rebuilt from the path every time the descriptor is
    ''' reloaded, so the two always refer to the same folder.
    ''' </summary>
    Private diAllowDirInfoFolder As DirectoryInfo
    ''' <summary>
    ''' File counterpart of the folder descriptor field, reloaded by each file worker before use.
    ''' </summary>
    Private sdAllowSDforFile As FileSecurity
    Private fiAllowDirInfoFile As FileInfo
    ''' <summary>
    ''' String form of SelectedAccountSid, turned back into a SecurityIdentifier for every rule
    ''' built in a loop, so all rules of one call target the same account.
    ''' </summary>
    Private strUserSID As String


    ''' <summary>
    ''' Entry point for clearing deny rights: it routes SharedFolder to the directory or file deny
    ''' worker, and a path that is neither is recorded as "&lt;path&gt; not found" instead of being
    ''' raised.
    ''' </summary>
    Public Sub RemoveBasicEmptyDenyRightsAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
            ' Directory is tested first, so a path that exists as a directory never reaches the
            ' file branch.
            If Directory.Exists(SharedFolder) = True Then
                UpdateBasicEmptyDenyRightsAccountForDir(SharedFolder)
            ElseIf File.Exists(SharedFolder) = True Then
                UpdateBasicEmptyDenyRightsAccountForFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                ' The Contains check keeps ErrorDescription free of repeated messages when the
                ' same path fails over several calls.
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                    ErrorDescription.Add(SharedFolder & " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "RemoveBasicEmptyDenyRightsAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyDenyRightsAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Strips allow rights of the selected account from a folder. Example: lstSelectedIndex holds
    ''' {2, 5}, Shares(2) is Allow with Modify and Shares(5) is Deny; only entry 2 is used, and
    ''' Modify is taken out of the SID's inheritable allow rules.
    ''' </summary>
    Private Sub RemoveBasicEmptyAllowRightsAccountforDir(strfolder As String)
        Dim Rights As FileSystemRights = 0
        Dim i As Integer
        Try
            diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
            ' Only the Access section is read, which is all the rule edits below need.
            sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
            ' Protected rules mean inheritance from the parent is blocked, so bUseDACL becomes
            ' False; this is sampled before any rule changes.
            If sdAllowSDforFolder.AreAccessRulesProtected Then
                bUseDACL = False
            Else
                bUseDACL = True
            End If
            SetStausTextnew(strfolder, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            strUserSID = SelectedAccountSid.ToString
            ' Each selected index points into mGlob.shareEnum.Shares; entries not selected are
            ' left alone, and an empty selection writes nothing.
            For i = 0 To lstSelectedIndex.Count - 1 'user selection check
                If mGlob.shareEnum.Shares(lstSelectedIndex(i)).AccessType = AccessType.Allow Then
                    Rights = mGlob.shareEnum.Shares(lstSelectedIndex(i)).Permissions
                    ' With True taken as -1 and False as 0, each And term yields Rights or 0, so
                    ' in effect the test passes when Rights is non-zero. Example: Rights = 0 gives
                    ' 0, the condition is False, and no removal is attempted.
                    If (Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And False) Then
                        ' The removal rule carries container and object inheritance with no
                        ' propagation flags; RemoveAccessRule takes these rights out of the SID's
                        ' allow rules that match those settings and leaves other rules as they
                        ' are.
                        Dim Rule As New FileSystemAccessRule(New SecurityIdentifier(strUserSID), Rights, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                        sdAllowSDforFolder.RemoveAccessRule(Rule)
                        ' The descriptor is written inside the loop, once per matching entry, so
                        ' earlier removals are already on disk if a later entry throws and the
                        ' Catch ends the method.
                        diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                    End If
                End If
            Next
            ' CheckandAllowInheritance runs only for non-local drives, with the protection state
            ' read at the start of this call.
            If IslocalDrive = False Then
                CheckandAllowInheritance(strfolder, bUseDACL)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyAllowRightsAccountforDir")
        End Try
    End Sub

    ''' <summary>
    ''' File version of the folder allow removal: same flow and the same non-zero rights test, but
    ''' rules have no inheritance flags, since a file has no children.
    ''' </summary>
    Private Sub RemoveBasicEmptyAllowRightsAccountforFile(strfile As String)
        Dim Rights As FileSystemRights = 0
        Dim i As Integer
        Try
            fiAllowDirInfoFile = New IO.FileInfo(strfile)
            sdAllowSDforFile = File.GetAccessControl(strfile, AccessControlSections.Access)
            If sdAllowSDforFile.AreAccessRulesProtected Then
                bUseDACL = False
            Else
                bUseDACL = True
            End If
            SetStausTextnew(strfile, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            strUserSID = SelectedAccountSid.ToString
            For i = 0 To lstSelectedIndex.Count - 1 'user selection check
                If mGlob.shareEnum.Shares(lstSelectedIndex(i)).AccessType = AccessType.Allow Then
                    Rights = mGlob.shareEnum.Shares(lstSelectedIndex(i)).Permissions
                    If ((Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And False)) Then
                        Dim Rule As New FileSystemAccessRule(New SecurityIdentifier(strUserSID), Rights, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Allow)
                        sdAllowSDforFile.RemoveAccessRule(Rule)
                        fiAllowDirInfoFile.SetAccessControl(sdAllowSDforFile)
                    End If
                End If
            Next
            ' As in the folder worker, this check runs once after the loop, not once per entry.
            If IslocalDrive = False Then
                CheckandAllowInheritance(strfile, bUseDACL)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyAllowRightsAccountforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Deny counterpart of the folder allow worker: only selected entries whose AccessType is Deny
    ''' are used, and those rights are removed from the SID's inheritable deny rules. Selection, the
    ''' non-zero test and the per-entry write follow RemoveBasicEmptyAllowRightsAccountforDir.
    ''' </summary>
    Private Sub UpdateBasicEmptyDenyRightsAccountForDir(strfolder As String)
        Dim Rights As FileSystemRights = 0
        Dim i As Integer
        Try
            diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
            sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
            If sdAllowSDforFolder.AreAccessRulesProtected Then
                bUseDACL = False
            Else
                bUseDACL = True
            End If
            SetStausTextnew(strfolder, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            strUserSID = SelectedAccountSid.ToString
            For i = 0 To lstSelectedIndex.Count - 1 'user selection check
                If mGlob.shareEnum.Shares(lstSelectedIndex(i)).AccessType = AccessType.Deny Then
                    Rights = mGlob.shareEnum.Shares(lstSelectedIndex(i)).Permissions
                    If ((Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And False)) Then
                        Dim Rule As New FileSystemAccessRule(New SecurityIdentifier(strUserSID), Rights, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Deny)
                        sdAllowSDforFolder.RemoveAccessRule(Rule)
                        diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                    End If
                End If
            Next
            If IslocalDrive = False Then
                CheckandAllowInheritance(strfolder, bUseDACL)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            ' The log entry uses the label RemoveBasicEmptyDenyRightsAccountforDir, so search the
            ' log under that name for failures of this method.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyDenyRightsAccountforDir")
        End Try
    End Sub

    ''' <summary>
    ''' File deny worker: Deny entries only, no inheritance flags, one descriptor write for each
    ''' entry that passes the non-zero test.
    ''' </summary>
    Private Sub UpdateBasicEmptyDenyRightsAccountForFile(strfile As String)
        Dim Rights As FileSystemRights = 0
        Dim i As Integer

        Try
            fiAllowDirInfoFile = New IO.FileInfo(strfile)
            sdAllowSDforFile = File.GetAccessControl(strfile, AccessControlSections.Access)
            If sdAllowSDforFile.AreAccessRulesProtected Then
                bUseDACL = False
            Else
                bUseDACL = True
            End If
            SetStausTextnew(strfile, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            strUserSID = SelectedAccountSid.ToString
            For i = 0 To lstSelectedIndex.Count - 1 'user selection check
                If mGlob.shareEnum.Shares(lstSelectedIndex(i)).AccessType = AccessType.Deny Then
                    Rights = mGlob.shareEnum.Shares(lstSelectedIndex(i)).Permissions
                    If ((Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And True) Or (Rights And False)) Then
                        Dim Rule As New FileSystemAccessRule(New SecurityIdentifier(strUserSID), Rights, InheritanceFlags.None, PropagationFlags.None, AccessControlType.Deny)
                        sdAllowSDforFile.RemoveAccessRule(Rule)
                        fiAllowDirInfoFile.SetAccessControl(sdAllowSDforFile)
                    End If
                End If
            Next
            If IslocalDrive = False Then
                CheckandAllowInheritance(strfile, bUseDACL)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            ' Logged under the RemoveBasicEmptyDenyRightsAccountforFile label, not this method's
            ' own name.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyDenyRightsAccountforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for adding basic allow rights: it routes SharedFolder to
    ''' UpdateBasicAllowpermissionforDir or UpdateBasicAllowpermissionforFile by type, and reports a
    ''' missing path the same way RemoveBasicEmptyDenyRightsAccount does.
    ''' </summary>
    Public Sub UpdateBasicAllowpermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")
            If Directory.Exists(SharedFolder) = True Then
                UpdateBasicAllowpermissionforDir(SharedFolder)
            ElseIf File.Exists(SharedFolder) = True Then
                UpdateBasicAllowpermissionforFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                    ErrorDescription.Add(SharedFolder & " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "UpdateBasicAllowpermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicAllowpermissiononAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Deny version of the dispatcher above; it routes to UpdateBasicDenypermissionforDir or
    ''' UpdateBasicDenypermissionforFile.
    ''' </summary>
    Public Sub UpdateBasicDenypermissiononAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
            If Directory.Exists(SharedFolder) = True Then
                UpdateBasicDenypermissionforDir(SharedFolder)
            ElseIf File.Exists(SharedFolder) = True Then
                UpdateBasicDenypermissionforFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                    ErrorDescription.Add(SharedFolder & " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "UpdateBasicDenypermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicDenypermissiononAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatcher for re-adding special allow entries; unlike the other entry points, it sets no
    ''' status text before dispatching.
    ''' </summary>
    Public Sub PersistSpecialAllowpermissions()
        Try
            If Directory.Exists(SharedFolder) = True Then
                PersistSpecialAllowpermissionsforDir(SharedFolder)
            ElseIf File.Exists(SharedFolder) = True Then
                PersistSpecialAllowpermissionsforFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                    ErrorDescription.Add(SharedFolder & " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "PersistSpecialAllowpermissions")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialAllowpermissions")
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here, so an exception from the status call, the existence checks or a worker
    ''' that does not catch its own errors reaches the caller and is not added to ErrorDescription.
    ''' </summary>
    Public Sub PersistSpecialDenypermissions()
        SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
        If Directory.Exists(SharedFolder) = True Then
            PersistSpecialDenypermissionsforDir(SharedFolder)
        ElseIf File.Exists(SharedFolder) = True Then
            PersistSpecialDenypermissionsforFile(SharedFolder)
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                ErrorDescription.Add(SharedFolder & " not found")
            End If
            mGlob.WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "PersistSpecialDenypermissions")
        End If
    End Sub

    ''' <summary>
    ''' Re-adds the selected explicit allow entries for the account to a folder. Entries with an
    ''' inheritance or propagation flag take the first branch, and entries with both set to None
    ''' take the second. Each write re-reads the descriptor first, so it starts from what is on
    ''' disk, including any change CheckandAllowInheritance made for an earlier entry.
    ''' </summary>
    Private Sub PersistSpecialAllowpermissionsforDir(strfolder As String)
        Dim inc As Integer = 0
        Dim i As Integer
        Dim nAllowFileSystemAccessRulefolder As FileSystemAccessRule
        Dim nAllowFolderSystemAccessRulefolder As FileSystemAccessRule
        Try
            For i = 0 To lstSelectedIndex.Count - 1
                inc = lstSelectedIndex(i)
                ' Inherited entries are skipped, because adding one here would create an explicit
                ' copy of a rule that comes from a parent.
                If mGlob.shareEnum.Shares(inc).AccessType = AccessType.Allow And mGlob.shareEnum.Shares(inc).Isinherited = False Then
                    ' The branch depends on whether the entry reaches children. Example:
                    ' ContainerInherit with PropagationFlags.None goes to the first branch; None
                    ' with None goes to the else branch.
                    If Not ((mGlob.shareEnum.Shares(inc).inheritanceflag = InheritanceFlags.None) And (mGlob.shareEnum.Shares(inc).Propagationflag = PropagationFlags.None)) Then
                        diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
                        ' The descriptor and its protection state are read before the value check
                        ' below, so a skipped entry still refreshes these shared fields.
                        sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
                        If sdAllowSDforFolder.AreAccessRulesProtected Then
                            bUseDACL = False
                        Else
                            bUseDACL = True
                        End If
                        strUserSID = SelectedAccountSid.ToString
                        ' Entries whose Permissions equal any of these three values are not added
                        ' in either branch.
                        If mGlob.shareEnum.Shares(inc).Permissions <> 268435456 And mGlob.shareEnum.Shares(inc).Permissions <> -536805376 And mGlob.shareEnum.Shares(inc).Permissions <> -1610612736 Then
                            ' The rule copies the entry's own rights, inheritance and propagation
                            ' flags, so the restored rule has the same scope as the listed entry.
                            nAllowFileSystemAccessRulefolder = New FileSystemAccessRule(New SecurityIdentifier(strUserSID), mGlob.shareEnum.Shares(inc).Permissions, mGlob.shareEnum.Shares(inc).inheritanceflag, mGlob.shareEnum.Shares(inc).Propagationflag, AccessControlType.Allow)
                            ' The rule is added to a freshly read descriptor and written at once,
                            ' so each entry's change lands on disk before the next entry is
                            ' handled.
                            sdAllowSDforFolder.AddAccessRule(nAllowFileSystemAccessRulefolder)
                            diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                            ' The inheritance check runs after each written entry, not once per
                            ' call, so a later entry reads a descriptor that already reflects it.
                            If IslocalDrive = False Then
                                CheckandAllowInheritance(strfolder, bUseDACL)
                            End If
                        End If
                    Else
                        If mGlob.shareEnum.Shares(inc).Permissions <> 268435456 And mGlob.shareEnum.Shares(inc).Permissions <> -536805376 And mGlob.shareEnum.Shares(inc).Permissions <> -1610612736 Then
                            If Not ((mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True)) Then
                                ' In this branch the descriptor is read only after both tests
                                ' pass.
                                diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
                                sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
                                If sdAllowSDforFolder.AreAccessRulesProtected Then
                                    bUseDACL = False
                                Else
                                    bUseDACL = True
                                End If
                                strUserSID = SelectedAccountSid.ToString
                                nAllowFolderSystemAccessRulefolder = New FileSystemAccessRule(New SecurityIdentifier(strUserSID), mGlob.shareEnum.Shares(inc).Permissions, mGlob.shareEnum.Shares(inc).inheritanceflag, mGlob.shareEnum.Shares(inc).Propagationflag, AccessControlType.Allow)
                                sdAllowSDforFolder.AddAccessRule(nAllowFolderSystemAccessRulefolder)
                                diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                                If IslocalDrive = False Then
                                    CheckandAllowInheritance(strfolder, bUseDACL)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The first failing entry ends the loop; entries already written stay on disk, and the
            ' remaining selected entries are not processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialAllowpermissionsforDir")
        End Try
    End Sub

    ''' <summary>
    ''' Deny counterpart of PersistSpecialAllowpermissionsforDir: it selects explicit Deny entries
    ''' and uses the same two branches. The first branch checks the three excluded values before
    ''' reading the descriptor, while the else branch reads the descriptor first and checks the
    ''' values afterwards.
    ''' </summary>
    Private Sub PersistSpecialDenypermissionsforDir(strfolder As String)
        Dim inc As Integer = 0
        Dim i As Integer
        Dim nDenyFileSystemAccessRulefolder, nDenyFolderSystemAccessRulefolder As FileSystemAccessRule
        Try
            For i = 0 To lstSelectedIndex.Count - 1
                inc = lstSelectedIndex(i)
                ' Same filter as the allow version: only selected Deny entries that are not
                ' inherited.
                If mGlob.shareEnum.Shares(inc).AccessType = AccessType.Deny And mGlob.shareEnum.Shares(inc).Isinherited = False Then
                    If Not ((mGlob.shareEnum.Shares(inc).inheritanceflag = InheritanceFlags.None) And (mGlob.shareEnum.Shares(inc).Propagationflag = PropagationFlags.None)) Then
                        If mGlob.shareEnum.Shares(inc).Permissions <> 268435456 And mGlob.shareEnum.Shares(inc).Permissions <> -536805376 And mGlob.shareEnum.Shares(inc).Permissions <> -1610612736 Then
                            diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
                            sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
                            If sdAllowSDforFolder.AreAccessRulesProtected Then
                                bUseDACL = False
                            Else
                                bUseDACL = True
                            End If
                            strUserSID = SelectedAccountSid.ToString
                            ' The deny rule takes the entry's rights and flags unchanged, so its
                            ' scope matches the listed entry.
                            nDenyFileSystemAccessRulefolder = New FileSystemAccessRule(New SecurityIdentifier(strUserSID), mGlob.shareEnum.Shares(inc).Permissions, mGlob.shareEnum.Shares(inc).inheritanceflag, mGlob.shareEnum.Shares(inc).Propagationflag, AccessControlType.Deny)
                            sdAllowSDforFolder.AddAccessRule(nDenyFileSystemAccessRulefolder)
                            diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                            If IslocalDrive = False Then
                                CheckandAllowInheritance(strfolder, bUseDACL)
                            End If
                        End If
                    Else

                        ' The descriptor is reloaded here before the three-value check, so
                        ' bUseDACL and strUserSID are refreshed even when that check later skips
                        ' the entry.
                        If Not ((mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True) Or (mGlob.shareEnum.Shares(inc).Permissions And True)) Then
                            diAllowDirInfoFolder = New IO.DirectoryInfo(strfolder)
                            sdAllowSDforFolder = Directory.GetAccessControl(strfolder, AccessControlSections.Access)
                            If sdAllowSDforFolder.AreAccessRulesProtected Then
                                bUseDACL = False
                            Else
                                bUseDACL = True
                            End If
                            strUserSID = SelectedAccountSid.ToString

                            ' Same three-value exclusion as the first branch, applied after the
                            ' descriptor has been read.
                            If mGlob.shareEnum.Shares(inc).Permissions <> 268435456 And mGlob.shareEnum.Shares(inc).Permissions <> -536805376 And mGlob.shareEnum.Shares(inc).Permissions <> -1610612736 Then
                                nDenyFolderSystemAccessRulefolder = New FileSystemAccessRule(New SecurityIdentifier(strUserSID), mGlob.shareEnum.Shares(inc).Permissions, mGlob.shareEnum.Shares(inc).inheritanceflag, mGlob.shareEnum.Shares(inc).Propagationflag, AccessControlType.Deny)
                                sdAllowSDforFolder.AddAccessRule(nDenyFolderSystemAccessRulefolder)
                                diAllowDirInfoFolder.SetAccessControl(sdAllowSDforFolder)
                                If IslocalDrive = False Then
                                    CheckandAllowInheritance(strfolder, bUseDACL)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' As in the allow version, an exception stops the loop at the failing entry, and deny
            ' rules already written stay in place.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialDenypermissionsforDir")
        End Try
    End Sub
End Class
