#Region "Imports"
Imports System.IO
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.ComponentModel
Imports System.DirectoryServices
Imports NTFSManagerDataCom.PermissionManager.ShareEnumType
Imports Pelvera.NTFSManagerDynamicAccessControl.DACLRequestHelper
Imports System.Security.AccessControl
#End Region

Partial Public Class PermissionManager

#Region "Structure"
    Public Class shareDescendentscollections

        Public Descendentdetails() As PermissionManager.ShareDescendents
        Public ShareDetailCount As Integer

        Public Sub Clear()
            Descendentdetails = Nothing
        End Sub

        Public Sub add(iscontain As Boolean, Path As String)
            If Descendentdetails Is Nothing Then
                ReDim Descendentdetails(0)
                Descendentdetails(0).iscontaindescendents = iscontain
                Descendentdetails(0).path = Path
            Else
                ReDim Preserve Descendentdetails(Descendentdetails.Length)
                Descendentdetails(Descendentdetails.Length - 1).iscontaindescendents = iscontain
                Descendentdetails(Descendentdetails.Length - 1).path = Path
            End If
            ShareDetailCount = ShareDetailCount + 1
        End Sub
    End Class

    Public Structure ShareDescendents
        Public iscontaindescendents As Boolean
        Public path As String
    End Structure


    Public Structure ShareCollection
        Public Shares() As ShareType
        Public ShareCount As Integer

        Public Sub Clear()
            Shares = Nothing
        End Sub

        Public Sub Add(Name As String, Path As String, Type As Integer, Remark As String)
            If Shares Is Nothing Then
                ReDim Shares(0)
                Shares(0).Name = Name
                Shares(0).Path = Path
                Shares(0).Type = Type
                Shares(0).Remark = Remark
            Else
                ReDim Preserve Shares(Shares.Length)
                Shares(Shares.Length - 1).Name = Name
                Shares(Shares.Length - 1).Path = Path
                Shares(Shares.Length - 1).Type = Type
                Shares(Shares.Length - 1).Remark = Remark
            End If
            If Type = 0 Then ShareCount = ShareCount + 1
        End Sub
    End Structure

    Public Structure ShareType
        Dim Name As String
        Dim Path As String
        Dim Type As Integer
        Dim Remark As String
    End Structure

    Public Structure ShareEnumType
        Dim Index As Integer
        Dim sharepath As String
        Dim AccountName As String
        Dim Permissions As FileSystemRights
        Dim AccessType As Short
        Dim inheritanceflag As Short
        Dim Propagationflag As Short
        Dim Isinherited As Boolean

    End Structure

    '/ This structure appears as the API SHARE_INFO_1 structure.
    '/ The MarshalAs attributes tell the CLR how to marshal
    '/ the data to the API.
    Public Structure SHARE_INFO_1
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public netname As String
        Public ShareType As Integer     ' Int32 winapi 
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public Remark As String
    End Structure

    Public Structure SHARE_INFO_2
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public shi2_netname As String
        Public shi2_type As Int32
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public shi2_remark As String
        Public shi2_permissions As Int32
        Public shi2_max_uses As Int32
        Public shi2_current_uses As Int32
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public shi2_path As String
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public shi2_passwd As String
    End Structure

#End Region

#Region "variables"
    Private Inheritvalue As Boolean
    Private ApplyToString As String
    Private dir_rules As DirectorySecurity
    Private Access_Rule As FileSystemAccessRule
    Private AccountName As String
    Private AccSid As String
    Private SidCurrentItemName As String
    Private rtName As String

#End Region

#Region "Orphened Account Permission Methods"
    Private Sub ProcessOrphanedAccountDirPermission(path As String)
        Try
            Dim objFolderInfo As New DirectoryInfo(path)
            Dim DirectorySecurity As DirectorySecurity
            Dim Accesscontrollist As AuthorizationRuleCollection
            Dim EachAccessRule As FileSystemAccessRule
            Dim PresentRights As FileSystemRights = New FileSystemRights()
            Dim ServerName As String
            Dim ShareName As String
            Dim ParentFolderName As String
            Dim AccessType As String
            Dim AccessList As String
            Dim TargetFolderName As String

            Dim IsAccessFound As Boolean

            DirectorySecurity = Nothing
            Accesscontrollist = Nothing
            IsAccessFound = False

            ServerName = String.Empty
            ShareName = String.Empty
            ParentFolderName = String.Empty
            AccessType = String.Empty
            AccessList = String.Empty
            TargetFolderName = String.Empty

            ServerName = GetServerNameFromUNCPath(path)

            DirectorySecurity = System.IO.Directory.GetAccessControl(path)

            Accesscontrollist = DirectorySecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each EachAccessRule In Accesscontrollist
                If EachAccessRule.IsInherited = False And OrphanedSID.Contains(EachAccessRule.IdentityReference.ToString()) Then
                    AccessList = SeperateBasicandAdvancedPermission(EachAccessRule.FileSystemRights)
                    ApplyToString = GetApplyTo(EachAccessRule.InheritanceFlags, EachAccessRule.PropagationFlags, path)
                    AccessType = EachAccessRule.AccessControlType.ToString
                    IsAccessFound = True
                    StoreCollectedPermissions(path, EachAccessRule.IdentityReference.ToString(), AccessList, AccessType, ApplyToString, "No")
                End If
            Next
        Catch Ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectOrphanedAccountDirPermissions")
        End Try
    End Sub

    Private Sub ProcessOrphanedAccountDirPermissionswithSubdir(path As String)
        Dim DirInfo As System.IO.DirectoryInfo = Nothing
        Dim FolderName As String = String.Empty
        Dim eachDirectory As System.IO.DirectoryInfo
        Try
            DirInfo = New System.IO.DirectoryInfo(path)
            SetStausTextnew(rtName, path, "Collecting permissions report...", "")
            If DirInfo.GetDirectories().Count <> 0 Then
                For Each eachDirectory In DirInfo.GetDirectories()
                    FolderName = eachDirectory.FullName
                    SetStausTextnew(rtName, FolderName, "Collecting permissions report...", "")
                    Traverse_DirPermission(FolderName)
                Next
            Else
                If path <> currentSharedPath Then ProcessOrphanedAccountDirPermission(path)
            End If
        Catch Ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectOrphanedAccountDirPermissionswithSubdir")
        End Try
    End Sub

    Private Sub Traverse_DirPermission(path As String)
        Dim DirInfo As System.IO.DirectoryInfo = Nothing
        Dim FolderName As String = String.Empty
        Dim eachDirectory As System.IO.DirectoryInfo
        Try
            DirInfo = New System.IO.DirectoryInfo(path)
            SetStausTextnew(rtName, path, "Collecting permissions report...", "")
            If DirInfo.GetDirectories().Count <> 0 Then
                ProcessOrphanedAccountDirPermission(path)
                For Each eachDirectory In DirInfo.GetDirectories()
                    FolderName = eachDirectory.FullName
                    SetStausTextnew(rtName, FolderName, "Collecting permissions report...", "")
                    Traverse_DirPermission(FolderName)
                Next
            Else
                ProcessOrphanedAccountDirPermission(path)
            End If
        Catch Ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectOrphanedAccountDir")
        End Try
    End Sub

    Private Sub ProcessOrphanedAccountFilePermission(path As String)
        Dim FileInformation As System.IO.FileInfo
        Try
            FileInformation = New System.IO.FileInfo(path)
            Dim FileSecurity As FileSecurity
            Dim Accesscontrollist As AuthorizationRuleCollection
            Dim EachAccessRule As FileSystemAccessRule
            Dim PresentRights As FileSystemRights = New FileSystemRights()
            Dim ServerName As String
            Dim ShareName As String
            Dim ParentFolderName As String
            Dim AccessType As String
            Dim AccessList As String
            Dim TargetFolderName As String

            Dim IsAccessFound As Boolean


            FileSecurity = Nothing
            Accesscontrollist = Nothing
            IsAccessFound = False

            ServerName = String.Empty
            ShareName = String.Empty
            ParentFolderName = String.Empty
            AccessType = String.Empty
            AccessList = String.Empty
            TargetFolderName = String.Empty


            ServerName = GetServerNameFromUNCPath(path)

            FileSecurity = System.IO.File.GetAccessControl(path)

            Accesscontrollist = FileSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each EachAccessRule In Accesscontrollist
                If EachAccessRule.IsInherited = False And OrphanedSID.Contains(EachAccessRule.IdentityReference.ToString()) Then
                    AccessList = SeperateBasicandAdvancedPermission(EachAccessRule.FileSystemRights)
                    ApplyToString = GetApplyTo(EachAccessRule.InheritanceFlags, EachAccessRule.PropagationFlags, path)
                    AccessType = EachAccessRule.AccessControlType.ToString
                    IsAccessFound = True
                    StoreCollectedPermissions(path, EachAccessRule.IdentityReference.ToString(), AccessList, AccessType, ApplyToString, "No")
                End If
            Next

        Catch Ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectOrphanedAccountFilePermissions")
        End Try
    End Sub

    Private Sub ProcessOrphanedAccountFilePermissionswithSubfiles(path As String)
        Try
            Dim filePaths() As String = System.IO.Directory.GetFiles(path)
            For Each filePath In filePaths
                SetStausTextnew(rtName, filePath, "Collecting permissions report...", "")
                ProcessOrphanedAccountFilePermission(filePath)
            Next
            Dim subdirectoryEntries() As String = System.IO.Directory.GetDirectories(path)
            For Each subdirectory In subdirectoryEntries
                ProcessOrphanedAccountFilePermissionswithSubfiles(subdirectory)
            Next
        Catch Ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectOrphanedAccountFilePermissionswithSubfiles")
        End Try
    End Sub

#End Region

#Region "Replace existing account permission"
    Public Sub RepalceExistpermission(dicEntryName As KeyValuePair(Of List(Of String), List(Of String)))
        Try
            rtName = dicEntryName.Key(0).ToString()
            SetStausTextnew(rtName, "", " Replacing existing account permissions with the new permissions...", "")
            If System.IO.Directory.Exists(rtName) Then
                ReplaceExistPermissionInDirectory(rtName, dicEntryName.Value(0).ToString())
            Else
                If (System.IO.File.Exists(rtName)) Then
                    ReplaceExistPermissionInFile(rtName, dicEntryName.Value(0).ToString())
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(SidCurrentItemName & " not found") Then ErrorDescription.Add(SidCurrentItemName & " not found")
                    WriteToLog(Err.Number, SidCurrentItemName & " not found", "DataCom-Permission Manager", "RepalceExistpermission")
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RepalceExistpermission")
        End Try
    End Sub

    Private Sub ReplaceExistPermissionInDirectory(directoryPath As String, SID As String)
        Try
            AccessType = GetselectedAccessControlType()
            InheritanceFlag = GetselectedInheritenceflag()
            PropagationFlag = GetselectedPropagationflag()
            fileSystemRight = CollectSelectedPermission()
            Dim DirInfo = New DirectoryInfo(directoryPath)
            dir_rules = Directory.GetAccessControl(directoryPath, AccessControlSections.Access)

            If dir_rules.AreAccessRulesProtected Then
                Inheritvalue = False
            Else
                Inheritvalue = True
            End If

            AccountName = SID.Trim()
            AccSid = GetSidValue(AccountName, directoryPath)
            SetStausTextnew(rtName, AccountName, " Replacing existing account permissions with the new permissions...", "")
            If AccSid <> String.Empty Then
                Dim accessrule As FileSystemAccessRule = New FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(AccSid), fileSystemRight, InheritanceFlag, PropagationFlag, AccessType)
                For Each Access_Rule In dir_rules.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
                    If Not Access_Rule.IsInherited And String.Equals(AccSid, Access_Rule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        ModifyDirectoryFullControlRights(accessrule, dir_rules, DirInfo)
                        GoTo ApplyRemainingRights
                    End If
                Next
                dir_rules.AddAccessRule(accessrule)
            End If
ApplyRemainingRights:
            ModifyRestofDirectoryRight(dir_rules, DirInfo)
            CheckandAllowInheritance(directoryPath, Inheritvalue)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceExistPermissionInDirectory")
        End Try
    End Sub

    Private Sub ReplaceExistPermissionInFile(file As String, SID As String)
        Try
            AccessType = GetselectedAccessControlType()
            InheritanceFlag = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            PropagationFlag = PropagationFlags.None
            fileSystemRight = CollectSelectedPermission()
            Dim DirInfo = New DirectoryInfo(file)
            dir_rules = Directory.GetAccessControl(file, AccessControlSections.Access)
            If dir_rules.AreAccessRulesProtected Then
                Inheritvalue = False
            Else
                Inheritvalue = True
            End If

            AccountName = SID.Trim()
            AccSid = GetSidValue(AccountName, file)
            SetStausTextnew(rtName, AccountName, " Replacing existing account permissions with the new permissions...", "")
            If AccSid <> String.Empty Then
                Dim accessrule As FileSystemAccessRule = New FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(AccSid), fileSystemRight, InheritanceFlag, PropagationFlag, AccessType)
                For Each Access_Rule In dir_rules.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
                    If Not Access_Rule.IsInherited And String.Equals(AccSid, Access_Rule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        ModifyDirectoryFullControlRights(accessrule, dir_rules, DirInfo)
                        GoTo ApplyRemainingRights
                    End If
                Next
                dir_rules.AddAccessRule(accessrule)
            End If
ApplyRemainingRights:
            ModifyRestofDirectoryRight(dir_rules, DirInfo)
            CheckandAllowInheritance(file, Inheritvalue)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceExistPermissionInFile")
        End Try
    End Sub
#End Region

End Class
