' Applies advanced NTFS permission changes for one account on the path held in SharedFolder, which
' may be a directory or a file. Each public entry point checks whether the path exists as a
' directory or as a file and hands off to a private variant. That variant loads the access rules
' into the shared fields DirSd and drinfo, or flsecurity and flinfo, rewrites the account's rule
' and writes the descriptor back. The checkandReplace and checkandRemove helpers read one entry of
' mGlob.shareEnum.Shares and change that same shared descriptor, so the descriptor must be loaded
' before they run. Exceptions raised inside the Try blocks are caught: the method sets
' IsErrorFreeStatus to False, adds the message to ErrorDescription once and logs it through
' mGlob.WriteToLog.
Imports NTFSSecurityManagementSuiteCommon
Imports System.DirectoryServices
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Management.Automation


Partial Public Class PermissionManager
    ''' <summary>
    ''' The update methods set this to False when the loaded access rules are protected from
    ''' inheritance and to True when they are not, then pass it to CheckandAllowInheritance.
    ''' </summary>
    Dim IspermissionProtected As Boolean
    ''' <summary>
    ''' Directory descriptor shared by the directory update methods and the directory helpers. It
    ''' holds only the access section as loaded, and every change to it is written back through
    ''' drinfo.SetAccessControl.
    ''' </summary>
    Dim DirSd As Security.AccessControl.DirectorySecurity
    ' input parameter
    Dim drinfo As DirectoryInfo
    ''' <summary>
    ''' File counterpart of DirSd. The file update methods load it, and changes are written back
    ''' through flinfo.
    ''' </summary>
    Dim flsecurity As System.Security.AccessControl.FileSecurity
    ''' <summary>
    ''' FileInfo for the file whose rules sit in flsecurity. The file helpers write through it, so
    ''' it must point at the same file that flsecurity was read from.
    ''' </summary>
    Dim flinfo As FileInfo
    ''' <summary>
    ''' SID string for the rule being built. The update methods fill it from SelectedAccountSid, and
    ''' the check helpers overwrite it with the SID of their Shares entry.
    ''' </summary>
    Dim selectedSid As String

    ''' <summary>
    ''' Swaps the account of one non-inherited entry of mGlob.shareEnum.Shares for
    ''' selectedSecuritySid on the directory in DirSd. The entry keeps its rights, inheritance and
    ''' propagation flags and access type. DirSd and drinfo must already be set for that directory.
    ''' Inherited entries are left unchanged and only record an error for selectedAccName.
    ''' </summary>
    Private Sub checkandReplaceSelectedAccountforDir(ByVal sharesIndex As Integer, ByVal selectedSecuritySid As String, ByVal selectedAccName As String, ByVal IspermissionProtected As Boolean)
        Try
            ' Inherited entries come from the parent's ACL and cannot be removed from this
            ' directory's own rules, so they take the error branch instead.
            If mGlob.shareEnum.Shares(sharesIndex).Isinherited = False Then
                ' This overwrites the shared selectedSid, so it now holds the old account from the
                ' entry rather than SelectedAccountSid.
                selectedSid = mGlob.shareEnum.Shares(sharesIndex).Sidvalue.ToString
                ' Entries whose Permissions equal one of these three values take the second
                ' branch, which removes every rule of this access type for the old SID.
                If Not (mGlob.shareEnum.Shares(sharesIndex).Permissions = &HA0000000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &HE0010000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &H10000000) Then
                    ' The rule is rebuilt from every field of the entry, because
                    ' RemoveAccessRuleSpecific removes only a rule with the same SID, rights,
                    ' flags and type, and removes nothing when none matches.
                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)

                    DirSd.RemoveAccessRuleSpecific(newAllowRule)
                    ' Writing once after the removal and again after the add means that if the add
                    ' throws, the directory keeps the removal without the replacement, and the
                    ' Catch only records the error.
                    drinfo.SetAccessControl(DirSd)
                    ' The replacement copies each field of the entry except the SID. For example,
                    ' an entry granting the old SID Modify with ContainerInherit becomes the same
                    ' Modify grant for selectedSecuritySid.
                    Dim newAllowRule2 As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSecuritySid), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)
                    ' now add the group and give it rights:
                    DirSd.AddAccessRule(newAllowRule2)
                    drinfo.SetAccessControl(DirSd)
                Else

                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)

                    ' RemoveAccessRuleAll ignores the rights and flags of the rule passed in. It
                    ' drops every rule of the old SID that has the same access type, so an entry
                    ' whose Permissions is &H10000000 clears all of that SID's Allow rules, or all
                    ' its Deny rules, before the new one is added.
                    DirSd.RemoveAccessRuleAll(newAllowRule)
                    drinfo.SetAccessControl(DirSd)
                    ' The new rule again keeps the entry's original Permissions. Only the rules
                    ' removed differ from the first branch.
                    Dim newAllowRule2 As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSecuritySid.ToString), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)
                    ' now add the group and give it rights:
                    DirSd.AddAccessRule(newAllowRule2)
                    drinfo.SetAccessControl(DirSd)
                End If
            Else
                ' The message is added to ErrorDescription only when the identical text is not
                ' already there, so repeated calls for one account and path list it once. The log
                ' entry is written on every call.
                IsErrorFreeStatus = False
                If ErrorDescription.Contains("Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent") = False Then
                    ErrorDescription.Add("Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent")
                End If
                mGlob.WriteToLog(Err.Number, "Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
            End If
        Catch ex As Exception
            ' Inside Catch, Err reflects the caught exception, and its description is added to
            ' ErrorDescription only once, like the messages above.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "checkandReplaceSelectedAccountforDir")
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart of the directory replace helper, working on flsecurity and flinfo, which
    ''' must already hold the file's rules. Unlike the directory version, the removal rule here
    ''' always carries FullControl rather than the entry's own rights. The added rule still keeps
    ''' the entry's rights.
    ''' </summary>
    Private Sub checkandReplaceSelectedAccountforFile(ByVal sharesIndex As Integer, ByVal selectedSecuritySid As String, ByVal selectedAccName As String)
        Try
            If mGlob.shareEnum.Shares(sharesIndex).Isinherited = False Then
                selectedSid = mGlob.shareEnum.Shares(sharesIndex).Sidvalue.ToString
                ' These are the same three values as for directories. They choose removal of every
                ' rule of this access type for the old SID.
                If Not (mGlob.shareEnum.Shares(sharesIndex).Permissions = &HA0000000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &HE0010000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &H10000000) Then

                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), System.Security.AccessControl.FileSystemRights.FullControl, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)

                    ' RemoveAccessRule strips FullControl rights from the old SID's rules that
                    ' have this access type, so the entry's own Permissions value is not needed to
                    ' match them.
                    flsecurity.RemoveAccessRule(newAllowRule)
                    flinfo.SetAccessControl(flsecurity)
                    ' The replacement takes its rights from the entry. For example, an entry with
                    ' ReadAndExecute gives selectedSecuritySid ReadAndExecute even though
                    ' FullControl was used for the removal.
                    Dim newAllowRule2 As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSecuritySid), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)
                    ' now add the group and give it rights:
                    flsecurity.AddAccessRule(newAllowRule2)
                    flinfo.SetAccessControl(flsecurity)
                Else
                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), System.Security.AccessControl.FileSystemRights.FullControl, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)

                    ' Removes every rule of the old SID with the same access type, whatever the
                    ' rights and flags of the rule passed in.
                    flsecurity.RemoveAccessRuleAll(newAllowRule)
                    flinfo.SetAccessControl(flsecurity)
                    Dim newAllowRule2 As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSecuritySid), mGlob.shareEnum.Shares(sharesIndex).Permissions, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)
                    ' now add the group and give it rights:
                    flsecurity.AddAccessRule(newAllowRule2)
                    flinfo.SetAccessControl(flsecurity)
                End If
            Else
                IsErrorFreeStatus = False
                ' The wording is the same as in the directory helper, so a file failure and a
                ' directory failure for the same account and path share one entry in
                ' ErrorDescription.
                If ErrorDescription.Contains("Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent") = False Then
                    ErrorDescription.Add("Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent")
                End If
                mGlob.WriteToLog(Err.Number, "Unable to replace '" + selectedAccName + "' in the permission list of '" + SharedFolder + "' directory, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandReplaceSelectedAccountforFile")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "checkandReplaceSelectedAccountforFile")
        End Try
    End Sub
    ''' <summary>
    ''' This function remove the account from the selected securityGrouplist.
    ''' </summary>
    ''' <param name="sharesIndex">selected Group index</param>
    Private Sub checkandRemoveSelectedAccountforDir(ByVal sharesIndex As Integer, ByVal selectedAccName As String, ByVal IspermissionProtected As Boolean)
        ' Removes the account of one non-inherited Shares entry from the directory in DirSd and
        ' adds nothing in its place. Like the replace helper, it needs DirSd and drinfo loaded for
        ' the directory first.
        Try
            If mGlob.shareEnum.Shares(sharesIndex).Isinherited = False Then
                selectedSid = mGlob.shareEnum.Shares(sharesIndex).Sidvalue.ToString
                If Not (mGlob.shareEnum.Shares(sharesIndex).Permissions = &HA0000000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &HE0010000 Or mGlob.shareEnum.Shares(sharesIndex).Permissions = &H10000000) Then
                    ' For any Permissions value outside the three listed, this FullControl rule
                    ' strips those rights from the SID's rules that have the entry's access type.
                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), System.Security.AccessControl.FileSystemRights.FullControl, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)

                    '// remove a rule with FullControl rights:
                    DirSd.RemoveAccessRule(newAllowRule)
                    drinfo.SetAccessControl(DirSd)
                Else
                    Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), System.Security.AccessControl.FileSystemRights.FullControl, mGlob.shareEnum.Shares(sharesIndex).inheritanceflag, mGlob.shareEnum.Shares(sharesIndex).Propagationflag, mGlob.shareEnum.Shares(sharesIndex).AccessType)
                    ' For the three listed values, every rule of the SID with this access type
                    ' goes, whatever its rights or flags.
                    DirSd.RemoveAccessRuleAll(newAllowRule)
                    drinfo.SetAccessControl(DirSd)
                End If

            Else
                ' This message differs from the replace helpers' message, so remove failures and
                ' replace failures appear as separate entries in ErrorDescription and the log.
                IsErrorFreeStatus = False
                If ErrorDescription.Contains("Unable to remove the account " + selectedAccName + " from the directory " + SharedFolder + " permission list, because the account permissions are inherited from its parent") = False Then
                    ErrorDescription.Add("Unable to remove the account " + selectedAccName + " from the directory " + SharedFolder + " permission list, because the account permissions are inherited from its parent")
                End If
                mGlob.WriteToLog(Err.Number, "Unable to remove the account " + selectedAccName + " from the directory " + SharedFolder + " permission list, because the account permissions are inherited from its parent", "DataCom-Permission Manager", "checkandRemoveSelectedAccountforDir")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "checkandRemoveSelectedAccountforDir")
        End Try

    End Sub
    ''' <summary>
    ''' This function update the advanced permission for the account (allow permission)
    ''' </summary>
    Public Sub UpdateAdvancedAllowpermissiononAccount()
        ' Entry point for granting Allowpermissions to the selected account on SharedFolder. A
        ' path that is neither an existing directory nor an existing file records a "not found"
        ' error once and changes nothing.
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")

            ' The directory check comes first, so a path that exists as a directory never reaches
            ' the file branch.
            If System.IO.Directory.Exists(SharedFolder) = True Then
                UpdateAdvancedAllowpermissiononAccountforDir(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) = True Then
                UpdateAdvancedAllowpermissiononAccountforFile(SharedFolder)
            Else
                ' Err.Number is logged here without a caught exception, so it carries whatever Err
                ' held before this call.
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder + " not found") = False Then
                    ErrorDescription.Add(SharedFolder + " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder + " not found", "DataCom-Permission Manager", "UpdateAdvancedAllowpermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedAllowpermissiononAccount")

        End Try
    End Sub
    ''' <summary>
    ''' This function update the advanced allow permission on the folder.
    ''' </summary>
    Private Sub UpdateAdvancedAllowpermissiononAccountforDir(ByVal fullfolderpath As String)
        ' Loads the directory's access rules into DirSd and drinfo, then sets one Allow rule for
        ' SelectedAccountSid built from Allowpermissions, Inheritenceflag and Propagationflag.
        Try
            drinfo = New System.IO.DirectoryInfo(fullfolderpath)
            ' Only the access section is requested, so owner, group and audit data are not read
            ' into DirSd.
            DirSd = System.IO.Directory.GetAccessControl(fullfolderpath, AccessControlSections.Access)
            ' IspermissionProtected ends up as the inverse of AreAccessRulesProtected: it is True
            ' when the rules still inherit from the parent.
            If DirSd.AreAccessRulesProtected Then
                IspermissionProtected = False
            Else
                IspermissionProtected = True
            End If
            SetStausTextnew(fullfolderpath, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            selectedSid = SelectedAccountSid.ToString
            ' The rule does not use i, so each entry in lstSelectedIndex applies the same Set
            ' again. With an empty list no rule is set and nothing is written, yet
            ' CheckandAllowInheritance still runs for a non-local drive.
            For Each i As Integer In lstSelectedIndex
                Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), Allowpermissions, Inheritenceflag, Propagationflag, AccessControlType.Allow)
                ' now add the group and give it rights:
                DirSd.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Set, newAllowRule, True)
                ' ModifyAccessRule with Set removed every Allow rule this SID had on the directory
                ' and added the new one, and only this call persists that. For example, an account
                ' holding Read and Write as separate rules ends with just Allowpermissions.
                drinfo.SetAccessControl(DirSd)
            Next
            ' Inheritance is handled afterwards only when the path is not on a local drive, using
            ' the protection state read before the change.
            If IslocalDrive = False Then
                CheckandAllowInheritance(fullfolderpath, IspermissionProtected)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedAllowpermissiononAccountforDir")
        End Try
    End Sub
    ''' <summary>
    ''' This function update the advanced allow permission on the file.
    ''' </summary>
    Private Sub UpdateAdvancedAllowpermissiononAccountforFile(ByVal fullfilepath As String)
        Try
            ' The steps are the same as in the directory version, but the file's descriptor goes
            ' into flsecurity and flinfo.
            flinfo = New System.IO.FileInfo(fullfilepath)
            flsecurity = System.IO.File.GetAccessControl(fullfilepath, AccessControlSections.Access)
            ' The same inversion applies: a protected file gives False.
            If flsecurity.AreAccessRulesProtected Then
                IspermissionProtected = False
            Else
                IspermissionProtected = True
            End If

            SetStausTextnew(fullfilepath, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            selectedSid = SelectedAccountSid.ToString
            ' The Set is repeated once per lstSelectedIndex entry, with the same rule each time,
            ' as for directories.
            For Each i As Integer In lstSelectedIndex
                Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), Allowpermissions, Inheritenceflag, Propagationflag, AccessControlType.Allow)
                ' now add the group and give it rights:
                flsecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Set, newAllowRule, True)
                ' Each pass writes the whole file descriptor back. After the first write, later
                ' passes change nothing.
                flinfo.SetAccessControl(flsecurity)
            Next
            ' The file path goes to CheckandAllowInheritance under the same non-local-drive rule
            ' as directories.
            If IslocalDrive = False Then
                CheckandAllowInheritance(fullfilepath, IspermissionProtected)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedAllowpermissiononAccountforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Deny counterpart of the allow entry point. It has the same existence checks and error
    ''' handling but hands off to the Deny helpers.
    ''' </summary>
    Public Sub UpdateAdvancedDenypermissiononAccount()
        Try
            ' The status is set before the existence check, so it shows even when the path turns
            ' out to be missing.
            SetStausTextnew(SharedFolder, "", "Updating deny permissions for the selected account...", "")
            If System.IO.Directory.Exists(SharedFolder) = True Then
                UpdateAdvancedDenypermissiononAccountforDir(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) = True Then
                UpdateAdvancedDenypermissiononAccountforFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder + " not found") = False Then
                    ErrorDescription.Add(SharedFolder + " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder + " not found", "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccount")
        End Try
    End Sub
    Private Sub UpdateAdvancedDenypermissiononAccountforDir(ByVal fullfolderpath As String)
        ' The flow matches the directory allow update, but the rule is a Deny rule built from
        ' Denypermissions.
        Try
            drinfo = New System.IO.DirectoryInfo(fullfolderpath)
            DirSd = System.IO.Directory.GetAccessControl(fullfolderpath, AccessControlSections.Access)
            If DirSd.AreAccessRulesProtected Then
                IspermissionProtected = False
            Else
                IspermissionProtected = True
            End If
            SetStausTextnew(fullfolderpath, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            selectedSid = SelectedAccountSid.ToString
            For Each i As Integer In lstSelectedIndex
                ' The variable holds a Deny rule here, so the Set replaces only the account's
                ' existing Deny rules on the directory and leaves its Allow rules in place.
                Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), Denypermissions, Inheritenceflag, Propagationflag, AccessControlType.Deny)
                ' now add the group and give it rights:
                DirSd.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Set, newAllowRule, True)
                drinfo.SetAccessControl(DirSd)
            Next
            If IslocalDrive = False Then
                ' The protection state passed on was read before the Deny rule was written.
                CheckandAllowInheritance(fullfolderpath, IspermissionProtected)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccountforDir")
        End Try
    End Sub

    Private Sub UpdateAdvancedDenypermissiononAccountforFile(ByVal fullfilepath As String)
        ' File counterpart of the directory deny update, loading flsecurity and flinfo for the
        ' path.
        Try
            flinfo = New System.IO.FileInfo(fullfilepath)
            flsecurity = System.IO.File.GetAccessControl(fullfilepath, AccessControlSections.Access)
            If flsecurity.AreAccessRulesProtected Then
                IspermissionProtected = False
            Else
                IspermissionProtected = True
            End If
            SetStausTextnew(fullfilepath, SelectedAccountname, "Updating deny permissions for the selected account...", "")

            selectedSid = SelectedAccountSid.ToString
            For Each i As Integer In lstSelectedIndex
                ' This is again a Deny rule. The Set below replaces only the SID's Deny rules on
                ' the file, so an Allow rule for the same account survives next to it.
                Dim newAllowRule As New System.Security.AccessControl.FileSystemAccessRule(New SecurityIdentifier(selectedSid), Denypermissions, Inheritenceflag, Propagationflag, AccessControlType.Deny)
                ' now add the group and give it rights:
                flsecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Set, newAllowRule, True)
                flinfo.SetAccessControl(flsecurity)
            Next
            If IslocalDrive = False Then
                ' As in the other updates, this runs only when IslocalDrive is False.
                CheckandAllowInheritance(fullfilepath, IspermissionProtected)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateAdvancedDenypermissiononAccountforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for removing the selected account's empty allow rights on SharedFolder. It only
    ''' checks whether the path is a directory or a file and dispatches, with the same "not found"
    ''' handling as the other entry points.
    ''' </summary>
    Public Sub RemoveBasicEmptyAllowRightsAccount()
        Try
            SetStausTextnew(SharedFolder, "", "Updating allow permissions for the selected account...", "")
            ' The directory variant is chosen first, as in the update entry points, so a directory
            ' path never reaches the file variant.
            If System.IO.Directory.Exists(SharedFolder) = True Then
                RemoveBasicEmptyAllowRightsAccountforDir(SharedFolder)
            ElseIf System.IO.File.Exists(SharedFolder) = True Then
                RemoveBasicEmptyAllowRightsAccountforFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If ErrorDescription.Contains(SharedFolder + " not found") = False Then
                    ErrorDescription.Add(SharedFolder + " not found")
                End If
                mGlob.WriteToLog(Err.Number, SharedFolder + " not found", "DataCom-Permission Manager", "RemoveBasicEmptyAllowRightsAccount")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveBasicEmptyAllowRightsAccount")

        End Try
    End Sub

End Class
