Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager

#Region "Revoke dispatch"
    ''' <summary>
    ''' Runs the per-path worker that a walker names by its folder method: the folder method on a
    ''' folder, its file counterpart on a file.
    ''' </summary>
    Private Sub ProcessDirectoryforRevokePermissions(ByVal selection As String, ByVal path As String)
        Dim isFile As Boolean = File.Exists(path)
        Select Case selection
            Case "RemoveallDirAccountwithoutpermissionSelection"
                If isFile Then RemoveallFileAccountwithoutpermissionSelection(path) Else RemoveallDirAccountwithoutpermissionSelection(path)
            Case "RemoveDirectoryAllAccounts"
                If isFile Then RemoveFileAllAccounts(path) Else RemoveDirectoryAllAccounts(path)
            Case "RemoveselectedDirAccountwithoutpermissionSelection"
                If isFile Then RemoveselectedfileAccountwithoutpermissionSelection(path) Else RemoveselectedDirAccountwithoutpermissionSelection(path)
            Case "RemoveDirectorySelectedAccounts"
                If isFile Then RemoveFileSelectedAccounts(path) Else RemoveDirectorySelectedAccounts(path)
            Case "RemoveDirectorySelectedAccountswithExactMatch"
                If isFile Then RemoveFileSelectedAccountswithExactMatch(path) Else RemoveDirectorySelectedAccountswithExactMatch(path)
            Case "RemoveDirectoryAllAccountswithExactMatch"
                If isFile Then RemoveFileAllAccountswithExactMatch(path) Else RemoveDirectoryAllAccountswithExactMatch(path)
            Case "RemoveDirectoryOrphanedAccounts"
                If isFile Then RemoveFileOrphandAccountswithApplySubDir(path) Else ProcessFolderPermissionsinOrphandAccount(path)
            Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                If isFile Then RemoveFileOrphandAccountwithExactPermission(path) Else RemoveDirectoryOrphandAccountwithExactPermission(path)
            Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                If isFile Then ProcessFileOrphandAccountwithoutndepermissions(path) Else ProcessFolderPermissions(path)
        End Select
    End Sub

    Private Sub TraverseFilestoRevokeAll(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveallDirAccountwithoutpermissionSelection", path)
    End Sub

    Private Sub TraverseFilestoRevokeAll2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccounts", path)
    End Sub

    Private Sub TraverseFilestoRevokeSelected2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveselectedDirAccountwithoutpermissionSelection", path)
    End Sub

    Private Sub TraverseFilestoRevokeSelected(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccounts", path)
    End Sub

    Private Sub TraverseFolderFilestoRevokeSelected2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectorySelectedAccountswithExactMatch", path)
    End Sub

    Private Sub TraverseFolderFilestoRevokeAll2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccountswithExactMatch", path)
    End Sub

    Private Sub TraverseFolderFilestoRevokeOrphs(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccounts", path)
    End Sub

    Private Sub TraverseFolderFilestoRevokeOrphs2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveDirectoryOrphanedAccountswithExactMatch", path)
    End Sub

    Private Sub TraverseFilestoRevokeOrphs2(ByVal path As String)
        ProcessDirectoryforRevokePermissions("RemoveOrphanedDirAccountwithoutpermissionSelection", path)
    End Sub
#End Region

#Region "Accounts and selected options"
    ''' <summary>
    ''' The account is looked up on the server named in the path first, then on the server or
    ''' domain named in the account. An empty string means it could not be resolved.
    ''' </summary>
    Public Function GetSidValue(ByVal username As String, ByVal path As String) As String
        Dim sidvalue As String = String.Empty
        Try
            sidvalue = GetAccountSid(username, GetServerNameFromUNCPath(path))
            If sidvalue = String.Empty Then
                sidvalue = GetAccountSid(username, GetServerNameFromAccount(username))
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "GetSidValue")
        End Try
        Return sidvalue
    End Function

    ''' <summary>
    ''' "\\srv\share\dir" gives "srv"; a path that is not UNC gives an empty string.
    ''' </summary>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Return _builtinReports.GetServerNameFromUNCPath(ShareFolderUNCPath)
    End Function

    ''' <summary>
    ''' "DOMAIN\user" gives "DOMAIN"; a name without a backslash is returned whole.
    ''' </summary>
    Public Function GetServerNameFromAccount(ByVal Accountname As String) As String
        Return Split(Accountname, "\")(0)
    End Function

    ''' <summary>
    ''' Maps the selected "apply onto" text; unknown text means this folder, subfolders and files.
    ''' </summary>
    Private Function GetselectedInheritenceflag() As InheritanceFlags
        Select Case LCase(SelectedApplyonto)
            Case "this folder only"
                Return InheritanceFlags.None
            Case "this folder and subfolders", "subfolders only"
                Return InheritanceFlags.ContainerInherit
            Case "this folder and files", "files only"
                Return InheritanceFlags.ObjectInherit
            Case Else
                Return InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
        End Select
    End Function

    ''' <summary>
    ''' The "only" choices apply to the children alone; ApplyImmediate stops at the immediate
    ''' children.
    ''' </summary>
    Private Function GetselectedPropagationflag() As PropagationFlags
        Dim pflag As PropagationFlags = PropagationFlags.None
        Select Case LCase(SelectedApplyonto)
            Case "subfolders and files only", "subfolders only", "files only"
                pflag = PropagationFlags.InheritOnly
        End Select
        If ApplyImmediate Then pflag = pflag Or PropagationFlags.NoPropagateInherit
        Return pflag
    End Function

    Private Function GetselectedAccessControlType() As AccessControlType
        If String.Equals(SelectedAceTypes, "Deny", StringComparison.InvariantCultureIgnoreCase) Then
            Return AccessControlType.Deny
        End If
        Return AccessControlType.Allow
    End Function

    ''' <summary>
    ''' Combines the rights named in ApplyPermissions, the same names the rights-to-text mapping
    ''' gives back.
    ''' </summary>
    Private Function CollectSelectedPermission() As FileSystemRights
        Dim rights As FileSystemRights = 0
        For Each permission As String In ApplyPermissions
            Select Case permission.Trim
                Case "Full Control", "FullControl"
                    rights = rights Or FileSystemRights.FullControl
                Case "Modify"
                    rights = rights Or FileSystemRights.Modify Or FileSystemRights.Synchronize
                Case "Read and Execute (List Folder Contents)", "ReadAndExecute", "Read and Execute"
                    rights = rights Or FileSystemRights.ReadAndExecute Or FileSystemRights.Synchronize
                Case "Read,Write and Execute"
                    rights = rights Or FileSystemRights.ReadAndExecute Or FileSystemRights.Write Or FileSystemRights.Synchronize
                Case "Read"
                    rights = rights Or FileSystemRights.Read Or FileSystemRights.Synchronize
                Case "Write"
                    rights = rights Or FileSystemRights.Write Or FileSystemRights.Synchronize
                Case "Traverse Folder / Execute File"
                    rights = rights Or FileSystemRights.ExecuteFile
                Case "List Folder / Read Data"
                    rights = rights Or FileSystemRights.ReadData
                Case "Read Attributes"
                    rights = rights Or FileSystemRights.ReadAttributes
                Case "Read Extended Attributes"
                    rights = rights Or FileSystemRights.ReadExtendedAttributes
                Case "Create Files / Write Data"
                    rights = rights Or FileSystemRights.CreateFiles
                Case "Create Folders / Append Data"
                    rights = rights Or FileSystemRights.AppendData
                Case "Write Attributes"
                    rights = rights Or FileSystemRights.WriteAttributes
                Case "Write Extended Attributes"
                    rights = rights Or FileSystemRights.WriteExtendedAttributes
                Case "Delete Subfolders and Files"
                    rights = rights Or FileSystemRights.DeleteSubdirectoriesAndFiles
                Case "Delete"
                    rights = rights Or FileSystemRights.Delete
                Case "Read Permissions"
                    rights = rights Or FileSystemRights.ReadPermissions
                Case "Change Permissions"
                    rights = rights Or FileSystemRights.ChangePermissions
                Case "Take Ownership"
                    rights = rights Or FileSystemRights.TakeOwnership
            End Select
        Next
        Return rights
    End Function

    ''' <summary>
    ''' Gives the account as DOMAIN and name; an account that no longer resolves keeps its SID as
    ''' the name.
    ''' </summary>
    Private Sub ConvertSidToDomainAndName(ByVal identity As IdentityReference, ByVal strServerName As String, ByRef strDomainName As String, ByRef strNTName As String)
        Dim parts As String()
        Try
            parts = Split(identity.Translate(GetType(NTAccount)).Value, "\")
            If parts.Length > 1 Then
                strDomainName = parts(0)
                strNTName = parts(1)
            Else
                strDomainName = strServerName
                strNTName = parts(0)
            End If
        Catch ex As Exception
            strDomainName = strServerName
            strNTName = identity.Value
        End Try
    End Sub

    Private Sub CollectAccountnameSidvalue(ByVal identity As IdentityReference, ByVal strServerName As String, ByRef strAccountName As String, ByRef strAccountSid As String)
        Dim strDomainName As String = String.Empty
        Dim strNTName As String = String.Empty
        strAccountSid = identity.Value
        ConvertSidToDomainAndName(identity, strServerName, strDomainName, strNTName)
        strAccountName = strDomainName & "\" & strNTName
    End Sub

    ''' <summary>
    ''' Names each right in the mask, dropping those a broader right already covers.
    ''' </summary>
    Private Function AssignPermissionsWithContainer(ByVal objFileRights As FileSystemRights) As List(Of String)
        AclRights = New List(Of String)
        NTFSRights = New List(Of String)
        For Each oneRight As String In GetAllRights(objFileRights)
            SeperateAllRights(oneRight)
        Next
        Return NTFSRights
    End Function

    Private Sub CheckBasicorAdvancedPermission(ByVal strPermission As String)
        Select Case strPermission
            Case "Full Control", "Modify", "ReadAndExecute", "Read", "Write"
                lstFSBasicPermission.Add(strPermission)
        End Select
        lstFSAdvancedPermission.Add(strPermission)
    End Sub
#End Region

#Region "Grant and reset"
    ''' <summary>
    ''' Gives each selected account a rule with the selected rights and type on the ACL of path,
    ''' dropping the account's explicit rules first when purge is set. An account that does not
    ''' resolve is an error of the job (failText names it as {0} and the path as {1}).
    ''' </summary>
    Private Sub AddSelectedAccountRules(ByVal acl As FileSystemSecurity, ByVal path As String, ByVal purge As Boolean, ByVal CheckTrust As Boolean, ByVal inheritance As InheritanceFlags, ByVal propagation As PropagationFlags, ByVal failText As String, ByVal caller As String)
        For Each accountName As String In SelectedAccounts
            SID_value = GetSidValue(accountName.Trim, path)
            If SID_value <> String.Empty Then
                If CheckTrust AndAlso Not CheckUserandShareDomainName(path, accountName.Trim) AndAlso Not CheckTrustedDomain(path, accountName.Trim) Then
                    ErrorDescription.Add("The domains for the share path """ & path & """ and the user name """ & accountName.Trim & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                End If
                If purge Then acl.PurgeAccessRules(New SecurityIdentifier(SID_value))
                acl.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(SID_value), CollectSelectedPermission(), inheritance, propagation, GetselectedAccessControlType()))
            Else
                IsErrorFreeStatus = False
                ErrorDescription.Add(String.Format(failText, accountName, path))
                WriteToLog(Err.Number, String.Format(failText, accountName, path), ModuleName, caller)
            End If
        Next
    End Sub

    ''' <summary>
    ''' File counterpart of ApplynewPermissiontoDirectory: one rule per selected account with the
    ''' selected rights and type; files take no inheritance flags. With purge (a replace) the
    ''' account's explicit rules go first.
    ''' </summary>
    Private Sub ApplynewFilepermissionfromParentnew(ByVal filePath As String, ByVal CheckTrust As Boolean, Optional ByVal purge As Boolean = False)
        Dim caller As String = IIf(purge, "ReplaceAllImmediateChildrenOfFile", "ApplynewFilepermissionfromParentnew")
        Try
            Dim fi As New FileInfo(filePath)
            Dim fileAcl As FileSecurity = File.GetAccessControl(filePath, AccessControlSections.Access)
            Dim isInheriting As Boolean = Not fileAcl.AreAccessRulesProtected
            controlType = GetselectedAccessControlType()
            fileSystemRight = CollectSelectedPermission()
            AddSelectedAccountRules(fileAcl, filePath, purge, CheckTrust, InheritanceFlags.None, PropagationFlags.None, IIf(purge, "Unable to replace '{0}' in the permission list of '{1}' File.", "Unable to add the account {0} to the file {1} permission list"), caller)
            setFilecontroller(fileAcl, fi)
            CheckandAllowInheritance(filePath, isInheriting)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, ModuleName, caller)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the explicit rules the selected accounts hold on a folder with the selected rights.
    ''' </summary>
    Private Sub Replaceexistingaccountpermissions(ByVal dirPath As String)
        Try
            Dim di As New DirectoryInfo(dirPath)
            Dim dirAcl As DirectorySecurity = Directory.GetAccessControl(dirPath, AccessControlSections.Access)
            Dim isInheriting As Boolean = Not dirAcl.AreAccessRulesProtected
            AddSelectedAccountRules(dirAcl, dirPath, True, False, GetselectedInheritenceflag(), GetselectedPropagationflag(), "Unable to replace '{0}' in the permission list of '{1}' directory.", "Replaceexistingaccountpermissions")
            setDirectoryController(dirAcl, di)
            CheckandAllowInheritance(dirPath, isInheriting)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, ModuleName, "Replaceexistingaccountpermissions")
        End Try
    End Sub

    Private Sub ReplaceAllImmediateChildrenOfFile(ByVal filePath As String)
        ApplynewFilepermissionfromParentnew(filePath, False, True)
    End Sub

    ''' <summary>
    ''' Removes every explicit rule below the folder, folders and files alike; the folder itself is
    ''' left as it is.
    ''' </summary>
    Private Sub TraverseDirectoryToRemoveExplicitAccounts(ByVal folderPath As String)
        Try
            For Each filePath As String In Directory.GetFiles(folderPath)
                RemoveSpecificAccountallpermissionforFile(filePath)
            Next
            For Each subDir As String In Directory.GetDirectories(folderPath)
                SetStausTextnew(folderPath_String, subDir, "Removing all existing explicit accounts from the descendants...", "")
                RemoveDirectoryExplicitAccounts(subDir)
                TraverseDirectoryToRemoveExplicitAccounts(subDir)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, ModuleName, "TraverseDirectoryToRemoveExplicitAccounts")
        End Try
    End Sub
#End Region

#Region "Modify"
    ''' <summary>
    ''' The selected entry of the shared list gets the new account; the folder was loaded into
    ''' objDirecSecurity by the caller.
    ''' </summary>
    Private Sub ReplaceselectedACL(ByVal sharesIndex As Integer, ByVal selectedAccName As String, ByVal selectedSecuritySid As String, ByVal isMultiple As Boolean)
        DirSd = objDirecSecurity
        drinfo = objdirectory
        checkandReplaceSelectedAccountforDir(sharesIndex, selectedSecuritySid, selectedAccName, isdirectory)
    End Sub

    Private Sub ReplaceFileACL(ByVal sharesIndex As Integer, ByVal selectedAccName As String, ByVal selectedSecuritySid As String)
        flsecurity = objfilesecurity
        flinfo = objFileInfo
        checkandReplaceSelectedAccountforFile(sharesIndex, selectedSecuritySid, selectedAccName)
    End Sub

    ''' <summary>
    ''' The account's explicit rule is set to the new rights and flags in place of the old ones.
    ''' </summary>
    Private Sub ModifyDirectoryFullControlRights(ByVal accessrule As FileSystemAccessRule, ByVal acl As DirectorySecurity, ByVal info As DirectoryInfo)
        Dim modified As Boolean
        acl.ModifyAccessRule(AccessControlModification.Set, accessrule, modified)
    End Sub

    Private Sub ModifyRestofDirectoryRight(ByVal acl As DirectorySecurity, ByVal info As DirectoryInfo)
        setDirectoryController(acl, info)
    End Sub
#End Region

#Region "Central access policy"
    Private Sub ForEachSubFolder(ByVal folderPath As String, ByVal action As Action(Of String))
        For Each subDir As String In Directory.GetDirectories(folderPath)
            SetStausTextnew(folderPath_String, subDir, "", "")
            action(subDir)
            ForEachSubFolder(subDir, action)
        Next
    End Sub

    Private Sub ForEachFile(ByVal folderPath As String, ByVal action As Action(Of String))
        For Each filePath As String In Directory.GetFiles(folderPath, "*", SearchOption.AllDirectories)
            SetStausTextnew(folderPath_String, filePath, "", "")
            action(filePath)
        Next
    End Sub

    Private Sub ApplyPermissionOnFolderDirectoryTree(ByVal folderPath As String)
        ForEachSubFolder(folderPath, AddressOf ApplyCAP)
    End Sub

    Private Sub ApplyPermissionOnFiles(ByVal folderPath As String)
        ForEachFile(folderPath, AddressOf ApplyCAP)
    End Sub

    Private Sub SetCaptoSubFolder(ByVal folderPath As String, ByVal policyname As String)
        ForEachSubFolder(folderPath, Sub(p) RevokeSpecifiedCAP(policyname, p))
    End Sub

    Private Sub SetCaptoSubFile(ByVal folderPath As String, ByVal policyname As String)
        ForEachFile(folderPath, Sub(p) RevokeSpecifiedCAP(policyname, p))
    End Sub

    Private Sub removeCAPfromfolder(ByVal folderPath As String)
        ForEachSubFolder(folderPath, AddressOf RevokeCAP)
    End Sub

    Private Sub RemoveFilePermission(ByVal folderPath As String)
        ForEachFile(folderPath, AddressOf RevokeCAP)
    End Sub
#End Region

#Region "Reports"
    ''' <summary>
    ''' Collects one subfolder of the selected path, then goes on below it.
    ''' </summary>
    Private Sub Searchselectedpathpermwithforder(ByVal folderPath As String, ByVal auditMessage As String)
        CheckPatternAndCollectRevokeAccount(folderPath, auditMessage)
        CollectSelectedAccountSubDirPermissionswithSubdir(folderPath, auditMessage)
    End Sub

    Private Sub Searchselectedpathpermwithforderfile(ByVal folderPath As String, ByVal auditMessage As String)
        TraverseFilestoRevokeAccount(folderPath, auditMessage)
    End Sub
#End Region

End Class
