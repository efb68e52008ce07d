' Copies permission entries chosen in the CopyPermission list onto target folders and files,
' either adding them beside what is there or first removing the same accounts' explicit rules and
' then re-adding them. Each checked row is turned into one FileSystemAccessRule: the SID comes
' from the matching SID row, the inheritance flags from the matching FlagsList row, Allow or Deny
' from the row's second column, and a rights mask built from its comma-separated third column. The
' rule parts are built in shared fields (Accesstype, iflags, pflags, selectedRights,
' ApplyPermissions), so each step must finish with one row before the next row starts. Failures
' never stop the batch: they clear IsErrorFreeStatus, add text to ErrorDescription and write a log
' entry.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager
	''' <summary>
	''' True when the target's access rules are not protected, meaning it still inherits from its
	''' parent. It is captured before any change and then passed to CheckandAllowInheritance once
	''' the new rules are in place.
	''' </summary>
	Private trusted As Boolean
	''' <summary>
	''' Rights mask used when removing an account's existing rule in LoadSharePermissionProperty; it
	''' is reset to 0 on each call there.
	''' </summary>
	Private FolderExistingPermission As FileSystemRights
    ''' <summary>
    ''' Row index shared by the loops below. The same index is used for the CopyPermission, SID and
    ''' FlagsList lists, so those lists must stay row-aligned and hold at least as many rows as
    ''' CopyPermission.
    ''' </summary>
    Private ACENos As Integer
    Private TotalNoACE As Integer
    ''' <summary>
    ''' Security descriptor for the current directory. Rules are added to this in-memory copy and
    ''' only handed on to setDirectoryController after every row has been processed.
    ''' </summary>
    Private DirSecurity As System.Security.AccessControl.DirectorySecurity
    Private FileSecurity As System.Security.AccessControl.FileSecurity
    ''' <summary>
    ''' Access type, flags and rights of the rule being built for the current row; each row
    ''' overwrites them before its rule is created.
    ''' </summary>
    Private Accesstype As AccessControlType
    Private iflags As InheritanceFlags
    Private pflags As PropagationFlags
    ''' <summary>
    ''' Running sum of rights values; CollectPermissionsforCopy and checkpermission only add to it,
    ''' so it must be set to 0 before each row is parsed.
    ''' </summary>
    Private selectedRights As FileSystemRights
    ''' <summary>
    ''' Used only as an existence test: when it names an existing directory, each row's inheritance
    ''' flags come from FlagsList, and otherwise the flags are zero.
    ''' </summary>
    Private FolderName As String
    Private FolderSID As String
    Private FolderExistingAccount As String
    ''' <summary>
    ''' Target path shown in status messages; ResetExistpermissionforCopy sets it before it
    ''' processes each path.
    ''' </summary>
    Private strSharingPath As String

    ''' <summary>
    ''' Adds one rule per checked row to the directory's existing rules without first removing the
    ''' account's current entries. With CheckTrust set, a domain mismatch is only reported, and the
    ''' rule is still added.
    ''' </summary>
    Public Sub AddnewPermissiontoDirectory(ByVal pathdir As String, ByVal CheckTrust As Boolean)
        ApplyPermissions.Clear()

        Dim strCurrentFolderName, strCurrentPermission As String
        ' Clears the values left by the previous target, so a target with no checked rows starts
        ' from Allow, no rights and no inheritance.
        FolderSID = Nothing
        selectedRights = 0
        Accesstype = AccessControlType.Allow
        iflags = System.Security.AccessControl.InheritanceFlags.None
        pflags = System.Security.AccessControl.PropagationFlags.None

        Try
            Dim DirecInfo As DirectoryInfo = New DirectoryInfo(pathdir)
            DirSecurity = System.IO.Directory.GetAccessControl(pathdir, AccessControlSections.Access)
            ' A protected ACL does not inherit; trusted is saved here so that the same inheritance
            ' state can be restored at the end.
            If (DirSecurity.AreAccessRulesProtected = True) Then
                trusted = False
            Else
                trusted = True
            End If

            TotalNoACE = CopyPermission.Items.Count
            For ACENos = 0 To TotalNoACE - 1
                ' Unchecked rows are skipped entirely, so they get no status message and no rule.
                If CopyPermission.Items(ACENos).Checked Then
                    If Directory.Exists(FolderName) Then
                        SetStausTextnew(strSharingPath, CopyPermission.Items(ACENos).Text, "Applying new permissions to the target share's existing permissions...", "")
                        FolderExistingAccount = SID.Items(ACENos).Text
                        ' FlagsList holds the flags as numeric text. For example, "3" gives
                        ' ContainerInherit Or ObjectInherit, and non-numeric text makes CInt
                        ' throw, which aborts the whole directory.
                        iflags = CInt(FlagsList.Items(ACENos).Text)
                        pflags = CInt(FlagsList.Items(ACENos).SubItems(1).Text)

                    Else
                        SetStausTextnew(strSharingPath, CopyPermission.Items(ACENos).Text, "Applying new permissions to the target share's existing permissions...", "")
                        FolderExistingAccount = SID.Items(ACENos).Text
                        iflags = 0
                        pflags = 0

                    End If

                    ' An empty SID cell cannot become a SecurityIdentifier, so the row is reported
                    ' as an error instead of stopping the loop.
                    If FolderExistingAccount <> String.Empty Then
                        If CheckTrust = True Then
                            ' The trusted-domain check runs only when the user and share domains
                            ' differ, and only a failure of both checks is reported.
                            If CheckUserandShareDomainName(pathdir, CopyPermission.Items(ACENos).Text) = False Then
                                If CheckTrustedDomain(pathdir, CopyPermission.Items(ACENos).Text) = False Then
                                    ErrorDescription.Add("The domains for the share path """ & pathdir & """ and the user name """ & CopyPermission.Items(ACENos).Text & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                    Dim ErrorCodeRes As Integer = Err.Number
                                    WriteToLog(ErrorCodeRes, "The domains for the share path """ & pathdir & """ and the user name """ & CopyPermission.Items(ACENos).Text & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                                End If
                            End If

                        End If

                        ' Any second-column value other than exactly "Allow" (case-sensitive)
                        ' makes the rule Deny.
                        CollectAccessControl(CopyPermission.Items(ACENos).SubItems(1).Text)
                        strCurrentPermission = Microsoft.VisualBasic.Trim$(CopyPermission.Items(ACENos).SubItems(2).Text)
                        selectedRights = 0
                        ApplyPermissions.Clear()
                        ' Trim removes the leading space of the whole cell, so the first token
                        ' gets a space put back, while later tokens keep the space that follows
                        ' each comma. For example, "Read, Write" becomes " Read" and " Write", the
                        ' form CollectPermissionsforCopy tests for.
                        Dim strarrForfolder() As String = strCurrentPermission.Split(",")
                        strCurrentFolderName = " " & strarrForfolder(0)
                        ApplyPermissions.Add(strCurrentFolderName)
                        Dim NoOfPermissions As Int32 = strarrForfolder.Length
                        For PermNo As Int32 = 1 To NoOfPermissions - 1
                            ApplyPermissions.Add(strarrForfolder(PermNo))
                        Next

                        ' selectedRights was zeroed just above, so the rule's mask reflects this
                        ' row alone.
                        CollectPermissionsforCopy()
                        Dim subRule As New FileSystemAccessRule(New SecurityIdentifier(FolderExistingAccount), selectedRights, iflags, pflags, Accesstype)
                        ' AddAccessRule merges the new rule with an existing rule that has the
                        ' same SID, type and flags, rather than replacing it.
                        DirSecurity.AddAccessRule(subRule)
                    Else
                        IsErrorFreeStatus = False
                        ErrorDescription.Add("Unable to add the account " & FolderSID & " to the directory " & pathdir & " permission list")
                        Dim ErrorCodeRes As Integer = Err.Number
                        WriteToLog(ErrorCodeRes, "Unable to add the account " & FolderSID & " to the directory " & pathdir & " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                    End If

                End If
            Next
            ' The descriptor is handed over only after all rows have been added, and inheritance
            ' is restored last, using the state captured before the changes.
            setDirectoryController(DirSecurity, DirecInfo)
            CheckandAllowInheritance(pathdir, trusted)
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' The description is added only once, so repeated failures across many targets do not
            ' fill ErrorDescription with duplicates.
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If

            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
        End Try

    End Sub

    ''' <summary>
    ''' Works like the directory version but on a file's security. It is called from
    ''' ResetExistpermissionforCopy only after the matching explicit rules have been removed.
    ''' </summary>
    Private Sub ApplynewPermissiontoFile(ByVal strpath As String, ByVal checktrust As Boolean)
        ApplyPermissions.Clear()
        Dim strCurrentFolderName, strCurrentPermission As String
        FolderSID = Nothing
        selectedRights = 0
        Accesstype = AccessControlType.Allow

        Try
            Dim DirecInfo As FileInfo = New FileInfo(strpath)
            ' Only the Access section is read, so owner and audit settings are left as they are.
            FileSecurity = System.IO.File.GetAccessControl(strpath, AccessControlSections.Access)
            TotalNoACE = CopyPermission.Items.Count
            For ACENos = 0 To TotalNoACE - 1
                If CopyPermission.Items(ACENos).Checked Then
                    SetStausTextnew(strSharingPath, CopyPermission.Items(ACENos).Text, "Applying new permissions to the target share's existing permissions...", "")
                    FolderExistingAccount = SID.Items(ACENos).Text
                    If FolderExistingAccount <> String.Empty Then
                        If checktrust = True Then
                            If CheckUserandShareDomainName(strpath, CopyPermission.Items(ACENos).Text) = False Then
                                If CheckTrustedDomain(strpath, CopyPermission.Items(ACENos).Text) = False Then
                                    ErrorDescription.Add("The domains for the share path """ & strpath & """ and the user name """ & CopyPermission.Items(ACENos).Text & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ")
                                    Dim ErrorCodeRes As Integer = Err.Number
                                    WriteToLog(ErrorCodeRes, "The domains for the share path """ & strpath & """ and the user name """ & CopyPermission.Items(ACENos).Text & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoFile")
                                End If
                            End If

                        End If

                        CollectAccessControl(CopyPermission.Items(ACENos).SubItems(1).Text)
                        strCurrentPermission = Microsoft.VisualBasic.Trim$(CopyPermission.Items(ACENos).SubItems(2).Text)
                        selectedRights = 0
                        ApplyPermissions.Clear()
                        Dim strarrForfolder() As String = strCurrentPermission.Split(",")
                        strCurrentFolderName = " " & strarrForfolder(0)
                        ApplyPermissions.Add(strCurrentFolderName)
                        Dim NoOfPermissions As Int32 = strarrForfolder.Length
                        For PermNo As Int32 = 1 To NoOfPermissions - 1
                            ApplyPermissions.Add(strarrForfolder(PermNo))
                        Next

                        CollectPermissionsforCopy()
                        ' Files cannot pass rules on to children, so this version uses no
                        ' inheritance or propagation flags instead of FlagsList.
                        Dim subRule As New FileSystemAccessRule(New SecurityIdentifier(FolderExistingAccount), selectedRights, InheritanceFlags.None, PropagationFlags.None, Accesstype)
                        FileSecurity.AddAccessRule(subRule)
                    Else
                        IsErrorFreeStatus = False
                        ErrorDescription.Add("Unable to add the account " & FolderSID & " to the directory " & strpath & " permission list")
                        Dim ErrorCodeRes As Integer = Err.Number
                        WriteToLog(ErrorCodeRes, "Unable to add the account " & FolderSID & " to the directory " & strpath & " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")

                    End If

                End If
            Next
            ' Unlike the directory path, this path makes no inheritance call after the file's
            ' rules are handed on.
            setFilecontroller(FileSecurity, DirecInfo)
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' This handler adds the description even if it is already listed.
            ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddnewPermissiontoFile")
        End Try
    End Sub

    '---------------------------------------------------------------------------------
    ' Description - Replace all the existing account's permissions with the new ones
    ' in the given directories or files
    '---------------------------------------------------------------------------------
    Public Sub ResetExistpermissionforCopy()
        Dim strPath As String
        Try
            ' Each shared path is handled on its own; an error inside the per-path methods is
            ' caught there, so the loop moves on to the next path.
            For Each strPath In SharedFolderList
                ' Set before any call so that every status message from the helpers names the path
                ' being processed.
                strSharingPath = strPath
                SetStausTextnew(strSharingPath, "", " Replacing existing account permissions with the new permissions...", "")
                If System.IO.Directory.Exists(strPath) Then
                    ResetExistPermissionInDirectoryforCopy(strPath)
                ElseIf File.Exists(strPath) Then
                    ' For a file, the existing explicit rules of the checked accounts are removed
                    ' first, and then the new rules are added with the trust check turned off.
                    LoadSharePermissionProperty(strPath, CopyPermission)
                    ApplynewPermissiontoFile(strPath, False)
                Else
                    IsErrorFreeStatus = False
                    ' A missing path is reported once per run, even if it appears in
                    ' SharedFolderList more than once.
                    If ErrorDescription.Contains(strPath + " not found") Then
                    Else
                        ErrorDescription.Add(strPath & " not found")
                    End If

                    WriteToLog(Err.Number, strPath & " not found", "DataCom-Permission Manager", "ResetExistPermissionforCopy")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ResetExistPermissionforCopy")
        End Try
    End Sub

    '---------------------------------------------------------------------------------
    ' Description - Replace all the existing account's permissions with the new ones
    ' in the given directory.
    ' It will be called while copying permissions
    '---------------------------------------------------------------------------------

    Private Sub ResetExistPermissionInDirectoryforCopy(ByVal strpath As String)
        Dim strCurrentFolderName, strCurrentPermission As String
        Try
            ApplyPermissions.Clear()
            FolderSID = Nothing
            selectedRights = 0
            Accesstype = AccessControlType.Allow
            iflags = System.Security.AccessControl.InheritanceFlags.None
            pflags = System.Security.AccessControl.PropagationFlags.None
            ' The checked accounts' current explicit rules are removed first, so the rules added
            ' below replace them instead of merging with them.
            LoadSharePermissionProperty(strpath, CopyPermission)
            Dim DirecInfo As DirectoryInfo = New DirectoryInfo(strpath)
            ' The descriptor is read after the removal above, so it already lacks the rules that
            ' were just removed.
            DirSecurity = System.IO.Directory.GetAccessControl(strpath, AccessControlSections.Access)
            If (DirSecurity.AreAccessRulesProtected = True) Then
                trusted = False
            Else
                trusted = True
            End If

            TotalNoACE = CopyPermission.Items.Count
            For ACENos = 0 To TotalNoACE - 1
                If CopyPermission.Items(ACENos).Checked Then
                    If Directory.Exists(FolderName) Then
                        SetStausTextnew(strSharingPath, CopyPermission.Items(ACENos).Text, " Replacing existing account permissions with the new permissions...", "")
                        FolderExistingAccount = SID.Items(ACENos).Text
                        iflags = CInt(FlagsList.Items(ACENos).Text)
                        pflags = CInt(FlagsList.Items(ACENos).SubItems(1).Text)
                    Else
                        SetStausTextnew(strSharingPath, CopyPermission.Items(ACENos).Text, " Replacing existing account permissions with the new permissions...", "")
                        FolderExistingAccount = SID.Items(ACENos).Text
                        iflags = 0
                        pflags = 0
                    End If

                    ' Unlike AddnewPermissiontoDirectory, this path does no domain or trust check.
                    If FolderExistingAccount <> String.Empty Then

                        CollectAccessControl(CopyPermission.Items(ACENos).SubItems(1).Text)
                        strCurrentPermission = Microsoft.VisualBasic.Trim$(CopyPermission.Items(ACENos).SubItems(2).Text)
                        selectedRights = 0
                        ApplyPermissions.Clear()
                        Dim strarrForfolder() As String = strCurrentPermission.Split(",")
                        strCurrentFolderName = " " & strarrForfolder(0)
                        ApplyPermissions.Add(strCurrentFolderName)
                        Dim NoOfPermissions As Int32 = strarrForfolder.Length
                        For PermNo As Int32 = 1 To NoOfPermissions - 1
                            ApplyPermissions.Add(strarrForfolder(PermNo))
                        Next
                        CollectPermissionsforCopy()
                        Dim subRule As New FileSystemAccessRule(New SecurityIdentifier(FolderExistingAccount), selectedRights, iflags, pflags, Accesstype)
                        DirSecurity.AddAccessRule(subRule)
                    Else
                        IsErrorFreeStatus = False
                        ErrorDescription.Add("Unable to add the account " & FolderSID & " to the directory " & strpath & " permission list")
                        Dim ErrorCodeRes As Integer = Err.Number
                        WriteToLog(ErrorCodeRes, "Unable to add the account " & FolderSID & " to the directory " & strpath & " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")
                    End If


                End If
            Next
            setDirectoryController(DirSecurity, DirecInfo)
            CheckandAllowInheritance(strpath, trusted)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If

            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ResetExistPermissionInDirectoryforCopy")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the value for one right name (the name must have a leading space, as produced by the
    ''' split above) to selectedRights and returns the running total. For example, " Read" and then
    ''' " Write" give 131209 + 278 = 131487, and an unknown name adds nothing.
    ''' </summary>
    Public Function checkpermission(ByVal right As String) As System.Security.AccessControl.FileSystemRights
        If right = " FullControl" Then
            selectedRights = selectedRights + 2032127
        End If
        If right = " Modify" Then
            selectedRights = selectedRights + 197055
        End If
        If right = " ReadAndExecute" Then
            selectedRights = selectedRights + 131241
        End If
        If right = " Read" Then
            selectedRights = selectedRights + 131209
        End If
        If right = " Write" Then
            selectedRights = selectedRights + 278
        End If
        If right = " TakeOwnership" Then
            selectedRights = selectedRights + 524288
        End If
        If right = " ChangePermissions" Then
            selectedRights = selectedRights + 262144
        End If
        If right = " ReadPermissions" Then
            selectedRights = selectedRights + 131072
        End If
        If right = " Delete" Then
            selectedRights = selectedRights + 65536
        End If

        If right = " DeleteSubdirectoriesAndFiles" Then
            selectedRights = selectedRights + 64
        End If
        If right = " WriteAttributes" Then
            selectedRights = selectedRights + 256
        End If
        If right = " WriteExtendedAttributes" Then
            selectedRights = selectedRights + 16
        End If
        If right = " ReadAttributes" Then
            selectedRights = selectedRights + 128
        End If
        If right = " ReadExtendedAttributes" Then
            selectedRights = selectedRights + 8
        End If
        If right = " ExecuteFile" Then
            selectedRights = selectedRights + 32
        End If
        If right = " ReadData" Then
            selectedRights = selectedRights + 1
        End If
        If right = " CreateFiles" Then
            selectedRights = selectedRights + 2
        End If
        If right = " AppendData" Then
            selectedRights = selectedRights + 4
        End If


        Return selectedRights

    End Function

    ''' <summary>
    ''' Maps an inheritance label, compared case-insensitively, to iflags and pflags. An unknown
    ''' label leaves both fields as they were.
    ''' </summary>
    Private Sub CollectFlags(ByVal FlagsString As String)
        If String.Equals(FlagsString, "This Folder Only", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = 0
            pflags = 0
            Return
        ElseIf String.Equals(FlagsString, "This Folder,Sub Folder,File", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            pflags = 0
            Return
        ElseIf String.Equals(FlagsString, "This Folder and Sub Folders", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ContainerInherit
            pflags = 0
            Return
        ElseIf String.Equals(FlagsString, "This Folder and Files", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ObjectInherit
            pflags = 0
            Return
        ElseIf String.Equals(FlagsString, "Sub Folders and Files Only", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            pflags = System.Security.AccessControl.PropagationFlags.InheritOnly
            Return
        ElseIf String.Equals(FlagsString, "Sub Folders Only", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ContainerInherit
            pflags = System.Security.AccessControl.PropagationFlags.InheritOnly
            Return
        ElseIf String.Equals(FlagsString, "Files Only", StringComparison.InvariantCultureIgnoreCase) Then
            iflags = InheritanceFlags.ObjectInherit
            pflags = PropagationFlags.InheritOnly
            Return
        End If
    End Sub

    ''' <summary>
    ''' Any value that is not exactly "Allow", including an empty string, gives Deny.
    ''' </summary>
    Private Sub CollectAccessControl(ByVal AccessControlString As String)
        If AccessControlString = "Allow" Then
            Accesstype = AccessControlType.Allow
        Else
            Accesstype = AccessControlType.Deny
        End If
    End Sub

    ''' <summary>
    ''' Adds the value of each right name present in ApplyPermissions to selectedRights and returns
    ''' the total. Each name is tested once, whatever its position in the list.
    ''' </summary>
    Public Function CollectPermissionsforCopy() As System.Security.AccessControl.FileSystemRights

        If ApplyPermissions.Contains(" FullControl") Then
            selectedRights = selectedRights + 2032127
        End If
        If ApplyPermissions.Contains(" Modify") Then
            selectedRights = selectedRights + 197055
        End If
        If ApplyPermissions.Contains(" ReadAndExecute") Then
            selectedRights = selectedRights + 131241
        End If
        ' Read together with Write gets its plain value; Read without Write also adds 1048576. For
        ' example, " Read" alone gives 131209 + 1048576 = 1179785.
        If ApplyPermissions.Contains(" Read") Then
            If ApplyPermissions.Contains(" Write") Then
                selectedRights = selectedRights + 131209
            Else
                selectedRights = selectedRights + 131209
                selectedRights = selectedRights + 1048576
            End If
        End If
        ' Write without Read or ReadAndExecute also adds 1048576. For example, " Write" alone
        ' gives 278 + 1048576 = 1048854, while " Read, Write" gets no extra value from either
        ' branch.
        If ApplyPermissions.Contains(" Write") Then
            If ApplyPermissions.Contains(" ReadAndExecute") Or ApplyPermissions.Contains(" Read") Then
                selectedRights = selectedRights + 278
            Else
                selectedRights = selectedRights + 278
                selectedRights = selectedRights + 1048576
            End If
        End If
        If ApplyPermissions.Contains(" ExecuteFile") Then
            selectedRights = selectedRights + 32
        End If
        If ApplyPermissions.Contains(" ReadData") Then
            selectedRights = selectedRights + 1
        End If
        If ApplyPermissions.Contains(" ReadAttributes") Then
            selectedRights = selectedRights + 128
        End If
        If ApplyPermissions.Contains(" ReadExtendedAttributes") Then
            selectedRights = selectedRights + 8
        End If
        If ApplyPermissions.Contains(" CreateFiles") Then
            selectedRights = selectedRights + 2
        End If
        If ApplyPermissions.Contains(" AppendData") Then
            selectedRights = selectedRights + 4
        End If
        If ApplyPermissions.Contains(" WriteAttributes") Then
            selectedRights = selectedRights + 256
        End If
        If ApplyPermissions.Contains(" WriteExtendedAttributes") Then
            selectedRights = selectedRights + 16
        End If
        If ApplyPermissions.Contains(" DeleteSubdirectoriesAndFiles") Then
            selectedRights = selectedRights + 64
        End If
        ' Entries are matched whole, so " DeleteSubdirectoriesAndFiles" does not also count as "
        ' Delete".
        If ApplyPermissions.Contains(" Delete") Then
            selectedRights = selectedRights + 65536
        End If
        If ApplyPermissions.Contains(" ReadPermissions") Then
            selectedRights = selectedRights + 131072
        End If
        If ApplyPermissions.Contains(" ChangePermissions") Then
            selectedRights = selectedRights + 262144
        End If
        If ApplyPermissions.Contains(" TakeOwnership") Then
            selectedRights = selectedRights + 524288
        End If
        Return selectedRights
    End Function

    ''' <summary>
    ''' For each checked row, removes that SID's explicit rules from the path, saving the security
    ''' after each removal, and then restores the inheritance state that was read last.
    ''' </summary>
    Private Sub LoadSharePermissionProperty(ByVal StrShareName As String, ByVal lvPermission As ListView)
        FolderExistingPermission = 0
        Try

            For i As Integer = 0 To lvPermission.Items.Count - 1
                If lvPermission.Items(i).Checked = True Then


                    ' Security is read again for each checked row, so removals saved for earlier
                    ' rows are already reflected.
                    Dim dirInfo As System.IO.DirectoryInfo = New DirectoryInfo(StrShareName)
                    Dim folderSecurity As DirectorySecurity = dirInfo.GetAccessControl()
                    FolderSID = Me.SID.Items(i).Text

                    If folderSecurity.AreAccessRulesProtected = True Then
                        trusted = False
                    Else
                        trusted = True
                    End If
                    ' Asks for explicit rules only, with identities as SIDs, so they can be
                    ' compared directly with the SID list text.
                    Dim RuleCollection As System.Security.AccessControl.AuthorizationRuleCollection = folderSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    For Each FSAR As FileSystemAccessRule In RuleCollection
                        If FSAR.IsInherited = False Then
                            If FolderSID <> "" Then
                                If FSAR.IdentityReference.ToString = FolderSID Then
                                    GetRights(FSAR)
                                    ' The rule to remove keeps the found rule's flags and type but
                                    ' takes its rights from FolderExistingPermission, which
                                    ' GetRights is called on just before.
                                    folderSecurity.RemoveAccessRule(New FileSystemAccessRule(New SecurityIdentifier(FolderSID), FolderExistingPermission, FSAR.InheritanceFlags, FSAR.PropagationFlags, FSAR.AccessControlType))
                                    ' Saved at once for each match, so a later failure does not
                                    ' undo removals that were already written.
                                    dirInfo.SetAccessControl(folderSecurity)
                                End If
                            End If
                        End If
                    Next


                End If
            Next
            ' trusted comes from the last checked row's read, and is left False if no row is
            ' checked, because it is set only inside the loop.
            CheckandAllowInheritance(StrShareName, trusted)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If

            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceExistAccountsinDirectory")
        End Try

    End Sub

End Class
