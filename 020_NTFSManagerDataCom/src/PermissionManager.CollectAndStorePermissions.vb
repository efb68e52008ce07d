' Walks folder trees and reads their access control data, then writes one row per finding into a
' backend report table. The data is the explicit (non-inherited) access rules and the applied
' Central Access Policy name. The ...withApplySubDir entry points hand each child folder to the
' recursive Traverse... methods. Each of those processes its own folder first and then descends
' depth-first into its children. Folder and file collectors turn each rule's rights mask into text
' through SeperateBasicandAdvancedPermission and store it with StoreCollectedPermissions, opening
' a fresh connection for every row. Each method catches its own errors into IsErrorFreeStatus,
' ErrorDescription and the log, so a failure ends only the folder or subtree where it happened.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.LDAP
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Management.Automation
Partial Public Class PermissionManager
    ''' <summary>
    ''' Used only to read the Central Access Policy name applied to a folder.
    ''' </summary>
    Dim objNTFSDACLHandler As DynamicAccessControl.GetDAC = New DynamicAccessControl.GetDAC
    ''' <summary>
    ''' Cleared before each access rule is converted, then read by TraverseListandSeperateRights
    ''' after CheckBasicorAdvancedPermission has been called for every permission name. Only this
    ''' list's entries reach the stored Permissions text.
    ''' </summary>
    Private lstFSAdvancedPermission As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Cleared together with the advanced list before each rule, so names from one rule never carry
    ''' into the next.
    ''' </summary>
    Private lstFSBasicPermission As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Appended after every advanced permission except the last. When it is Nothing,
    ''' StringBuilder.Append adds nothing and entries are separated by line breaks only.
    ''' </summary>
    Private m_DelimtoUse1 As String
    ''' <summary>
    ''' Passed as the first argument of every status update made during traversal.
    ''' </summary>
    Private LTStatus As String
#Region "Public Method"


    'Traverse through the directory to collect the Central Access Policy report.
    'Collect Access rules of a directory
    Private Sub btnCollectSelectedpathDirCAP(ByVal FolderPath As String, ByVal bIsSearch As Boolean)
        Try
            Dim strCAPName As String = String.Empty
            ' strCAPName starts empty and is read back after this call. A blank value means no row
            ' is written in either mode.
            objNTFSDACLHandler.GetAppliedCAPonFolders(FolderPath, strCAPName)
            If bIsSearch = True Then
                ' In search mode a row is stored only for a non-blank name that equals PolicyName
                ' ignoring case. For example, with PolicyName "Finance" a folder reporting
                ' "FINANCE" is stored and one reporting "HR" is skipped.
                If String.Equals(PolicyName, strCAPName, StringComparison.InvariantCultureIgnoreCase) = True And Not String.IsNullOrWhiteSpace(strCAPName) Then
                    StoreCollectedCAPS(FolderPath, strCAPName)
                End If
            Else
                ' Outside search mode every folder with a non-blank policy name is stored,
                ' whatever the name.
                If Not String.IsNullOrWhiteSpace(strCAPName) Then
                    StoreCollectedCAPS(FolderPath, strCAPName)
                End If
            End If

        Catch ex As Exception
            ' Errors are recorded rather than rethrown. The flag is cleared, each distinct
            ' Err.Description is kept once, and the event is logged under this method's name. The
            ' caller's loop then carries on with the next folder.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirCAP")
        End Try
    End Sub


    'Traverse through the directory to collect the permission report
    'Collect Access rules of a directory
    Private Sub btnCollectSelectedpathDirPermissions(ByVal FolderPath As String)
        Try
            Dim objfso As DirectoryInfo = New DirectoryInfo(FolderPath)
            Dim objFileRights As FileSystemRights = 0
            Dim objSecurity As DirectorySecurity = Nothing
            Dim objRules As AuthorizationRuleCollection = Nothing
            Dim bIsFoundInheritedPermission As Boolean = False
            Dim objAccessRule As FileSystemAccessRule
            Dim strServerName As String = String.Empty
            Dim strNTName As String = String.Empty
            Dim strAccountType As String = String.Empty
            Dim strAccessControlType As String = String.Empty
            Dim strRights As String = String.Empty
            Dim strDomainName As String = String.Empty
            ' The server part of a UNC path is used when resolving each rule's SID to an account
            ' name.
            strServerName = GetServerNameFromUNCPath(FolderPath)
            objSecurity = Directory.GetAccessControl(FolderPath)
            ' The arguments keep explicit rules, drop inherited ones and return identities as
            ' SecurityIdentifier. The IsInherited test below therefore acts as a second filter.
            objRules = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each objAccessRule In objRules
                If objAccessRule.IsInherited = False Then
                    ' strDomainName is the value written to the User/Group Name column for this
                    ' rule.
                    ConvertSidToDomainAndName(objAccessRule.IdentityReference, strServerName, strDomainName, strNTName)
                    strRights = SeperateBasicandAdvancedPermission(objAccessRule.FileSystemRights)
                    ' strApplyTo is class-level state and is overwritten for every rule before it
                    ' is stored.
                    strApplyTo = GetApplyTo(objAccessRule.InheritanceFlags, objAccessRule.PropagationFlags, FolderPath)
                    strAccessControlType = objAccessRule.AccessControlType.ToString
                    bIsFoundInheritedPermission = True
                    ' Each explicit rule becomes its own row marked Inherited "No". A folder with
                    ' three explicit rules yields three rows, each written on its own connection.
                    StoreCollectedPermissions(FolderPath, strDomainName, strRights, strAccessControlType, strApplyTo, "No")
                End If
            Next
        Catch ex As Exception
            ' Recorded like every other error here, so one unreadable ACL does not stop the
            ' traversal that called this method.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirPermissions")
        End Try
    End Sub

    'Traverse through the directory to collect the Central Access Policy report.
    'Collect Access rules of a directory
    Private Sub btnCollectSelectedpathDirCAPswithApplySubDir(ByVal FolderPath As String, ByVal bIsSearch As Boolean)
        Dim objdir As DirectoryInfo = Nothing
        Dim sPath As String = String.Empty
        Dim objfol As DirectoryInfo
        Try
            objdir = New DirectoryInfo(FolderPath)
            ' The first status message has no path; later messages name the folder about to be
            ' processed.
            SetStausTextnew(LTStatus, "", "Collecting Central Access Policies report...", "")
            ' Both branches collect the selected folder itself. The only difference is whether
            ' children are walked afterwards.
            If objdir.GetDirectories.Count = 0 Then
                btnCollectSelectedpathDirCAP(FolderPath, bIsSearch)
            Else
                btnCollectSelectedpathDirCAP(FolderPath, bIsSearch)
                ' Each child goes to the recursive traversal, which handles that child and all of
                ' its descendants. The selected folder is therefore processed exactly once, here.
                For Each objfol In objdir.GetDirectories
                    sPath = objfol.FullName
                    SetStausTextnew(LTStatus, sPath, "Collecting Central Access Policies report...", "")
                    TraversetoCollectSelectedpathDirCAPs(sPath, bIsSearch)
                Next
            End If
        Catch ex As Exception
            ' An error in listing the selected folder's children ends collection for the whole
            ' selection. Errors inside a child's traversal are caught there instead.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirCAPswithApplySubDir")
        End Try
    End Sub

    'Traverse through the directory to collect the permission report.
    'Collect Access rules of a directory
    Private Sub btnCollectSelectedpathDirPermissionswithApplySubDir(ByVal FolderPath As String, Optional ByVal strCurrentPage As String = "Searchselectedpath")
        Dim objdir As DirectoryInfo = Nothing
        Dim sPath As String = String.Empty
        Dim objfol As DirectoryInfo
        Try
            objdir = New DirectoryInfo(FolderPath)
            SetStausTextnew(LTStatus, "", "Collecting permissions report...", "")
            ' The selected folder's own rules are collected by the caller, so a folder without
            ' subfolders adds nothing here.
            If objdir.GetDirectories.Count = 0 Then
                ' For a folder without subfolders, CheckPatternAndCollectRevokeAccount runs only
                ' when the path differs from currentSharedPath. Under the default Option Compare
                ' Binary this comparison is case-sensitive.
                If FolderPath <> currentSharedPath Then CheckPatternAndCollectRevokeAccount(FolderPath, strCurrentPage)
            Else
                ' Children are processed with the same strCurrentPage value, which defaults to
                ' "Searchselectedpath" and is passed unchanged to every level.
                For Each objfol In objdir.GetDirectories
                    sPath = objfol.FullName
                    SetStausTextnew(LTStatus, sPath, "Collecting permissions report...", "")
                    TraversetoCollectSelectedpathDirPermissions(sPath, strCurrentPage)
                Next
            End If
        Catch ex As Exception
            ' Recorded and logged. Only children not yet visited when the error occurred are
            ' skipped.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathDirPermissionswithApplySubDir")
        End Try
    End Sub



    'Traverse through the directory to collect the Central Access Policy report.
    'Collect Access rules of a directory (Search from root to leaf)
    Private Sub TraversetoCollectSelectedpathDirCAPs(ByVal FolderPath As String, ByVal bIsSearch As Boolean)
        Dim objdir As DirectoryInfo = Nothing
        Dim sPath As String = String.Empty
        Dim objfol As DirectoryInfo
        Try
            objdir = New DirectoryInfo(FolderPath)
            SetStausTextnew(LTStatus, FolderPath, "Collecting Central Access Policies report...", "")
            ' The traversal is pre-order. The current folder's policy is collected before any
            ' child, so rows appear root first, then each subtree in GetDirectories order.
            If objdir.GetDirectories.Count = 0 Then
                btnCollectSelectedpathDirCAP(FolderPath, bIsSearch)
            Else
                btnCollectSelectedpathDirCAP(FolderPath, bIsSearch)
                For Each objfol In objdir.GetDirectories
                    sPath = objfol.FullName
                    SetStausTextnew(LTStatus, sPath, "Collecting Central Access Policies report...", "")
                    ' Recursion depth equals folder depth. Each level has its own Try, so a
                    ' failure inside one subtree is caught at that level and the parent's loop
                    ' moves on to the next sibling.
                    TraversetoCollectSelectedpathDirCAPs(sPath, bIsSearch)
                Next
            End If
        Catch ex As Exception
            ' Recorded once per distinct message and logged with this method's name.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedpathDirCAPs")
        End Try
    End Sub
    'Traverse through the directory to collect the permission report.
    'Collect Access rules of a directory (Search from root to leaf)
    Private Sub TraversetoCollectSelectedpathDirPermissions(ByVal FolderPath As String, ByVal strCurrentPage As String)
        Dim objdir As DirectoryInfo = Nothing
        Dim sPath As String = String.Empty
        Dim objfol As DirectoryInfo
        Try
            objdir = New DirectoryInfo(FolderPath)
            SetStausTextnew(LTStatus, FolderPath, "Collecting permissions report...", "")
            ' Same pre-order shape as the policy traversal, but each folder goes through
            ' CheckPatternAndCollectRevokeAccount with the page value from the entry point.
            If objdir.GetDirectories.Count = 0 Then
                CheckPatternAndCollectRevokeAccount(FolderPath, strCurrentPage)
            Else
                CheckPatternAndCollectRevokeAccount(FolderPath, strCurrentPage)
                For Each objfol In objdir.GetDirectories
                    sPath = objfol.FullName
                    SetStausTextnew(LTStatus, sPath, "Collecting permissions report...", "")
                    ' The page value is passed down unchanged, so every descendant is handled the
                    ' same way as the first child.
                    TraversetoCollectSelectedpathDirPermissions(sPath, strCurrentPage)
                Next
            End If
        Catch ex As Exception
            ' Logged under this method's name. The parent level continues with its remaining
            ' children.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedpathDirPermissions")
        End Try
    End Sub


    'Traverse through the directory to collect permission report of a account.
    Private Sub TraversetoCollectSelectedAccountDir(ByVal FolderPath As String, ByVal strCurrentPage As String)
        Dim objdir As DirectoryInfo = Nothing
        Dim sPath As String = String.Empty
        Dim objfol As DirectoryInfo
        Try
            objdir = New DirectoryInfo(FolderPath)
            SetStausTextnew(LTStatus, FolderPath, "Collecting permissions report...", "")
            ' The body matches TraversetoCollectSelectedpathDirPermissions. It recurses into
            ' itself and logs under its own name, so errors from this walk can be told apart in
            ' the log.
            If objdir.GetDirectories.Count = 0 Then
                CheckPatternAndCollectRevokeAccount(FolderPath, strCurrentPage)
            Else
                CheckPatternAndCollectRevokeAccount(FolderPath, strCurrentPage)
                For Each objfol In objdir.GetDirectories
                    sPath = objfol.FullName
                    SetStausTextnew(LTStatus, sPath, "Collecting permissions report...", "")
                    ' Every level passes the same strCurrentPage value to
                    ' CheckPatternAndCollectRevokeAccount.
                    TraversetoCollectSelectedAccountDir(sPath, strCurrentPage)
                Next
            End If
        Catch ex As Exception
            ' Recorded and logged with this method's name.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedAccountDir")
        End Try
    End Sub
    'Search File and collect the file details from selected path
    Private Sub btnCollectSelectedPathFilePermissions(ByVal FilePath As String)
        ' File counterpart of the folder collector. Rules come from File.GetAccessControl, and the
        ' file path is passed to GetApplyTo.
        Try
            Dim objFile As FileInfo = New FileInfo(FilePath)
            Dim objFileRights As FileSystemRights = 0
            Dim objSecurity As FileSecurity = Nothing
            Dim objRules As AuthorizationRuleCollection = Nothing
            Dim bIsFoundInheritedPermission As Boolean = False
            Dim objAccessRule As FileSystemAccessRule
            Dim strServerName As String = String.Empty
            Dim strNTName As String = String.Empty
            Dim strAccountType As String = String.Empty
            Dim strAccessControlType As String = String.Empty
            Dim strRights As String = String.Empty
            Dim strDomainName As String = String.Empty
            strServerName = GetServerNameFromUNCPath(FilePath)
            objSecurity = File.GetAccessControl(FilePath)
            ' Only explicit rules with SID identities are returned, matching the folder collector.
            objRules = objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            For Each objAccessRule In objRules
                If objAccessRule.IsInherited = False Then
                    ConvertSidToDomainAndName(objAccessRule.IdentityReference, strServerName, strDomainName, strNTName)
                    strRights = SeperateBasicandAdvancedPermission(objAccessRule.FileSystemRights)
                    strApplyTo = GetApplyTo(objAccessRule.InheritanceFlags, objAccessRule.PropagationFlags, FilePath)
                    strAccessControlType = objAccessRule.AccessControlType.ToString
                    bIsFoundInheritedPermission = True
                    ' Each explicit rule on the file becomes one row marked Inherited "No".
                    StoreCollectedPermissions(FilePath, strDomainName, strRights, strAccessControlType, strApplyTo, "No")
                End If
            Next
        Catch ex As Exception
            ' Recorded like the other collectors' errors, so one unreadable file does not end the
            ' calling search.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFilePermissions")
        End Try
    End Sub

#End Region
#Region "General Methods"
    'Updates the Central Access Policy Report in the Backend Database
    Private Sub StoreCollectedCAPS(ByVal strCollecteditem As String, ByVal strCollectedCAPs As String)
        Try
            Dim bCloseRecordset As Boolean = False
            Dim RecSetEXEC As Object = Nothing
            Dim recTemp As Object = Nothing
            Dim strquery As String = String.Empty
            Dim strCurrentPath As String = String.Empty
            Dim strCurrentdir As String = String.Empty
            Dim bOpenConnection As Boolean = False
            Dim bOpenRecordset As Boolean = False
            ' The backend decides where rows go. An Access backend opens PermissionManager.dat
            ' through CurrentPath; any other backend opens a connection named
            ' "NTFSSecurityManager-" plus this computer's name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bOpenConnection = OpenConnection(RecSetEXEC, CurrentPath("PermissionManager.dat", True))
            Else
                bOpenConnection = OpenDBConnectionEx(RecSetEXEC, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If bOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The condition 1=2 matches no rows. This opens an empty recordset that
                    ' carries the table's columns, so AddNew can append without reading existing
                    ' data.
                    strquery = "SELECT * FROM [tblManagerCAPReports] Where 1=2"
                    bOpenRecordset = OpenRecordSet(recTemp, strquery, RecSetEXEC, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    strquery = "SELECT * FROM [tblManagerCAPReports] Where 1=2"
                    bOpenRecordset = OpenRecordsetEx(RecSetEXEC, recTemp, strquery)
                End If
                If bOpenRecordset = True Then
                    ' These calls are late-bound on Object, which Option Strict Off allows. A
                    ' misspelled column name would only fail at run time and be caught below.
                    recTemp.AddNew()
                    recTemp("Folder/File Path") = strCollecteditem
                    recTemp("CAP Name") = strCollectedCAPs
                    recTemp.update()
                End If
                ' This runs whenever the connection opened, even when the recordset did not.
                CloseRecordset(recTemp, True)
            End If
            ' Called whether or not the connection opened, and once per stored policy row.
            CloseConnection(RecSetEXEC)
        Catch ex As Exception
            ' A failed insert is recorded and logged, and the traversal carries on with the next
            ' folder.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "StoreCollectedCAPS")
        End Try
    End Sub
    'Updates the selected path in the Permission Report in the Backend Database
    Private Sub StoreCollectedPermissionsforReplace(ByVal strCollecteditem As String, ByVal strCollectedDomain As String, ByVal strCollectedRights As String, ByVal strAccessControlType As String, ByVal strApplyTo As String, ByVal strInherited As String)
        Try
            Dim bCloseRecordset As Boolean = False
            Dim RecSetEXEC As Object = Nothing
            Dim recTemp As Object = Nothing
            Dim strquery As String = String.Empty
            Dim strCurrentPath As String = String.Empty
            Dim strCurrentdir As String = String.Empty
            Dim bOpenConnection As Boolean = False
            Dim bOpenRecordset As Boolean = False
            ' The connection and recordset steps match StoreCollectedCAPS; only the table and
            ' columns differ.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bOpenConnection = OpenConnection(RecSetEXEC, CurrentPath("PermissionManager.dat", True))
            Else
                bOpenConnection = OpenDBConnectionEx(RecSetEXEC, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If bOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strquery = "SELECT * FROM [tblManagerReports] Where 1=2"
                    bOpenRecordset = OpenRecordSet(recTemp, strquery, RecSetEXEC, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    strquery = "SELECT * FROM [tblManagerReports] Where 1=2"
                    bOpenRecordset = OpenRecordsetEx(RecSetEXEC, recTemp, strquery)
                End If
                If bOpenRecordset = True Then
                    recTemp.AddNew()
                    recTemp("Folder/File Path") = strCollecteditem
                    recTemp("User/Group Name") = strCollectedDomain
                    recTemp("Permissions") = strCollectedRights
                    recTemp("ApplyTo") = strApplyTo
                    recTemp("Access control Type") = strAccessControlType
                    ' The Inherited column takes whatever text the caller passes.
                    recTemp("Inherited") = strInherited
                    recTemp.update()
                End If
                CloseRecordset(recTemp, True)
            End If
            CloseConnection(RecSetEXEC)
        Catch ex As Exception
            ' Logged under its own name so inserts made through this method can be told apart from
            ' StoreCollectedPermissions.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "StoreCollectedPermissionsforReplace")
        End Try
    End Sub

    'Updates the selected path in the Permission Report in the Backend Database
    Private Sub StoreCollectedPermissions(ByVal strCollecteditem As String, ByVal strCollectedDomain As String, ByVal strCollectedRights As String, ByVal strAccessControlType As String, ByVal strApplyTo As String, ByVal strInherited As String)
        Try
            Dim bCloseRecordset As Boolean = False
            Dim RecSetEXEC As Object = Nothing
            Dim recTemp As Object = Nothing
            Dim strquery As String = String.Empty
            Dim strCurrentPath As String = String.Empty
            Dim strCurrentdir As String = String.Empty
            Dim bOpenConnection As Boolean = False
            Dim bOpenRecordset As Boolean = False
            ' Each call opens and closes its own connection, so a folder with many explicit rules
            ' costs one connection per rule.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bOpenConnection = OpenConnection(RecSetEXEC, CurrentPath("PermissionManager.dat", True))
            Else
                bOpenConnection = OpenDBConnectionEx(RecSetEXEC, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If bOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strquery = "SELECT * FROM [tblManagerReports] Where 1=2"
                    bOpenRecordset = OpenRecordSet(recTemp, strquery, RecSetEXEC, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    strquery = "SELECT * FROM [tblManagerReports] Where 1=2"
                    bOpenRecordset = OpenRecordsetEx(RecSetEXEC, recTemp, strquery)
                End If
                If bOpenRecordset = True Then
                    recTemp.AddNew()
                    recTemp("Folder/File Path") = strCollecteditem
                    recTemp("User/Group Name") = strCollectedDomain
                    recTemp("Permissions") = strCollectedRights
                    recTemp("ApplyTo") = strApplyTo
                    recTemp("Access control Type") = strAccessControlType
                    ' The collectors in this class always pass "No" here because they store
                    ' explicit rules only.
                    recTemp("Inherited") = strInherited
                    recTemp.update()
                End If
                CloseRecordset(recTemp, True)
            End If
            CloseConnection(RecSetEXEC)
        Catch ex As Exception
            ' A failed insert loses only this row. The calling loop continues with the next rule.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "StoreCollectedPermissions")
        End Try
    End Sub

    'Separate the advanced permissions from the basic permissions
    Private Function SeperateBasicandAdvancedPermission(ByVal objFileRights As FileSystemRights) As String
        Dim strTemp As String = String.Empty
        Dim lstpermission As List(Of String) = Nothing
        Try
            ' Both lists are fields shared across calls. Clearing them first is what stops one
            ' rule's names from appearing in the next rule's text.
            lstFSBasicPermission.Clear()
            lstFSAdvancedPermission.Clear()
            ' The rights mask is expanded into a list of permission names before classification.
            lstpermission = AssignPermissionsWithContainer(objFileRights)
            strTemp = TraverseListandSeperateRights(lstpermission)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateBasicandAdvancedPermission")
        End Try
        ' On error the result stays empty, so a stored row gets a blank Permissions value instead
        ' of aborting the collection.
        SeperateBasicandAdvancedPermission = strTemp
    End Function

    'List all the Permission and separates the advanced permission from the list of permission.
    'All the advanced permissions are clubbed as a string and returned.
    Private Function TraverseListandSeperateRights(ByVal lstpermission As List(Of String)) As String
        Dim strTemp As String = String.Empty
        Dim sb As StringBuilder
        sb = New StringBuilder()
        Try
            For Each strPermission As String In lstpermission
                ' Each name is classified first; joining below reads only the advanced list.
                CheckBasicorAdvancedPermission(strPermission)
            Next
            ' Entries are joined with the delimiter and a line break after each except the last.
            ' With entries A, B, C and delimiter ";" the result is "A;", newline, "B;", newline,
            ' "C". One entry gives just its name, and none gives an empty string.
            For intcount As Integer = 0 To lstFSAdvancedPermission.Count - 1
                If intcount <> lstFSAdvancedPermission.Count - 1 Then
                    sb.Append(lstFSAdvancedPermission.Item(intcount).ToString()).Append(m_DelimtoUse1)
                    sb.AppendLine()
                Else
                    sb.Append(lstFSAdvancedPermission.Item(intcount).ToString())
                End If
            Next
            strTemp = sb.ToString()
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseListandSeperateRights")
        End Try
        ' strTemp is assigned only after joining finishes, so an error anywhere above returns an
        ' empty string rather than partial text.
        TraverseListandSeperateRights = strTemp
    End Function

#End Region
End Class
