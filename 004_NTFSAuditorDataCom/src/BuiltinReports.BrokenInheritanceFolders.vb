' Builds a report of folders whose access rules include no inherited entries. For each such folder
' it writes one folder row and one or more ACE rows. VulnerabilitiesSharesForOrphaned is the entry
' point. For each selected share it copies that share's options into shared fields and calls
' GetVulnerabilitiesSubFolderForOrphaned. That method resolves the domain controller, then checks
' the share root and each folder chosen by a traversal or level-selection routine. Each folder
' goes through GetFolderObjectPermissionsForBrokenInheritance, which stores the folder row and,
' when that succeeds, passes the folder to VulnerabilitiesListForBrokenInheritance to write its
' ACE rows. Shared fields such as strShareUNCPath, AssignedServerName, AssignedDomainController,
' the member list and the member cache table carry state between these calls, and a non-empty
' cancel text box stops the run before the next folder.
#Region "Imports"
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.IO
Imports System.Security
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.Text

Imports System.Threading.Tasks.Dataflow
Imports System.Security.Principal

Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.Utilities
Imports NTFSSecurityManagementSuiteCommon.Logging
Imports NTFSSecurityManagementSuiteCommon.PermissionsApplicability
Imports NTFSSecurityManagementSuiteCommon.AccountSIDHandler
Imports NTFSSecurityManagementSuiteCommon.DNSCacheHandler
Imports NTFSSecurityManagementSuiteCommon.DirectoryHandlerFactory
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.SMTPSettings
Imports NTFSSecurityManagementSuiteCommon.Alerts
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager.TBCount
Imports System.Xml.XPath

Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports System.Runtime.Serialization.Formatters.Soap

Imports NTFSSecurityManagementSuiteCommon
Imports DocumentFormat.OpenXml
Imports DataTable = System.Data.DataTable
Imports System.Text.RegularExpressions
#End Region

#Region "Reports"

#Region "Vulnerabilities"

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Credentials given to AccountObjectStatus when account status is queried; both are reset to
    ''' empty for each share in GetVulnerabilitiesSubFolderForOrphaned.
    ''' </summary>
    Private _UserName As String
    Private _Password As String
    ''' <summary>
    ''' Set when txtCancel holds any text; the share loop in VulnerabilitiesSharesForOrphaned checks
    ''' it before starting each share.
    ''' </summary>
    Private tBoolCancel As Boolean
    ''' <summary>
    ''' Member entries for the group of the rule being listed, read through late binding of Members,
    ''' Type and SubGroup; it is cleared per folder, before each member lookup and after each rule.
    ''' </summary>
    Private objUserMem_ColList As List(Of Object)
    Private strNewMemberName As String
    ''' <summary>
    ''' Cache of group members keyed by ServerName and UserName; its five string columns are added
    ''' on first use.
    ''' </summary>
    Private Available_SubGroupMembers_Coll As DataTable
    Private objDataColumn As DataColumn
    ''' <summary>
    ''' Root path of the share being scanned, used to keep the root from being processed a second
    ''' time from the subfolder list.
    ''' </summary>
    Private strNewSubFolderName As String
    ''' <summary>
    ''' Path of the folder whose ACEs are being listed.
    ''' </summary>
    Private strCurrentSubFolderPath As String
    ''' <summary>
    ''' Holds the first table name passed to VulnerabilitiesSharesForOrphaned.
    ''' </summary>
    Private IncludeDBTable As String
    ''' <summary>
    ''' Table that receives the ACE rows written by StoreACEDetailsForSecurityVulnerabilities.
    ''' </summary>
    Private strMainTableName As String
    ''' <summary>
    ''' Cancel signal: any non-whitespace text in this box sets tBoolCancel at the next check.
    ''' </summary>
    Private txtCancel As System.Windows.Forms.TextBox
    ''' <summary>
    ''' When True, account status objects are built with empty credentials instead of _UserName and
    ''' _Password.
    ''' </summary>
    Private _ShowDetailsFromCacheOnly As Boolean

    ' Gets Folder object permissions for Broken Inheritance (Explicit ACE Only Mode)
    Private Sub GetFolderObjectPermissionsForBrokenInheritance(ByVal strFilePath As String, ByVal strSubFolderPath As String, ByVal blnIsTopRootFolders As Boolean, ByVal declareDomain As String)

        Dim objDACL As DirectorySecurity = Nothing
        Dim objAuthRules As AuthorizationRuleCollection = Nothing

        Dim sharePath As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strACEType As String = String.Empty
        Dim PerType As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim strACEPermission As String = String.Empty
        Dim str As String = String.Empty
        Dim strSitePath As String = String.Empty


        Try

            ' The share name is taken from strShareUNCPath, the root being scanned, while strShareName
            ' below comes from the folder being examined.
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' GetFileName keeps only the last segment of what GetShareFolderNameFromUNCPath
            ' returns, so the name stored is the final folder of the root path.
            strShareFolderName = IO.Path.GetFileName(strShareFolderName)
            ' strSitePath is filled before the ACL is read, so the error branch below can store it
            ' as well.
            GetLocationPath(strSubFolderPath, strSitePath)

            ' When the folder is the scanned root itself, the root path is used as sharePath.
            ' Otherwise sharePath is rebuilt as "\\" followed by the parent part of the folder's
            ' share-relative path.
            If String.Equals(strShareUNCPath, strSubFolderPath) Then
                sharePath = strShareUNCPath
                strShareName = GetShareFolderNameFromUNCPath(strSubFolderPath)
                strShareName = IO.Path.GetFileName(strShareName)
            Else
                sharePath = GetShareFolderNameFromUNCPath(strSubFolderPath)
                sharePath = IO.Path.GetDirectoryName(sharePath)
                sharePath = "\\" & sharePath
                strShareName = GetShareFolderNameFromUNCPath(strSubFolderPath)
                strShareName = IO.Path.GetFileName(strShareName)
            End If

            Dim subdir As String()
            ' Listing subfolders when error details are wanted makes an unreadable folder throw
            ' here, so the Catch block records the error against that folder.
            If IncludeErrorDetails = True AndAlso Not File.Exists(strSubFolderPath) Then
                subdir = Directory.GetDirectories(strSubFolderPath)
            End If

            ' Reading the ACL throws on access or path errors, which also goes to the Catch block.
            objDACL = Directory.GetAccessControl(strSubFolderPath)

            ' With ExcludeInheritance set, only explicit rules are collected; otherwise both
            ' explicit and inherited rules are collected.
            If (ExcludeInheritance = True) Then
                objAuthRules = objDACL.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                objAuthRules = objDACL.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            ' Fills str with the folder's ACL text, which is stored with the folder row and passed
            ' on to the ACE listing.
            GetFolderACLAndGetFolderPermissions(objDACL, strFilePath, str)
            ' In non-interactive runs each processed path is written to the validator stream and
            ' to the status file.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strSubFolderPath)
                WriteToStatusFile(ValidatorInfo, strSubFolderPath)
            End If
            ' ACE rows are written only when the folder row was stored; a False return skips this
            ' folder's ACE listing.
            If StoreFolderProperties(MainTable, strFilePath, strShareFolderName, strShareName, strSubFolderPath, str, "", "", False) Then
                VulnerabilitiesListForBrokenInheritance(strShareFolderName, strShareName, strSubFolderPath, strFilePath, str, declareDomain)
            End If

        Catch ex As Exception
            Dim strErrorMessage As String = String.Empty
            ' A message is built only from a non-zero Err.Number; with a zero number nothing is
            ' logged or stored for the failure.
            If Err.Number Then
                strErrorMessage = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForBrokenInheritance")
            End If
            If IncludeErrorDetails AndAlso Not String.IsNullOrEmpty(strErrorMessage) Then
                ' For the MS Access backend the long-path message is shortened and the three name
                ' fields are truncated. For example, a 250-character folder path is cut to 170
                ' characters before the error text is appended.
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    If String.Equals(strErrorMessage, "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                        strErrorMessage = "The specified path, file name, or both are too long."
                    End If
                    If strShareFolderName.Length >= 200 Then
                        strShareFolderName = strShareFolderName.Substring(0, 200)
                    End If
                    If strShareName.Length >= 200 Then
                        strShareName = strShareName.Substring(0, 200)
                    End If
                    If strSubFolderPath.Length >= 170 Then
                        strSubFolderPath = strSubFolderPath.Substring(0, 170)
                    End If
                End If


                ' The failure is recorded by appending " <message> " to each name field and
                ' passing True as the error flag. This happens once for the folder row and once
                ' for an ACE row whose ACE fields are still empty.
                StoreFolderProperties(MainTable, strFilePath, strShareFolderName & " " & "<" & strErrorMessage & ">" & " ", strShareName & " " & "<" & strErrorMessage & ">" & " ", strSubFolderPath & " " & "<" & strErrorMessage & ">" & " ", str, "", PerType, True)
                StoreACEDetailsForSecurityVulnerabilities(strMainTableName, strFilePath, strShareFolderName & " " & "<" & strErrorMessage & ">" & " ", strShareName & " " & "<" & strErrorMessage & ">" & " ", strSubFolderPath & " " & "<" & strErrorMessage & ">" & " ", PerType, strACEPermission, strIsInherited, strApplyTo, strACEType, "", "", "", "", "", "", strSitePath, True, "")
            End If
        Finally
            objDACL = Nothing : objAuthRules = Nothing
            sharePath = Nothing : strShareName = Nothing : strACEPermission = Nothing : strApplyTo = Nothing
            strIsInherited = Nothing : PerType = Nothing
        End Try
    End Sub

    'Gets Folder ACE Details for Broken Inheritance (Explicit ACE Only Mode)
    Private Sub VulnerabilitiesListForBrokenInheritance(ByRef strMainFolderName As String, ByRef strShareFolderName As String, ByRef strSubFolderPath As String, ByRef MainFolderPath As String, ByRef strSubFolderACE As String, ByRef declareDomain As String)

        Dim bIsInherited As Boolean
        Dim isGroupMember As Boolean = False
        Dim bIsExplicit As Boolean = False
        Dim lstInheritedAccounts As List(Of String)
        Dim objADEntry As ADEntry = Nothing
        Dim objAllowedPermissions As New List(Of String)
        Dim ActiveAccountObject As AccountObjectStatus = Nothing
        Dim objAuthRules As AuthorizationRuleCollection = Nothing
        Dim objGroupMembersObject As Object = Nothing
        Dim objDACL As DirectorySecurity = Nothing
        Dim groupsInfo As Object = Nothing
        Dim IsSubGroupMemberAvailable As Boolean = False
        Dim dtrMemDetails As DataRow() = Nothing
        Dim declaredDomainController As Object = Nothing
        Dim objDomainInfo As Object = Nothing
        Dim strPermissions As String = String.Empty
        Dim strACEType As String = String.Empty
        Dim strACEPermission As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim sbAllowedPermission As New StringBuilder
        Dim objSubGroupMembersStringBuffer As New StringBuilder()
        Dim Mtype As mGlob.ObjectType
        Dim activePermissions As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim SubGroupMembers As String = String.Empty
        Dim memberType As String = String.Empty
        Dim strMemberType As String = String.Empty
        Dim strRootShareName As String = String.Empty
        Dim strAccountType As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim subGroup As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strSitePath As String = ""
        Dim strMemberName As String = String.Empty
        Dim strAccountDomName As String = String.Empty
        Dim strFilterExpression As String
        Dim intBFb As Integer
        Dim memberMaxToken As Integer

        ' Emptied first so that members gathered for a previous folder are not written for this
        ' one.
        objUserMem_ColList.Clear()
        lstInheritedAccounts = New List(Of String)
        Try
            strServerName = GetServerNameFromUNCPath(strSubFolderPath)
            ' The server name placed in the shared AssignedServerName is the one stored in every
            ' ACE row and used for member lookups.
            AssignedServerName = strServerName
            strCurrentSubFolderPath = strSubFolderPath
            objDACL = Directory.GetAccessControl(strSubFolderPath)
            ' A non-empty cancel box only sets the flag here. This folder is still listed in full,
            ' and the callers stop before the next folder or share.
            If Not String.IsNullOrEmpty(txtCancel.Text.Trim) Then
                tBoolCancel = True
            End If
            GetLocationPath(strSubFolderPath, strSitePath)
            ' Explicit and inherited rules are both read here, regardless of ExcludeInheritance,
            ' because the inherited ones decide whether the folder is reported.
            objAuthRules = objDACL.GetAccessRules(True, True, GetType(SecurityIdentifier))
            strRootShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strRootShareName = IO.Path.GetFileName(strRootShareName)
            ' Collects the account names of the inherited rules; only the count of that list is
            ' used below.
            GetExplicitAccessControlEntry(objAuthRules, strServerName, lstInheritedAccounts)

            ' A folder is reported only when none of its rules is inherited. An ACL with two
            ' explicit and three inherited rules is skipped, while one with only explicit rules
            ' has every rule listed.
            If lstInheritedAccounts.Count = 0 Then
                For Each rule As FileSystemAccessRule In objAuthRules
                    ' TranslateAccountSid fills strUserName and strAccountType, which drive every
                    ' branch below.
                    TranslateAccountSid(rule.IdentityReference, strServerName, strUserName, strAccountType, "")
                    ' Reset for each rule; InterpretAccessMaskBasicRights may set it and fill
                    ' activePermissions, which is split on "#" further down.
                    bIsExplicit = False
                    strPermissions = InterpretAccessMaskBasicRights(rule.FileSystemRights, bIsExplicit, activePermissions)
                    strApplyTo = GetApplyTo(rule.InheritanceFlags, rule.PropagationFlags, strSubFolderPath)
                    If rule.IsInherited = True Then
                        strIsInherited = YES
                    Else
                        strIsInherited = NO
                    End If
                    If rule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                        strACEType = ALLOW_ONLY
                    Else
                        strACEType = DENY_ONLY
                    End If
                    ' Group and Alias both map to the Group object type, which is used for the
                    ' member lookup.
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        strACEPermission = "Group"
                        Mtype = mGlob.ObjectType.Group
                    ElseIf (strAccountType = "User") Then
                        strACEPermission = "User"
                        Mtype = mGlob.ObjectType.User
                    ElseIf (strAccountType = "Well Known Sid") Then
                        strACEPermission = "Well Known Sid"
                        Mtype = mGlob.ObjectType.WellKnownSid
                    End If
                    ' For user accounts, the ACE type text becomes the account type followed by
                    ' the account status in parentheses.
                    If strAccountType = "User" Then
                        If Not String.IsNullOrEmpty(declareDomain) Then
                            ' The domain controller is resolved again for every user rule when a
                            ' domain is declared. An empty result is logged, and the status lookup
                            ' below is then skipped.
                            AssignedDomainController = getDomainController(declareDomain, declaredDomainController, objADEntry, bIsInherited, objGroupMembersObject, isGroupMember, groupsInfo, objDomainInfo)
                            If AssignedDomainController = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForBrokenInheritance")
                            End If
                        End If
                        If Not String.IsNullOrEmpty(AssignedDomainController) Then
                            RetriveAccountDomainNameFromAccountName(strUserName, strAccountDomName)
                            If Not String.IsNullOrEmpty(strAccountDomName) Then
                                ' In cache-only mode the status object gets empty credentials;
                                ' otherwise the stored _UserName and _Password are used.
                                If _ShowDetailsFromCacheOnly Then
                                    ActiveAccountObject = New AccountObjectStatus(strAccountDomName, "", "", False, Nothing, Nothing)
                                Else
                                    ActiveAccountObject = New AccountObjectStatus(strAccountDomName, _UserName, _Password, False, Nothing, Nothing)
                                End If
                                ' memberMaxToken is reset before each status query, since
                                ' GetAccountStatus receives it as an argument.
                                memberMaxToken = 0
                                strACEPermission = ActiveAccountObject.GetAccountStatus(False, memberMaxToken)
                                ' An empty status is reported as Active, so the text is either
                                ' "User (status)" or "User (Active)".
                                If Not String.IsNullOrEmpty(strACEPermission) Then
                                    strACEPermission = strAccountType & " " & "(" & strACEPermission & ")"
                                Else
                                    strACEPermission = strAccountType & " " & "(" & "Active" & ")"
                                End If
                            End If
                        End If
                    End If
                    ' Members are expanded only when member output is selected and the account is
                    ' a resolved group or alias.
                    If IncludeMember = True And Not strUserName = UNKNOWN_ACCOUNT AndAlso (strAccountType = "Group" Or strAccountType = "Alias") Then
                        ' WriteGroupMembersToList below reads cache columns 2 to 4 by position.
                        ' These are Members, MemberType and SubGroupMembers only when the columns
                        ' were added in the order used here.
                        If Not Available_SubGroupMembers_Coll.Columns.Contains("ServerName") Then
                            objDataColumn = New System.Data.DataColumn()
                            objDataColumn.ColumnName = "ServerName"
                            objDataColumn.DataType = System.Type.GetType("System.String")
                            Available_SubGroupMembers_Coll.Columns.Add(objDataColumn)
                        End If
                        If Not Available_SubGroupMembers_Coll.Columns.Contains("UserName") Then
                            objDataColumn = New System.Data.DataColumn()
                            objDataColumn.ColumnName = "UserName"
                            objDataColumn.DataType = System.Type.GetType("System.String")
                            Available_SubGroupMembers_Coll.Columns.Add(objDataColumn)
                        End If
                        If Not Available_SubGroupMembers_Coll.Columns.Contains("Members") Then
                            objDataColumn = New System.Data.DataColumn()
                            objDataColumn.ColumnName = "Members"
                            objDataColumn.DataType = System.Type.GetType("System.String")
                            Available_SubGroupMembers_Coll.Columns.Add(objDataColumn)
                        End If
                        If Not Available_SubGroupMembers_Coll.Columns.Contains("MemberType") Then
                            objDataColumn = New System.Data.DataColumn()
                            objDataColumn.ColumnName = "MemberType"
                            objDataColumn.DataType = System.Type.GetType("System.String")
                            Available_SubGroupMembers_Coll.Columns.Add(objDataColumn)
                        End If
                        If Not Available_SubGroupMembers_Coll.Columns.Contains("SubGroupMembers") Then
                            objDataColumn = New System.Data.DataColumn()
                            objDataColumn.ColumnName = "SubGroupMembers"
                            objDataColumn.DataType = System.Type.GetType("System.String")
                            Available_SubGroupMembers_Coll.Columns.Add(objDataColumn)
                        End If
                        If Available_SubGroupMembers_Coll.Rows.Count > 0 Then
                            ' Single quotes are doubled inside the DataTable filter literals, so a
                            ' name such as Dev's Team becomes Dev''s Team.
                            strFilterExpression = "ServerName ='" & Replace(strServerName, "'", "''") & "' And  UserName = '" & Replace(strUserName, "'", "''") & "'"
                            dtrMemDetails = Available_SubGroupMembers_Coll.Select(strFilterExpression)
                            If dtrMemDetails.Length > 0 Then
                                IsSubGroupMemberAvailable = True
                            Else
                                IsSubGroupMemberAvailable = False
                            End If
                        End If
                        ' Cached rows for this server and group are replayed into the member list.
                        ' On a miss, strNewMemberName is set and GetMemberInformation performs the
                        ' lookup.
                        If IsSubGroupMemberAvailable = True Then
                            For intBFb = 0 To dtrMemDetails.Length - 1
                                WriteGroupMembersToList(dtrMemDetails(intBFb)(2), dtrMemDetails(intBFb)(3), dtrMemDetails(intBFb)(4))
                            Next
                        Else
                            strNewMemberName = strUserName
                            objUserMem_ColList.Clear()
                            GetMemberInformation(Mtype, strUserName, AssignedServerName)
                        End If
                    End If
                    If IncludeMember = False Then
                        objSubGroupMembersStringBuffer.Clear()
                        objSubGroupMembersStringBuffer.Append("Option not selected")
                    End If
                    ' For an unresolved account, the ACE type column carries the account name
                    ' instead of a type.
                    If String.Equals(strUserName, UNKNOWN_ACCOUNT, System.StringComparison.InvariantCultureIgnoreCase) Then
                        strACEPermission = strUserName
                    End If

                    ' sb holds the rights text: either the basic-rights description, or each
                    ' "#"-separated right on its own line. For example, "Read#Write#" gives "Read
                    ' " and "Write ", each followed by CRLF, and the empty last piece is skipped.
                    Dim sb As New StringBuilder
                    If Not bIsExplicit Then
                        If Not String.IsNullOrEmpty(sb.ToString()) Then
                            sb.Append(strPermissions).Append(" ").Append(vbCrLf)
                        Else
                            sb.Append(strPermissions).Append(" ").Append(vbCrLf)
                        End If
                    Else
                        Dim arrFileSystemRights() As String = Split(activePermissions, "#", , CompareMethod.Binary)
                        For Each strRight As String In arrFileSystemRights
                            If Not String.IsNullOrEmpty(strRight) Then
                                If Not String.IsNullOrEmpty(sb.ToString()) Then
                                    sb.Append(strRight).Append(" ").Append(vbCrLf)
                                Else
                                    sb.Append(strRight).Append(" ").Append(vbCrLf)
                                End If
                            End If
                        Next
                    End If
                    ' When members were found, one ACE row is written per member entry; otherwise
                    ' a single row with empty member fields is written.
                    If IncludeMember = True Then
                        If objUserMem_ColList.Count > 0 Then
                            For Each objMemGroupDetails As Object In objUserMem_ColList
                                SubGroupMembers = objMemGroupDetails.Members
                                memberType = objMemGroupDetails.Type
                                subGroup = objMemGroupDetails.SubGroup
                                StoreACEDetailsForSecurityVulnerabilities(strMainTableName, AssignedServerName, strRootShareName, strShareFolderName, strSubFolderPath, strUserName, sb.ToString(), strIsInherited, strApplyTo, strACEPermission, strACEType, strMemberType, sbAllowedPermission.ToString(), SubGroupMembers.ToString(), memberType.ToString(), subGroup.ToString(), strSitePath, False, "")
                            Next
                        Else
                            StoreACEDetailsForSecurityVulnerabilities(strMainTableName, AssignedServerName, strRootShareName, strShareFolderName, strSubFolderPath, strUserName, sb.ToString(), strIsInherited, strApplyTo, strACEPermission, strACEType, strMemberType, sbAllowedPermission.ToString(), SubGroupMembers.ToString(), memberType.ToString(), subGroup.ToString(), strSitePath, False, "")
                        End If
                    Else
                        StoreACEDetailsForSecurityVulnerabilities(strMainTableName, AssignedServerName, strRootShareName, strShareFolderName, strSubFolderPath, strUserName, sb.ToString(), strIsInherited, strApplyTo, strACEPermission, strACEType, strMemberType, sbAllowedPermission.ToString(), SubGroupMembers.ToString(), memberType.ToString(), subGroup.ToString(), strSitePath, False, "")
                    End If
                    ' Member data is cleared after each rule so the next rule's rows do not repeat
                    ' it.
                    objUserMem_ColList.Clear()
                    SubGroupMembers = String.Empty
                    memberType = String.Empty
                    subGroup = String.Empty
                Next
            End If

        Catch ex As Exception
            ' An exception ends the listing for this folder, so rules after the failing one
            ' produce no rows.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForBrokenInheritance")
        Finally
            objDACL = Nothing : objAuthRules = Nothing : strAccountType = Nothing : strUserName = Nothing
            strServerName = Nothing : activePermissions = Nothing : strPermissions = Nothing : strMemberName = Nothing
            SubGroupMembers = Nothing : memberType = Nothing : subGroup = Nothing
        End Try

    End Sub

    'Collects the accounts of the inherited access rules
    Private Function GetExplicitAccessControlEntry(ByRef objAuthRules As AuthorizationRuleCollection, ByRef strServerName As String, ByRef lstInheritedAccounts As List(Of String)) As Object
        Dim strUserName As String = ""
        Try
            ' Every inherited rule adds its translated name, duplicates included. Any exception is
            ' swallowed, leaving only the names collected before it.
            For Each rule As FileSystemAccessRule In objAuthRules
                TranslateAccountSid(rule.IdentityReference, strServerName, strUserName, "", "")
                If rule.IsInherited Then
                    lstInheritedAccounts.Add(strUserName)
                End If
            Next
        Catch ex As Exception
        End Try
        ' Returns the same list the caller passed in, already filled through the reference.
        GetExplicitAccessControlEntry = lstInheritedAccounts
    End Function

    ''' <summary>
    ''' Scans each selected share in turn. All the option arrays are parallel, so one position
    ''' describes one share.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForOrphaned(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object,
       ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String,
        ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), ByVal varEnumIncludeUptoList() As Object, ByVal varEnumIncludeOnlyonList() As Object,
       ByVal varEnumIncludeAfterList() As Object, ByVal varEnumIncludeLeafList() As Object)

        Dim strServerName As String = String.Empty
        Dim intBFb As Integer
        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            ' The table names are kept in fields because the per-folder methods write to
            ' strMainTableName.
            IncludeDBTable = strTableName1
            strMainTableName = strTableName2

            DatabaseName = "NTFSSASV.ark"
            ' The loop runs from 0 to the upper bound minus one. An array with upper bound 3
            ' therefore scans positions 0, 1 and 2.
            For intBFb = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' tBoolCancel, set by the per-folder cancel checks, ends the loop before the next
                ' share starts.
                If Not tBoolCancel Then
                    strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(intBFb)))
                    ' strShareUNCPath is the shared root that the per-folder methods compare
                    ' against and take the root share name from.
                    strShareUNCPath = CStr(varShareFoldersList(intBFb))
                    IncludeUpto = CBool(varEnumIncludeUptoList(intBFb))
                    IncludeAfter = CBool(varEnumIncludeAfterList(intBFb))
                    IncludeLeaf = CBool(varEnumIncludeLeafList(intBFb))
                    IncludeOnlyon = CBool(varEnumIncludeOnlyonList(intBFb))
                    Subfolderlevel = CInt(varSubFolderlevelList(intBFb))
                    ' blnHideIdenticalPermissons is passed as the blnIsTopRootFolders argument.
                    ' The level value is passed here as a Long and is also stored in
                    ' Subfolderlevel as an Integer.
                    GetVulnerabilitiesSubFolderForOrphaned(strServerName, CStr(varShareFoldersList(intBFb)), CBool(varEnumShareFolderslevel(intBFb)), CLng(varSubFolderlevelList(intBFb)), blnHideIdenticalPermissons, CStr(varShareDomainList(intBFb)))
                Else
                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForOrphaned")
        End Try
    End Sub

    ''' <summary>
    ''' Scans one share: the root first, then each folder gathered by the traversal or level routine
    ''' chosen from IncludeFile, the share flag, the level and the Include flags.
    ''' </summary>
    Private Sub GetVulnerabilitiesSubFolderForOrphaned(ByVal strServerName As String, ByVal strMainFolderName As String, ByVal bIsSharedFolder As Boolean, ByVal subFolderLevel As Long, ByVal blnIsTopRootFolders As Boolean, ByVal declareDomain As String)

        Dim isGroupMember As Boolean
        Dim blnAvailable As Boolean
        Dim bIsInherited As Boolean
        Dim ObjADEntry As ADEntry = Nothing
        Dim objGroupMembersObject As Object
        Dim groupsInfo As Object
        Dim Subfolders As New List(Of String)
        Dim declaredDomainController As Object = Nothing
        Dim objDomainInfo As Object = Nothing
        Dim sFolder As String
        isGroupMember = False
        groupsInfo = Nothing
        objGroupMembersObject = Nothing
        bIsInherited = False
        Try
            ' Keeps the root path so each listed folder can be compared against it.
            strNewSubFolderName = strMainFolderName

            ' bIsInherited here only records that the domain equals the previous share's. In that
            ' case the domain controller lookup is skipped and AssignedDomainController keeps its
            ' value.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(declareDomain, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    bIsInherited = True
                End If
            End If
            AssignedDomainName = declareDomain

            ' Credentials are reset to empty for each share before any of its folders is read.
            _UserName = String.Empty
            _Password = String.Empty

            If Not String.IsNullOrEmpty(declareDomain) AndAlso bIsInherited = False Then
                AssignedDomainController = getDomainController(declareDomain, declaredDomainController, ObjADEntry, blnAvailable, objGroupMembersObject, isGroupMember, groupsInfo, objDomainInfo)
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForOrphaned")
                End If
            End If

            ShowDetailedProgressTrack(strNewSubFolderName, strNewSubFolderName, "", False, False)
            ' The root is always processed before any subfolder selection, and before the first
            ' cancel check.
            GetFolderObjectPermissionsForBrokenInheritance(strServerName, strNewSubFolderName, blnIsTopRootFolders, declareDomain)
            If IncludeFile = True Then
                ' A share at level 0 without leaf mode is walked in full by the traversal routine.
                ' Otherwise the level routines select the folders, checked in the order Upto,
                ' Onlyon, After, Leaf, so the first set flag wins.
                If bIsSharedFolder And subFolderLevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryWithFileForVulnerabilities(bIsSharedFolder, strNewSubFolderName, Subfolders)
                    For Each sFolder In Subfolders
                        ' Cancellation is checked before every folder. Exit Sub skips the rest of
                        ' the share, and the caller's loop then stops on tBoolCancel.
                        If Not String.IsNullOrEmpty(txtCancel.Text.Trim) Then
                            tBoolCancel = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(strNewSubFolderName, sFolder, "", False, False)
                        ' A folder equal to the root path is skipped because the root was
                        ' processed above.
                        If Not String.Equals(sFolder, strNewSubFolderName) Then
                            GetFolderObjectPermissionsForBrokenInheritance(strServerName, sFolder, blnIsTopRootFolders, declareDomain)
                        End If
                    Next
                ElseIf subFolderLevel <> 0 Or IncludeLeaf = True Then
                    If IncludeUpto = True Then
                        ProcessSVFoldersUptoNLevels(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeOnlyon = True Then
                        ProcessSVFoldersOnlyNLevels(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeAfter = True Then
                        ProcessSVFolderAfterNLevles(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeLeaf = True Then
                        ProcessSVFolderLeafNLevels(strMainFolderName, Subfolders)
                    End If
                    For Each sFolder In Subfolders
                        If Not String.IsNullOrEmpty(txtCancel.Text.Trim) Then
                            tBoolCancel = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(strNewSubFolderName, sFolder, "", False, False)
                        If Not String.Equals(sFolder, strNewSubFolderName) Then
                            GetFolderObjectPermissionsForBrokenInheritance(strServerName, sFolder, blnIsTopRootFolders, declareDomain)
                        End If
                    Next
                End If
            Else
                ' Without files, the same selection runs through
                ' TraverseDirectoryForVulnerabilities and the same level routines.
                If bIsSharedFolder And subFolderLevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryForVulnerabilities(bIsSharedFolder, strNewSubFolderName, Subfolders)
                    For Each sFolder In Subfolders
                        If txtCancel IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtCancel.Text.Trim) Then
                            tBoolCancel = True
                            Exit Sub
                        End If
                        ' Progress is shown first with the folder's name and then with its full
                        ' path.
                        ShowDetailedProgressTrack(strNewSubFolderName, System.IO.Path.GetFileName(sFolder), "", False, False)
                        ShowDetailedProgressTrack(strNewSubFolderName, sFolder, "", False, False)
                        If Not String.Equals(sFolder, strNewSubFolderName) Then
                            GetFolderObjectPermissionsForBrokenInheritance(strServerName, sFolder, blnIsTopRootFolders, declareDomain)
                        End If
                    Next
                ElseIf subFolderLevel <> 0 Or IncludeLeaf = True Then
                    If IncludeUpto = True Then
                        ProcessSVFoldersUptoNLevels(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeOnlyon = True Then
                        ProcessSVFoldersOnlyNLevels(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeAfter = True Then
                        ProcessSVFolderAfterNLevles(strMainFolderName, 0, Subfolders)
                    ElseIf IncludeLeaf = True Then
                        ProcessSVFolderLeafNLevels(strMainFolderName, Subfolders)
                    End If
                    For Each sFolder In Subfolders
                        If txtCancel IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtCancel.Text.Trim) Then
                            tBoolCancel = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(strNewSubFolderName, sFolder, "", False, False)
                        If Not String.Equals(sFolder, strNewSubFolderName) Then
                            GetFolderObjectPermissionsForBrokenInheritance(strServerName, sFolder, blnIsTopRootFolders, declareDomain)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' Access-denied errors are logged with a fixed message, others with the Err
            ' description. In both cases the remaining folders of this share are skipped.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForOrphaned")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForOrphaned")
            End If
        Finally
        End Try

    End Sub
End Class

'Namespace ends
#End Region
#End Region
