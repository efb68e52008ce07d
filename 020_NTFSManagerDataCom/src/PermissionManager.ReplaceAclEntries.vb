' Writes NTFS access rules for a list of selected accounts onto directories and files, and walks
' share folders to gather a permission report. The replace methods share class state:
' SelectedAccounts, selectedPermissionRights, existingRule, currentFolderAcl or currentFileAcl,
' targetRule and currentAccountSid. For each account, the name is trimmed and resolved to a SID
' with GetSidValue, the domain trust can be checked, and then a rule is added to the in-memory ACL
' and written back. No method here lets an exception escape. Instead it sets IsErrorFreeStatus to
' False, adds a message to ErrorDescription and logs through mGlob.WriteToLog. The report path
' runs from SearchShareSubnodeExplicitpermissions to the recursive
' TraverseDirectoryforRootShareNew, which collects files through LooppermNEwForshareSubnodes and
' each subfolder through btnCollectSelectedpathDirPermissions.
Imports System.Threading
Imports System.Security.Principal

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.AccessControl
Imports System.Collections.Generic
Imports System.IO

Imports System.Data
Imports Microsoft.VisualBasic

Partial Public Class PermissionManager

    ''' <summary>
    ''' The three replace fields are filled once at the start of each
    ''' ReplaceAccountswithSelectedPermissions call from the current selections, so every account in
    ''' that call gets the same control type and flags.
    ''' </summary>
    Private replaceAccessType As AccessControlType
    Private replaceInheritanceFlags As InheritanceFlags
    Private replacePropagationFlags As PropagationFlags
    ''' <summary>
    ''' Holds the share root currently being walked; it is set for each entry of SharedFolderList in
    ''' SearchShareSubnodeExplicitpermissions.
    ''' </summary>
    Private currentSharedPath As String

#Region "Replace Permissions"
    ''' <summary>
    ''' replace the permission entries in specified directory.
    ''' </summary>
    ''' <param name="path">Specify the Directory path</param>
    ''' <remarks></remarks>
    Private Sub ReplaceAClEntries(ByVal path As String, ByVal rights As FileSystemRights, ByVal acl As DirectorySecurity, ByVal rule As FileSystemAccessRule, ByVal idir As IO.DirectoryInfo, ByVal checkTrust As Boolean)
        ' Runs two independent phases in a fixed order: first a matching entry is removed and
        ' written, then, if requested, the selected accounts are added again. Both flags may be
        ' True in one call.
        Try
            If ReplaceNewPermissions Then
                targetRule = New System.Security.AccessControl.FileSystemAccessRule(rule.IdentityReference, rights, rule.InheritanceFlags, rule.PropagationFlags, rule.AccessControlType)
                ' targetRule repeats the identity, flags and control type of rule but carries the given
                ' rights, so RemoveAccessRule targets that account's matching entry in acl with
                ' those rights.
                acl.RemoveAccessRule(targetRule)
                ' SetAccessControl writes the whole acl object, so the removal only takes effect
                ' here. If it throws, the catch is reached and the ReplaceExistPermissions phase
                ' is skipped for this path.
                idir.SetAccessControl(acl)
            End If
            If ReplaceExistPermissions Then
                ' The called method builds its own DirectoryInfo from path and writes
                ' currentFolderAcl, not the acl parameter passed in here.
                ReplaceSelectedAccountswithExistPermissionsfromDirectory(path, checkTrust)
            End If
        Catch ex As Exception
            ' In VB the Err object reflects the caught exception inside a Catch block. Its
            ' description is added to ErrorDescription only once per distinct text, but it is
            ' logged every time.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceAClEntries")
        End Try
    End Sub

    ''' <summary>
    ''' replace the permission entries in specified file.
    ''' </summary>
    ''' <param name="path">Specify the File path</param>
    ''' <remarks></remarks>
    Private Sub ReplaceAClEntriesinFiles(ByVal path As String, ByVal rights As FileSystemRights, ByVal acl As FileSecurity, ByVal rule As FileSystemAccessRule, ByVal ifile As IO.FileInfo, ByVal checkTrust As Boolean)
        ' File counterpart of ReplaceAClEntries: it removes the matching entry from the
        ' FileSecurity and writes it, then, if requested, re-adds the selected accounts through
        ' the file method.
        Try
            If ReplaceNewPermissions Then
                targetRule = New System.Security.AccessControl.FileSystemAccessRule(rule.IdentityReference, rights, rule.InheritanceFlags, rule.PropagationFlags, rule.AccessControlType)
                acl.RemoveAccessRule(targetRule)
                ' A failure here skips the ReplaceExistPermissions phase for this file, as in the
                ' directory version.
                ifile.SetAccessControl(acl)
            End If
            If ReplaceExistPermissions Then
                ReplaceSelectedAccountswithExistPermissionsfromFile(path, checkTrust)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceAClEntriesinFiles")
        End Try
    End Sub

    ''' <summary>
    ''' replace the directory permission entries with existing permission entries in specifeid directory.
    ''' </summary>
    ''' <param name="pathdir">Specify the Directory path</param>
    ''' <remarks></remarks>
    Public Sub ReplaceSelectedAccountswithExistPermissionsfromDirectory(ByVal pathdir As String, ByVal checkTrust As Boolean)

        ' TempDir holds the trimmed account name for the current loop pass, not a directory.
        Dim VALUE, TempDir As String
        Dim idir As IO.DirectoryInfo
        idir = New IO.DirectoryInfo(pathdir)

        ' The Try wraps the whole loop, so one exception from rule creation or the ACL write ends
        ' the method and the accounts after it are not processed.
        Try
            For Each VALUE In Me.SelectedAccounts
                TempDir = VALUE.Trim()
                '------------------------------------------------------------------------
                SetStausTextnew(statusRootPath, TempDir, "Replacing selected accounts with the share's existing permissions...", "")
                ' An empty result from GetSidValue is treated as an account that cannot be
                ' resolved, and the Else branch handles it.
                currentAccountSid = GetSidValue(TempDir, pathdir)

                If currentAccountSid <> String.Empty Then
                    ' The trust check only records and logs a message. It neither clears
                    ' IsErrorFreeStatus nor skips the account, so the rule is still added below.
                    ' This message is added without a Contains check, so repeated calls can list
                    ' it more than once.
                    If checkTrust Then
                        If CheckUserandShareDomainName(pathdir, TempDir) = False Then
                            If CheckTrustedDomain(pathdir, TempDir) = False Then
                                ErrorDescription.Add("The domains for the share path """ & pathdir & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                Dim numm As Integer
                                numm = Err.Number
                                mGlob.WriteToLog(numm, "The domains for the share path """ & pathdir & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ReplaceSelectedAccountswithExistPermissionsforDirectory")
                            End If
                        End If
                    End If
                    ' This method reads selectedPermissionRights, existingRule and currentFolderAcl but never sets them, so they must
                    ' already hold the rights, the template rule and the directory ACL before it
                    ' is called. The new rule takes its rights from selectedPermissionRights, and its inheritance,
                    ' propagation and control type from existingRule.
                    targetRule = New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(currentAccountSid), selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                    ' AddAccessRule merges the rule into the ACL already held in memory, and
                    ' SetAccessControl writes the full ACL once per account. With three accounts
                    ' the directory is written three times, and each write carries all rules added
                    ' so far.
                    currentFolderAcl.AddAccessRule(targetRule)
                    idir.SetAccessControl(currentFolderAcl)

                Else
                    ' An unresolved account marks the run as failed but does not stop the loop;
                    ' the next account is still processed. The Contains check keeps the same
                    ' account and path message from being listed twice.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & TempDir & "' in the permission list of '" & pathdir & "' directory.") Then ErrorDescription.Add("Unable to replace '" & TempDir & "' in the permission list of '" & pathdir & "' directory.")

                    Dim numm As Integer
                    numm = Err.Number
                    mGlob.WriteToLog(numm, "Unable to replace '" & TempDir & "' in the permission list of '" & pathdir & "' directory.", "DataCom-Permission Manager", "RemoveSelectedAccountswithExistPermissionsfromDirectory")

                End If

                '-----------------------------------------------------------------------
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedAccountswithExistPermissionsfromDirectory")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' replace the file permission entries with existing permission entries in specifeid file.
    ''' </summary>
    ''' <param name="Filepath">Specify the File path</param>
    ''' <remarks></remarks>

    Public Sub ReplaceSelectedAccountswithExistPermissionsfromFile(ByVal Filepath As String, ByVal checkTrust As Boolean)

        ' TempDir holds the trimmed account name here too.
        Dim VALUE, TempDir As String

        Dim fileinfo As IO.FileInfo

        fileinfo = New FileInfo(Filepath)


        ' As in the directory version, one exception inside this Try ends the loop for all
        ' remaining accounts.
        Try
            For Each VALUE In Me.SelectedAccounts
                TempDir = VALUE.Trim()
                '------------------------------------------------------------------------
                SetStausTextnew(statusRootPath, TempDir, "Replacing selected accounts with the share's existing permissions...", "")
                ' An empty SID string sends the account to the Else branch, where it is reported
                ' and skipped.
                currentAccountSid = GetSidValue(TempDir, Filepath)
                If currentAccountSid <> String.Empty Then
                    ' A failed domain or trust check is only reported; the rule is still added for
                    ' this account.
                    If checkTrust Then
                        If CheckUserandShareDomainName(Filepath, TempDir) = False Then
                            If CheckTrustedDomain(Filepath, TempDir) = False Then
                                ErrorDescription.Add("The domains for the share path """ & Filepath & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                Dim numm As Integer
                                numm = Err.Number
                                mGlob.WriteToLog(numm, "The domains for the share path """ & Filepath & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ReplaceSelectedAccountswithExistPermissionsfromFile")
                            End If
                        End If
                    End If
                    ' As in the directory version, selectedPermissionRights, existingRule and currentFileAcl must already be filled
                    ' before this call. The rule added here copies the inheritance, propagation
                    ' and control type of existingRule.
                    targetRule = New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(currentAccountSid), selectedPermissionRights, existingRule.InheritanceFlags, existingRule.PropagationFlags, existingRule.AccessControlType)
                    ' Each pass adds to the same currentFileAcl and writes the whole ACL back to
                    ' the file.
                    currentFileAcl.AddAccessRule(targetRule)
                    fileinfo.SetAccessControl(currentFileAcl)
                Else
                    ' Records the unresolved account once per distinct message and moves on to the
                    ' next account.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & TempDir & "' in the permission list of '" & Filepath & "' File.") Then ErrorDescription.Add("Unable to replace '" & TempDir & "' in the permission list of '" & Filepath & "' File.")

                    Dim numm As Integer
                    numm = Err.Number
                    mGlob.WriteToLog(numm, "Unable to replace '" & TempDir & "' in the permission list of '" & Filepath & "' File.", "DataCom-Permission Manager", "ReplaceSelectedAccountswithExistPermissionsfromFile")
                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceSelectedAccountswithExistPermissionsfromFile")


            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' replace specific permission entries with specific permission in specified directory
    ''' </summary>
    ''' <param name="path">specify dir path</param>
    ''' <remarks></remarks>
    Public Sub ReplaceAccountswithSelectedPermissionsfromDirectory(ByVal path As String, ByVal checkTrust As Boolean)

        ' Unlike the existing-permission variants, this method loads its own selections and ACL.
        ' It also catches failures for each account on its own, so one bad account does not stop
        ' the others.
        Dim VALUE, TempDir As String

        Try
            Dim IDir As New IO.DirectoryInfo(path)

            ' The selections are read once before the loop. selectedPermissionRights is a shared
            ' field, so this also changes the value that the existing-permission variants read
            ' later.
            replaceAccessType = GetselectedAccessControlType()
            replaceInheritanceFlags = GetselectedInheritenceflag()
            replacePropagationFlags = GetselectedPropagationflag()
            selectedPermissionRights = CollectSelectedPermission()

            ' Only the Access section is loaded, so owner, group and audit entries are not read
            ' into currentFolderAcl.
            currentFolderAcl = Directory.GetAccessControl(path, AccessControlSections.Access)

            ' blnRecheckInheritance is reset on every call. It records whether any account's write failed during this
            ' call.
            blnRecheckInheritance = False

            ' Example with accounts A, B and C, where B's SID is empty and C's write throws. A is
            ' written. B is reported in the Else branch. C is reported in the inner catch and sets
            ' blnRecheckInheritance. After the loop IsErrorFreeStatus is False, two messages have
            ' been added, and CheckandAllowInheritance runs once.
            For Each VALUE In SelectedAccounts
                TempDir = VALUE.Trim()
                ' The status label uses GetPathNameFromUNCPath(path) here, while the
                ' existing-permission variants use statusRootPath.
                SetStausTextnew(GetPathNameFromUNCPath(path), TempDir, "Replacing permissions for the selected accounts...", "")

                currentAccountSid = GetSidValue(TempDir, path)
                If currentAccountSid <> String.Empty Then

                    ' A failed trust check only adds a message and logs; the account still goes on
                    ' to the rule below.
                    If checkTrust Then
                        If CheckUserandShareDomainName(path, TempDir) = False Then
                            If CheckTrustedDomain(path, TempDir) = False Then
                                ErrorDescription.Add("The domains for the share path """ & path & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                Dim numm As Integer
                                numm = Err.Number
                                mGlob.WriteToLog(numm, "The domains for the share path """ & path & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ReplaceAccountswithSelectedPermissionsfromDirectory")
                            End If
                        End If
                    End If

                    ' The inner Try keeps one account's failure local. The SecurityIdentifier
                    ' constructor throws for a string that is not a valid SID, and that failure
                    ' also lands in this catch.
                    Try
                        targetRule = New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(currentAccountSid), selectedPermissionRights, replaceInheritanceFlags, replacePropagationFlags, replaceAccessType)
                        currentFolderAcl.AddAccessRule(targetRule)
                        ' currentFolderAcl grows across the loop, so each write includes the rules
                        ' of every earlier account that reached AddAccessRule.
                        IDir.SetAccessControl(currentFolderAcl)

                    Catch ex As Exception

                        IsErrorFreeStatus = False
                        ' This message is added without a Contains check, so the same account
                        ' failing on several calls is listed each time.
                        ErrorDescription.Add("Unable to Replace the Selected Account: " & TempDir & " from the Directory " & path & " permission list")

                        Dim numm As Integer
                        numm = Err.Number
                        mGlob.WriteToLog(numm, "Unable to Replace the Selected Account: " & TempDir & " from the Directory " & path & " permission list", "DataCom-Permission Manager", "ReplaceAccountswithSelectedPermissionsfromDirectory")
                        blnRecheckInheritance = True
                    End Try

                Else
                    ' This path does not set blnRecheckInheritance, so an unresolved account alone
                    ' never triggers CheckandAllowInheritance.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & TempDir & "' in the permission list of '" & path & "' directory.") Then ErrorDescription.Add("Unable to replace '" & TempDir & "' in the permission list of '" & path & "' directory.")

                    Dim numm As Integer
                    numm = Err.Number
                    mGlob.WriteToLog(numm, "Unable to replace '" & TempDir & "' in the permission list of '" & path & "' directory.", "DataCom-Permission Manager", "ReplaceAccountswithSelectedPermissionsfromDirectory")

                End If
            Next

            ' CheckandAllowInheritance runs once, after every account has been tried, and only when at least one
            ' ACL write failed in the inner catch. An account whose SID lookup returned empty does
            ' not set blnRecheckInheritance.
            If blnRecheckInheritance Then
                ' blnInheritanceEnabled is passed through unchanged; this method does not set it.
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If

        Catch ex As Exception
            ' Reached only for failures outside the inner Try, such as loading the ACL or reading
            ' the selections. In that case none of the accounts are processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceAccountswithSelectedPermissionsfromDirectory")
            ' blnRecheckInheritance is set here too, but Exit Sub skips the CheckandAllowInheritance step, so the value only remains
            ' in the field.
            blnRecheckInheritance = True
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' replace specific permission entries with specific permission in specified file
    ''' </summary>
    ''' <param name="path">specify file path</param>
    ''' <remarks></remarks>
    Public Sub ReplaceAccountswithSelectedPermissionsfromFile(ByVal path As String, ByVal checkTrust As Boolean)

        ' File counterpart of the selected-permissions replace. It follows the same order: read
        ' the selections, load the ACL, loop the accounts with a Try for each one, then run the
        ' inheritance check.
        Dim VALUE, TempDir As String


        Try

            Dim iFile As New IO.FileInfo(path)

            ' All four selections are read here, but only replaceAccessType and
            ' selectedPermissionRights reach the file rule below.
            replaceAccessType = GetselectedAccessControlType()
            replaceInheritanceFlags = GetselectedInheritenceflag()
            replacePropagationFlags = GetselectedPropagationflag()
            selectedPermissionRights = CollectSelectedPermission()


            ' Only the Access section is loaded, as in the directory version.
            currentFileAcl = File.GetAccessControl(path, AccessControlSections.Access)

            ' Reset on every call, so the check after the loop reflects only the write failures
            ' from this call.
            blnRecheckInheritance = False

            For Each VALUE In SelectedAccounts

                ' TempDir is the trimmed account name.
                TempDir = VALUE.Trim()
                SetStausTextnew(GetPathNameFromUNCPath(path), TempDir, "Replacing permissions for the selected accounts...", "")

                currentAccountSid = GetSidValue(TempDir, path)
                If currentAccountSid <> String.Empty Then

                    ' A failed trust check is only reported; the rule is still applied.
                    If checkTrust Then
                        If CheckUserandShareDomainName(path, TempDir) = False Then
                            If CheckTrustedDomain(path, TempDir) = False Then
                                ErrorDescription.Add("The domains for the share path """ & path & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                Dim numm As Integer
                                numm = Err.Number
                                mGlob.WriteToLog(numm, "The domains for the share path """ & path & """ and the user name """ & TempDir & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "ReplaceAccountwithSelectedPermissionfromFile")
                            End If
                        End If
                    End If

                    Try

                        ' This uses the three-argument form, which sets no inheritance or
                        ' propagation flags. So replaceInheritanceFlags and replacePropagationFlags, read above, are not applied to
                        ' files.
                        targetRule = New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(currentAccountSid), selectedPermissionRights, replaceAccessType)
                        ' currentFileAcl keeps growing across the loop in the same way, and each write
                        ' sends every rule added so far.
                        currentFileAcl.AddAccessRule(targetRule)
                        iFile.SetAccessControl(currentFileAcl)

                    Catch ex As Exception
                        ' A failed rule creation or write for this account is recorded, and the
                        ' loop continues with the next account.
                        IsErrorFreeStatus = False

                        ErrorDescription.Add("Unable to Replace the Selected Account: " & TempDir & " from the File " & path & " permission list")
                        Dim numm As Integer
                        numm = Err.Number
                        mGlob.WriteToLog(numm, "Unable to Replace the Selected Account: " & TempDir & " from the File " & path & " permission list", "DataCom-Permission Manager", "ReplaceAccountwithSelectedPermissionsfromFile")
                        blnRecheckInheritance = True
                    End Try

                Else
                    ' An unresolved account is reported once per distinct message and does not set
                    ' blnRecheckInheritance.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & TempDir & "' in the permission list of '" & path & "' File.") Then ErrorDescription.Add("Unable to replace '" & TempDir & "' in the permission list of '" & path & "' File.")

                    Dim numm As Integer
                    numm = Err.Number
                    mGlob.WriteToLog(numm, "Unable to replace '" & TempDir & "' in the permission list of '" & path & "' File.", "DataCom-Permission Manager", "ReplaceAccountswithSelectedPermissionsfromFile")

                End If
            Next
            ' Runs once after all accounts, and only if at least one write failed in the inner
            ' catch.
            If blnRecheckInheritance Then
                CheckandAllowInheritance(path, blnInheritanceEnabled)
            End If

        Catch ex As Exception
            ' Reached only for failures outside the inner Try, for example when
            ' File.GetAccessControl fails. Then no account is processed and
            ' CheckandAllowInheritance is skipped.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceAccountwithSelectedPermissionsfromFile")
            blnRecheckInheritance = True

            Exit Sub
        End Try
    End Sub

#End Region

#Region "Remove manually Permissions"
    ''' <summary>
    ''' remove specified permission entries in specified directory
    ''' </summary>
    ''' <param name="acl">specify acl</param>
    ''' <param name="idir">specify idir</param>
    ''' <remarks></remarks>
    Private Sub RemoveSpecificAClEntriesinDirectory(ByVal acl As System.Security.AccessControl.DirectorySecurity, ByVal idir As System.IO.DirectoryInfo)
        ' Only writes the given ACL to the directory. Any entries must already have been removed
        ' from acl before this call. On failure the error is recorded and the method returns.
        Try
            idir.SetAccessControl(acl)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAClEntriesinDirectory")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' remove permission entries in specified files
    ''' </summary>
    ''' <param name="acl">specify acl</param>
    ''' <param name="ifile">specify ifile</param>
    ''' <remarks></remarks>
    Private Sub RemoveAClEntriesinFiles(ByVal acl As System.Security.AccessControl.FileSecurity, ByVal ifile As System.IO.FileInfo)
        ' Writes the given FileSecurity to the file as it stands. Removal of entries is the
        ' caller's job, and a failure is recorded, not thrown.
        Try

            ifile.SetAccessControl(acl)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAClEntriesinFiles")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' remove specified permission entries in specified files
    ''' </summary>
    ''' <param name="acl">specify acl</param>
    ''' <param name="ifile">specify ifile</param>
    ''' <remarks></remarks>
    Private Sub RemoveSpecificAClEntriesinfiles(ByVal acl As System.Security.AccessControl.FileSecurity, ByVal ifile As System.IO.FileInfo)
        ' Same behaviour as RemoveAClEntriesinFiles: it writes the prepared ACL and records any
        ' failure under its own label.
        Try

            ifile.SetAccessControl(acl)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSpecificAClEntriesinfiles")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' remove permission entries in specified directory
    ''' </summary>
    ''' <param name="acl">specify acl</param>
    ''' <param name="idir">specify idir</param>
    ''' <remarks></remarks>
    Private Sub RemoveAClEntries(ByVal acl As System.Security.AccessControl.DirectorySecurity, ByVal idir As System.IO.DirectoryInfo)
        ' Writes the prepared DirectorySecurity to idir. An exception from the write is recorded
        ' and does not propagate to the caller.
        Try
            idir.SetAccessControl(acl)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAClEntries")
            Exit Sub
        End Try
    End Sub
#End Region

#Region "Get Explicit Permissions In Share Sub Nodes"
    ''' <summary>
    ''' get explicit permissions in share sub nodes
    ''' </summary>
    ''' <param name="IncludeDescendants">specify includedescendants</param>
    ''' <remarks></remarks>
    Public Sub SearchShareSubnodeExplicitpermissions(ByVal IncludeDescendants As Boolean)
        ' ZapDataTable runs once before the loop, so the results for every share in
        ' SharedFolderList build up after that single call.
        Try
            ZapDataTable()
            Dim SharedFolder As String

            For Each SharedFolder In SharedFolderList
                ' currentSharedPath and statusRootPath hold the current share root for the whole walk. statusRootPath is used as the
                ' status label by this class's methods, including the replace methods.
                currentSharedPath = SharedFolder
                statusRootPath = SharedFolder
                SetStausTextnew(statusRootPath, "", "Collecting permissions report...", "")
                ' A share whose path does not exist is skipped without any error or message.
                If IO.Directory.Exists(SharedFolder) Then

                    ' TraverseDirectoryforRootShareNew catches its own errors, so a failing
                    ' subfolder does not stop the later shares. An exception here would reach the
                    ' outer catch and end the loop.
                    TraverseDirectoryforRootShareNew(SharedFolder, IncludeDescendants)

                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchShareSubnodeExplicitpermissions")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' traverse the directory to view and load permissions in grid
    ''' </summary>
    ''' <param name="path">specify selected folder path</param>
    ''' <param name="IncludeDescendants">specify include sub directories of the selected folder path</param>
    ''' <remarks></remarks>
    Private Sub TraverseDirectoryforRootShareNew(ByVal path As String, ByVal IncludeDescendants As Boolean)
        ' Collects the files of this folder first. Then, for each subfolder, it collects that
        ' folder's permissions and recurses into it. For share S holding file f and folder D with
        ' file g, the order is f, D, then g. The folder passed in is not collected as a directory
        ' here, only its files and subfolders. IncludeDescendants is only forwarded; the recursion
        ' runs for every subfolder whatever its value.
        Try
            Dim FrmDir As New IO.DirectoryInfo(path)
            Dim FrmDirs() As IO.DirectoryInfo
            ' GetDirectories runs before the file collection, so if listing this folder throws,
            ' for example on denied access, the folder's files are not collected either.
            FrmDirs = FrmDir.GetDirectories()
            Dim dir As IO.DirectoryInfo
            Dim Fp As String
            LooppermNEwForshareSubnodes(path, IncludeDescendants)
            For Each dir In FrmDirs
                Fp = dir.FullName
                SetStausTextnew(statusRootPath, Fp, "Collecting permissions report...", "")
                btnCollectSelectedpathDirPermissions(Fp)
                ' Recursion depth follows the depth of the folder tree. A failure inside one
                ' subfolder is caught by that call, and the loop here goes on to the next sibling.
                TraverseDirectoryforRootShareNew(Fp, IncludeDescendants)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' The folder path is added only together with a new description, so a second folder
            ' failing with the same message is logged but not added to ErrorDescription.
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
                ErrorDescription.Add("Folder Path: " & path)
            End If

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectorytoView")
            mGlob.WriteToLog(Err.Number, "Folder Path: " & path, "DataCom-Permission Manager", "TraverseDirectoryforRootShareNew")

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' traverse files in a folder path and load permission in grid.
    ''' </summary>
    ''' <param name="path">specify folder path</param>
    ''' <param name="IncludeDescendants">specify include sub files of the selected folder path</param>
    ''' <remarks></remarks>
    Private Sub LooppermNEwForshareSubnodes(ByVal path As String, ByVal IncludeDescendants As Boolean)
        ' Collects permissions for the files directly inside path, not its subfolders;
        ' IncludeDescendants is not read here. An exception that escapes
        ' btnCollectSelectedPathFilePermissions ends the loop, and the remaining files of this
        ' folder are skipped.
        Try
            Dim frmfile As New IO.DirectoryInfo(path)
            Dim Frmfiles() As IO.FileInfo
            ' If GetFiles throws, no file in this folder is collected, and the caller still goes
            ' on to the subfolders.
            Frmfiles = frmfile.GetFiles()
            Dim file As IO.FileInfo
            Dim Fp As String
            For Each file In Frmfiles
                Fp = file.FullName
                btnCollectSelectedPathFilePermissions(Fp)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoview")
            Exit Sub
        End Try
    End Sub
#End Region

End Class
