' Writes NTFS access rules for a selected account onto share paths and their files, and switches
' inheritance of parent permissions on or off. The basic update methods replace the account's
' allow or deny entry, and the special ones add one entry per selected share record. Each of them
' reads the current access list, records in m_IsContainer whether it still inherited, and writes
' the changed list back. On non-local drives each then passes that recorded state to
' CheckandAllowInheritance. Other methods copy or strip inherited entries by protecting the list,
' and fill a path-to-has-children table that Isdescendentexist queries. Methods with a Catch block
' record failures in IsErrorFreeStatus, ErrorDescription and WriteToLog instead of throwing to the
' caller.
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class PermissionManager

#Region "Variable Declaration"
    ''' <summary>
    ''' True when the last access list read was not protected, so it still took entries from its
    ''' parent; False when protected. The write methods pass it to CheckandAllowInheritance after
    ''' saving.
    ''' </summary>
    Dim m_IsContainer As Boolean
    ''' <summary>
    ''' Directory access list shared across methods; every method here that uses it loads it fresh
    ''' from disk first, so no value is relied on between calls.
    ''' </summary>
    Dim m_Directorysecutity As DirectorySecurity
    Dim m_directoryinfo As DirectoryInfo
    ''' <summary>
    ''' File access list, used the same way as the directory one and reloaded before each use.
    ''' </summary>
    Dim m_fileAccessControlList As FileSecurity
    Dim m_fileinfo As FileInfo
    ''' <summary>
    ''' Account SID in string form, rebuilt from SelectedAccountSid before each rule and turned back
    ''' into a SecurityIdentifier for that rule.
    ''' </summary>
    Dim m_User_Group_SID As String
    Dim m_SharedFolder As String
    ''' <summary>
    ''' Path that AddPermissiontoshare is working on, kept at class level so its Catch block can
    ''' name the path that failed.
    ''' </summary>
    Dim m_SharePath As String

#End Region

#Region "Properties"

#End Region

#Region "Apply Special Permissions"
    ''' <summary>
    ''' Adds one allow rule to a file for each selected share record that is explicit (not
    ''' inherited) and has AccessType 0. Rules already on the file stay.
    ''' </summary>
    Private Sub PersistSpecialAllowpermissionsforFile(ByVal SelectedSharePermissions As String)
        Dim iIndex As Integer = 0
        Dim m_AccessControlRules As FileSystemAccessRule
        Try
            ' lstSelectedIndex holds positions into mGlob.shareEnum.Shares; an empty list writes
            ' nothing. The access list is read and written again for each record, so every rule
            ' reaches disk before the next is added.
            For j = 0 To lstSelectedIndex.Count - 1
                iIndex = lstSelectedIndex.Item(j)
                '0- Allow only
                If (mGlob.shareEnum.Shares(iIndex).AccessType = 0) And (mGlob.shareEnum.Shares(iIndex).Isinherited = False) Then
                    ' Records whose Permissions equal any of these three values are skipped and
                    ' nothing is written for them.
                    If Not (mGlob.shareEnum.Shares(iIndex).Permissions = &H10000000 Or mGlob.shareEnum.Shares(iIndex).Permissions = &HE0010000 Or mGlob.shareEnum.Shares(iIndex).Permissions = &HA0000000) Then
                        If (Not (mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or
                            mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1)) <> 0 Then
                            m_fileinfo = New FileInfo(SelectedSharePermissions)
                            m_fileAccessControlList = System.IO.File.GetAccessControl(SelectedSharePermissions, AccessControlSections.Access)
                            ' Protection state is captured before the rule is written, so
                            ' CheckandAllowInheritance sees the state the file had going in.
                            If (m_fileAccessControlList.AreAccessRulesProtected) Then
                                m_IsContainer = False
                            Else
                                m_IsContainer = True
                            End If
                            m_User_Group_SID = SelectedAccountSid.ToString
                            ' Rights, inheritance flags and propagation flags come straight from
                            ' the share record, so any flag it carries is passed into the rule
                            ' without change.
                            m_AccessControlRules = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), mGlob.shareEnum.Shares(iIndex).Permissions, mGlob.shareEnum.Shares(iIndex).inheritanceflag, mGlob.shareEnum.Shares(iIndex).Propagationflag, System.Security.AccessControl.AccessControlType.Allow)
                            ' AddAccessRule merges into the account's existing allow entries,
                            ' unlike the ModifyAccessRule Set call used by the basic update
                            ' methods.
                            m_fileAccessControlList.AddAccessRule(m_AccessControlRules)
                            m_fileinfo.SetAccessControl(m_fileAccessControlList)
                            ' Inheritance is checked again only for paths not on a local drive.
                            If IslocalDrive = False Then
                                CheckandAllowInheritance(SelectedSharePermissions, m_IsContainer)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' A failure ends the whole loop, so records after the failing one are not applied; the
            ' message is added to ErrorDescription only once.
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialAllowpermissionsforFile")

        End Try
    End Sub
    ''' <summary>
    ''' Deny counterpart of the method above: for explicit records with AccessType 1, adds a deny
    ''' rule to the file for the selected account.
    ''' </summary>
    Private Sub PersistSpecialDenypermissionsforFile(ByVal SelectedSharePermissions As String)
        Dim iIndex As Integer = 0
        Dim m_AccessControlRules As FileSystemAccessRule
        Try
            For j = 0 To lstSelectedIndex.Count - 1
                iIndex = lstSelectedIndex.Item(j)
                '1- Deny only
                If (mGlob.shareEnum.Shares(iIndex).AccessType = 1) And (mGlob.shareEnum.Shares(iIndex).Isinherited = False) Then
                    If (Not (mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or
                        mGlob.shareEnum.Shares(iIndex).Permissions And -1 Or mGlob.shareEnum.Shares(iIndex).Permissions And -1)) <> 0 Then
                        m_fileinfo = New FileInfo(SelectedSharePermissions)
                        ' Here the access list is read, and m_IsContainer updated, before the
                        ' three-value check, so a skipped record still costs a read but writes
                        ' nothing.
                        m_fileAccessControlList = System.IO.File.GetAccessControl(SelectedSharePermissions, AccessControlSections.Access)
                        If (m_fileAccessControlList.AreAccessRulesProtected) Then
                            m_IsContainer = False
                        Else
                            m_IsContainer = True
                        End If
                        ' Same exclusion of three Permissions values as in the allow method,
                        ' tested after the read.
                        If Not (mGlob.shareEnum.Shares(iIndex).Permissions = &H10000000 Or mGlob.shareEnum.Shares(iIndex).Permissions = &HE0010000 Or mGlob.shareEnum.Shares(iIndex).Permissions = &HA0000000) Then
                            m_User_Group_SID = SelectedAccountSid.ToString
                            m_AccessControlRules = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), mGlob.shareEnum.Shares(iIndex).Permissions, mGlob.shareEnum.Shares(iIndex).inheritanceflag, mGlob.shareEnum.Shares(iIndex).Propagationflag, System.Security.AccessControl.AccessControlType.Deny)
                            m_fileAccessControlList.AddAccessRule(m_AccessControlRules)
                            m_fileinfo.SetAccessControl(m_fileAccessControlList)
                            If IslocalDrive = False Then
                                CheckandAllowInheritance(SelectedSharePermissions, m_IsContainer)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialDenypermissionsforFile")
        End Try
    End Sub
    ''' <summary>
    ''' Makes the given rights (Allowpermissions) the account's only allow entry on a directory and
    ''' lets subfolders and files inherit it.
    ''' </summary>
    Private Sub UpdateBasicAllowpermissionforDir(ByVal SharepathwithSelecteddirectory As String)
        Try

            m_directoryinfo = New DirectoryInfo(SharepathwithSelecteddirectory)
            m_Directorysecutity = System.IO.Directory.GetAccessControl(SharepathwithSelecteddirectory, AccessControlSections.Access)
            If (m_Directorysecutity.AreAccessRulesProtected) Then
                m_IsContainer = False
            Else
                m_IsContainer = True
            End If
            ' Status text goes out before the change, so a failure shows the path being worked on.
            SetStausTextnew(SharepathwithSelecteddirectory, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            m_User_Group_SID = SelectedAccountSid.ToString
            ' ContainerInherit with ObjectInherit and no propagation limit spreads the entry to
            ' every subfolder and file below.
            Dim m_AccessControlRules As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), Allowpermissions, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)
            ' Set removes the account's other allow entries and leaves this one, so repeated calls
            ' replace rather than pile up. The True literal only fills the ByRef result, which is
            ' not read.
            m_Directorysecutity.ModifyAccessRule(AccessControlModification.Set, m_AccessControlRules, True)
            m_directoryinfo.SetAccessControl(m_Directorysecutity)
            If IslocalDrive = False Then
                CheckandAllowInheritance(SharepathwithSelecteddirectory, m_IsContainer)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicAllowpermissionforDir")
        End Try

    End Sub
    ''' <summary>
    ''' File version of the basic allow update: replaces the account's allow entries on a single
    ''' file with Allowpermissions.
    ''' </summary>
    Private Sub UpdateBasicAllowpermissionforFile(ByVal SharepathwithSelectedfile As String)
        Try
            m_fileinfo = New FileInfo(SharepathwithSelectedfile)
            m_fileAccessControlList = System.IO.File.GetAccessControl(SharepathwithSelectedfile, AccessControlSections.Access)
            If (m_fileAccessControlList.AreAccessRulesProtected) Then
                m_IsContainer = False
            Else
                m_IsContainer = True
            End If
            SetStausTextnew(SharepathwithSelectedfile, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            m_User_Group_SID = SelectedAccountSid.ToString
            ' A file has no children, so the rule carries no inheritance or propagation flags.
            Dim m_AccessControlRules As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), Allowpermissions, InheritanceFlags.None, PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)
            m_fileAccessControlList.ModifyAccessRule(AccessControlModification.Set, m_AccessControlRules, True)
            m_fileinfo.SetAccessControl(m_fileAccessControlList)
            If IslocalDrive = False Then
                CheckandAllowInheritance(SharepathwithSelectedfile, m_IsContainer)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicAllowpermissionforFile")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the account's deny entries on a directory with one Denypermissions entry inherited
    ''' by everything below it.
    ''' </summary>
    Private Sub UpdateBasicDenypermissionforDir(ByVal SharepathwithSelecteddirectory As String)
        Try
            m_directoryinfo = New DirectoryInfo(SharepathwithSelecteddirectory)
            m_Directorysecutity = System.IO.Directory.GetAccessControl(SharepathwithSelecteddirectory, AccessControlSections.Access)
            If (m_Directorysecutity.AreAccessRulesProtected) Then
                m_IsContainer = False
            Else
                m_IsContainer = True
            End If
            SetStausTextnew(SharepathwithSelecteddirectory, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            m_User_Group_SID = SelectedAccountSid.ToString
            ' Same inheritance flags as the allow variant, so the deny reaches every subfolder and
            ' file under the directory.
            Dim m_AccessControlRules As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), Denypermissions, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, System.Security.AccessControl.AccessControlType.Deny)
            m_Directorysecutity.ModifyAccessRule(AccessControlModification.Set, m_AccessControlRules, True)
            m_directoryinfo.SetAccessControl(m_Directorysecutity)
            If IslocalDrive = False Then
                CheckandAllowInheritance(SharepathwithSelecteddirectory, m_IsContainer)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicDenypermissionforDir")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the account's deny entries on a single file with one Denypermissions entry that has
    ''' no inheritance flags.
    ''' </summary>
    Private Sub UpdateBasicDenypermissionforFile(ByVal SharepathwithSelectedfile As String)
        Dim SelectedAccFullRights As FileSystemRights = 0
        Dim m_AccessControlRules As FileSystemAccessRule
        Try
            m_fileinfo = New FileInfo(SharepathwithSelectedfile)
            m_fileAccessControlList = System.IO.File.GetAccessControl(SharepathwithSelectedfile, AccessControlSections.Access)
            If (m_fileAccessControlList.AreAccessRulesProtected) Then
                m_IsContainer = False
            Else
                m_IsContainer = True
            End If
            SetStausTextnew(SharepathwithSelectedfile, SelectedAccountname, "Updating deny permissions for the selected account...", "")
            m_User_Group_SID = SelectedAccountSid.ToString
            m_AccessControlRules = New FileSystemAccessRule(New SecurityIdentifier(m_User_Group_SID), Denypermissions, InheritanceFlags.None, PropagationFlags.None, System.Security.AccessControl.AccessControlType.Deny)
            ' Set touches only deny entries for this SID; the account's allow entries on the file
            ' stay as they were.
            m_fileAccessControlList.ModifyAccessRule(AccessControlModification.Set, m_AccessControlRules, True)
            m_fileinfo.SetAccessControl(m_fileAccessControlList)
            If IslocalDrive = False Then
                CheckandAllowInheritance(SharepathwithSelectedfile, m_IsContainer)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "UpdateBasicDenypermissionforFile")
        End Try
    End Sub
#End Region

#Region "Set / Remove Inheritance"
    ''' <summary>
    ''' Turns inheritance off for SharedFolder while keeping what it inherited, by copying inherited
    ''' entries into explicit ones, then fixes entry order if needed.
    ''' </summary>
    Public Sub CopyinheritanceforModifier()
        Dim sharepath As String = String.Empty
        Try
            sharepath = SharedFolder
            SetStausTextnew(sharepath, "", "Copying inheritance...", "")
            If (System.IO.Directory.Exists(SharedFolder)) Then
                'Getting the permissions for the Folder
                m_Directorysecutity = System.IO.Directory.GetAccessControl(sharepath, AccessControlSections.Access)

                ' Only a list that still inherits has anything to copy; an already protected one
                ' goes to the error branch.
                If Not (m_Directorysecutity.AreAccessRulesProtected) Then
                    'Setting the inherited permissions to Folder
                    m_Directorysecutity.SetAccessRuleProtection(True, True)
                    'Apply the Folder Permissions
                    System.IO.Directory.SetAccessControl(sharepath, m_Directorysecutity)
                    ' Read back after the write because the copied entries now sit among the
                    ' explicit ones and the stored order may not be canonical.
                    m_Directorysecutity = System.IO.Directory.GetAccessControl(sharepath, AccessControlSections.Access)
                    ' CanonicalizeDacl reorders the entries in memory; a second SetAccessControl
                    ' is needed to store that order.
                    If Not m_Directorysecutity.AreAccessRulesCanonical Then
                        CanonicalizeDacl(m_Directorysecutity)
                        'ApplyPermission the Folder Permissions
                        System.IO.Directory.SetAccessControl(sharepath, m_Directorysecutity)
                    End If
                Else
                    ' Already protected: nothing to copy, so this is recorded as an error rather
                    ' than skipped quietly.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to Copy the Inherited permissions for the Directory " & sharepath) Then
                        ErrorDescription.Add("Unable to Copy the Inherited permissions for the Directory " & sharepath)
                    End If
                    WriteToLog(0, "Unable to Copy the Inherited permissions for the Directory " & sharepath, "DataCom-Permission Manager", "CopyInheritanceforModifier")
                End If
            Else
                'Getting the permissions for the file
                m_fileAccessControlList = System.IO.File.GetAccessControl(sharepath, AccessControlSections.Access)
                ' Any path that is not a directory takes this file branch; a missing path makes
                ' GetAccessControl throw and ends in the Catch block.
                If Not (m_fileAccessControlList.AreAccessRulesProtected) Then
                    'Setting the inherited permissions to file
                    m_fileAccessControlList.SetAccessRuleProtection(True, True)
                    'ApplyPermission the file Permissions
                    System.IO.File.SetAccessControl(sharepath, m_fileAccessControlList)
                    m_fileAccessControlList = System.IO.File.GetAccessControl(sharepath, AccessControlSections.Access)
                    If Not m_fileAccessControlList.AreAccessRulesCanonical Then
                        CanonicalizeDacl(m_fileAccessControlList)
                        'ApplyPermission the file Permissions
                        System.IO.File.SetAccessControl(sharepath, m_fileAccessControlList)
                    End If
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to Copy the Inherited permissions for the Directory " & sharepath) Then
                        ErrorDescription.Add("Unable to Copy the Inherited permissions for the Directory " & sharepath)
                    End If
                    WriteToLog(0, "Unable to Copy the Inherited permissions for the file" & sharepath, "DataCom-Permission Manager", "CopyInheritanceforModifier")
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CopyinheritanceforModifier")
        End Try
    End Sub
    ''' <summary>
    ''' Strips inherited entries from SharedFolder by delegating to the general method below.
    ''' </summary>
    Public Sub RemoveinheritanceforModifier()
        RemoveSelectedShareInheritance(SharedFolder)
    End Sub
    ''' <summary>
    ''' Protects the path's access list and drops every inherited entry, leaving only its explicit
    ''' entries. A path that is already protected, or is neither a directory nor a file, is left as
    ''' is with no error recorded.
    ''' </summary>
    Public Sub RemoveSelectedShareInheritance(sharepath As String)
        Dim sharepathfolder As String = String.Empty
        Try
            sharepathfolder = sharepath
            SetStausTextnew(sharepathfolder, "", "Removing inheritance...", "")
            If (System.IO.Directory.Exists(sharepathfolder)) Then
                'Getting the permissions for the Folder
                m_Directorysecutity = System.IO.Directory.GetAccessControl(sharepathfolder, AccessControlSections.Access)
                ' False as the second argument discards inherited entries instead of copying them,
                ' unlike CopyinheritanceforModifier.
                If Not (m_Directorysecutity.AreAccessRulesProtected) Then
                    'Removing the inherited permissions for the Folder
                    m_Directorysecutity.SetAccessRuleProtection(True, False)
                    'ApplyPermission the Folder Permissions
                    System.IO.Directory.SetAccessControl(sharepathfolder, m_Directorysecutity)
                End If
            ElseIf (System.IO.File.Exists(sharepathfolder)) Then

                'Getting the permissions for the file
                m_fileAccessControlList = System.IO.File.GetAccessControl(sharepathfolder, AccessControlSections.Access)
                ' Same step for a file: protect and drop inherited entries only if it still
                ' inherits.
                If Not (m_fileAccessControlList.AreAccessRulesProtected) Then
                    'Removing the inherited permissions for the file
                    m_fileAccessControlList.SetAccessRuleProtection(True, False)
                    'ApplyPermission the file Permissions
                    System.IO.File.SetAccessControl(sharepathfolder, m_fileAccessControlList)
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveinheritanceforModifier")
        End Try
    End Sub
    ''' <summary>
    ''' Turns inheritance back on for SharedFolder. It has no Try of its own, so errors are left to
    ''' CheckandAllowInheritance or the caller.
    ''' </summary>
    Public Sub AllowinheritanceforModifier()
        SetStausTextnew(SharedFolder, "", "Allowing inheritance...", "")
        ' True is passed directly instead of a recorded protection state.
        CheckandAllowInheritance(SharedFolder, True)
    End Sub
#End Region

#Region "Share Details"
    ''' <summary>
    ''' Rebuilds the descendant table for every path in SharedFolderList, marking each directory
    ''' True when it has at least one subfolder or file. For example, a folder with no subfolders
    ''' and one file gives 0 and 1 entries and is stored as True.
    ''' </summary>
    Public Sub collectShareDescendentDetails()
        ' The table is cleared outside the Try, so a failure later leaves only the entries added
        ' so far.
        Me.ShareDescentdetails.Clear()
        Try

            For Each lpath As String In SharedFolderList
                If (Directory.Exists(lpath)) Then
                    ' Both arrays are built before testing, so subfolders and files are always
                    ' listed even when subfolders alone decide the result.
                    Dim directorylist As String() = System.IO.Directory.GetDirectories(lpath)
                    Dim filelist As String() = System.IO.Directory.GetFiles(lpath)
                    If directorylist.Length > 0 Then
                        Me.ShareDescentdetails.Add(True, lpath)
                    ElseIf filelist.Length > 0 Then
                        Me.ShareDescentdetails.Add(True, lpath)
                    Else
                        Me.ShareDescentdetails.Add(False, lpath)
                    End If
                ElseIf (System.IO.File.Exists(lpath)) Then
                    ' Plain files have no descendants and get no entry; Isdescendentexist then
                    ' returns False for them.
                    Continue For
                Else
                    ' A path that is neither folder nor file is recorded as not found, and the
                    ' loop goes on to the next path.
                    IsErrorFreeStatus = False
                    If (Not ErrorDescription.Contains(lpath & " not found")) Then
                        ErrorDescription.Add(lpath & " not found")
                    End If
                    WriteToLog(Err.Number, lpath & " not found", "DataCom-Permission Manager", "collectShareDescendentDetails")
                End If
            Next
        Catch ex As Exception
            ' An exception here is logged and recorded as an error, and the remaining paths are
            ' not visited.
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "collectShareDescendentDetails")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one table entry for a single folder using the same rule as
    ''' collectShareDescendentDetails. It does not clear the table first, so calling it twice for
    ''' one path stores two entries.
    ''' </summary>
    Public Sub CollectFolderDescendantDetails(Folderpath As String)
        Try
            If (Directory.Exists(Folderpath)) Then
                Dim directorylist As String() = System.IO.Directory.GetDirectories(Folderpath)
                Dim filelist As String() = System.IO.Directory.GetFiles(Folderpath)
                If directorylist.Length > 0 Then
                    Me.ShareDescentdetails.Add(True, Folderpath)
                ElseIf filelist.Length > 0 Then
                    Me.ShareDescentdetails.Add(True, Folderpath)
                Else
                    Me.ShareDescentdetails.Add(False, Folderpath)
                End If
                directorylist = Nothing
                filelist = Nothing
            Else
                ' An existing file gets no entry and raises no error; only a path that does not
                ' exist is reported.
                If (Not File.Exists(Folderpath)) Then
                    IsErrorFreeStatus = False
                    If (Not ErrorDescription.Contains(Folderpath & " not found")) Then
                        ErrorDescription.Add(Folderpath & " not found")
                    End If
                    WriteToLog(Err.Number, Folderpath & " not found", "DataCom-Permission Manager", "CollectFolderDescendantDetails")
                End If
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(Err.Description)) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectFolderDescendantDetails")
        End Try
    End Sub
    ''' <summary>
    ''' Answers from the table built above whether a path was recorded as having children; a path
    ''' with no entry gives False.
    ''' </summary>
    Private Function Isdescendentexist(path As String) As Boolean
        Dim status As Boolean
        Dim isdescendent As Boolean
        Try
            isdescendent = False
            ' The whole table is scanned and any True match wins. Entries ("D:\Share", False) then
            ' ("D:\Share", True) give False at the first match, the loop continues, and the second
            ' returns True.
            For i = 0 To ShareDescentdetails.Descendentdetails.Length - 1
                ' String.Equals compares ordinally and case-sensitively, so "d:\share" does not
                ' match a stored "D:\Share" and gives False.
                If (String.Equals(path, ShareDescentdetails.Descendentdetails(i).path)) Then
                    If (ShareDescentdetails.Descendentdetails(i).iscontaindescendents = True) Then
                        isdescendent = True
                        Exit For
                    Else
                        isdescendent = False
                    End If
                End If
            Next
            status = isdescendent
        Catch ex As Exception
            ' On an exception only a log line is written; status keeps its default of False and
            ' IsErrorFreeStatus is left unchanged.
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "IsdescendentExist")
        End Try
        Return status
    End Function
#End Region

#Region "Apply Permissions"
    ''' <summary>
    ''' Applies the new permissions to every path in SharedFolderList, passing folders to
    ''' AddnewPermissiontoDirectory and files to ApplynewPermissiontoFile, each with True.
    ''' </summary>
    Public Sub AddPermissiontoshare()
        Try
            Dim SelectedSharePermissions As String
            For Each SelectedSharePermissionsenu As String In SharedFolderList
                SelectedSharePermissions = SelectedSharePermissionsenu
                ' Stored at class level so the Catch block below can put this path in front of the
                ' error text.
                m_SharePath = SelectedSharePermissionsenu
                SetStausTextnew(m_SharePath, "", "Applying new permissions to the target share's existing permissions...", "")
                ' Directory is tested first; a path that is neither a folder nor a file is
                ' reported as not found and the loop goes on.
                If (System.IO.Directory.Exists(SelectedSharePermissions)) Then
                    AddnewPermissiontoDirectory(SelectedSharePermissions, True)
                ElseIf (System.IO.File.Exists(SelectedSharePermissions)) Then
                    ApplynewPermissiontoFile(SelectedSharePermissions, True)
                Else
                    IsErrorFreeStatus = False
                    If (Not ErrorDescription.Contains(SelectedSharePermissions & " not found")) Then
                        ErrorDescription.Add(SelectedSharePermissions & " not found")
                    End If
                    WriteToLog(Err.Number, SelectedSharePermissions & " not found", "DataCom-Permission Manager", "ApplyPermissiontoshare")
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop, so paths later in the list are not processed; the
            ' message names the path that failed.
            IsErrorFreeStatus = False
            If (Not ErrorDescription.Contains(m_SharePath & ": " & Err.Description)) Then
                ErrorDescription.Add(m_SharePath & ": " & Err.Description)
            End If
            WriteToLog(Err.Number, m_SharePath & ": " & Err.Description, "DataCom-Permission Manager", "ApplyPermissiontoshare")
        End Try
    End Sub
#End Region
End Class
