' Scans shared folders for permission findings and writes them to a report table.
' VulnerabilitiesSharesForDenyAccess walks the share list, copies each share's traversal options
' into shared fields, reloads mdictExceptionalPermissions and hands the share to
' GetVulnerabilitiesSubFolderForDenyAccess. That method resolves a domain controller, processes
' the root and then each selected subfolder through GetFolderObjectPermissionsForDenyAccess.
' GetVulnerabilitiesForDestructiveAccess reads one folder's access rules and stores a row for each
' Allow entry that grants Full Control, Delete or Modify, optionally expanded to group members.
' The methods pass much of their state through class fields rather than parameters:
' strShareUNCPath, mstrPermissionTable, mdictExceptionalPermissions, AssignedDomainController and
' mlstExpandedMembers are set by earlier steps and read by later ones, and a non-blank
' CancelTextBox sets mblnStopRequested, which halts the share loop.
#Region "Imports"
Imports NTFSSecurityManagementSuiteCommon
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Pelvera.NTFSAuditor.DynamicAccessControl


#End Region

Partial Public Class BuiltinReports



    ''' <summary>
    ''' Reports the Allow entries on one folder that grant Full Control, Delete or Modify. Each
    ''' finding goes to the mstrPermissionTable table. With members included, one row is written per group
    ''' member. If anything throws, the error is logged and the remaining rules of this folder are
    ''' skipped.
    ''' </summary>
    Private Sub GetVulnerabilitiesForDestructiveAccess(ByRef argCurrentServerName As String, ByRef argSourceFolderName As String, ByRef argShareFolderName As String,
                                        ByRef argMemberTableName As String, ByRef argAssignedDomainController As String, ByRef argAssignedDomainName As String)

        ' After TranslateAccountSid, the code below treats strUnResolvedSIDValue as the account
        ' text that is stored and matched against mdictExceptionalPermissions and the member
        ' cache. It treats strResolvedSIDValue as the account kind, compared with "User", "Group",
        ' "Alias" and "Well Known Sid".
        Dim strUnResolvedSIDValue As String = String.Empty
        ' isFolder is passed to GetFileFolderAccessRights for each Allow rule. Its value
        ' afterwards decides whether the stored permission text comes from strPermName or from the
        ' "#"-separated strExceptionalPermission.
        Dim isFolder As Boolean = False
        Dim FileSysRuleCollection As AuthorizationRuleCollection = Nothing
        Dim automatedReportJobsObj As Object
        Dim accountObjStatus As AccountObjectStatus = Nothing
        Dim strActiveObjects As String = String.Empty
        Dim strExcludepattern As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strDeletePath As String = String.Empty
        Dim strResolvedSIDValue As String = String.Empty
        Dim strPermName As String = String.Empty
        Dim strAppliesTo As String = String.Empty
        Dim Directory As DirectorySecurity = Nothing
        Dim SysRule As FileSystemAccessRule
        Dim strExceptionalPermission As String = String.Empty
        Dim strItemName As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strPermissionType As String = String.Empty                          'permission type
        Dim strRootFolder As String = String.Empty
        ' mObjectType is assigned only for the Group/Alias, User and Well Known Sid kinds; for any
        ' other kind it keeps the value from the previous rule.
        Dim mObjectType As mGlob.ObjectType
        Dim isMemberinforamtion As Boolean = False
        Dim objectCreatorDeleterChecked As Boolean
        Dim alertTypeRow As AutomatedAlerts.AlertType
        Dim automatedAlertsObj As Object = Nothing
        ' strGrouporUser is the account display text stored with each row: the kind, the kind plus
        ' a status for users, or the raw account text for an unknown account.
        Dim strGrouporUser As String = String.Empty
        Dim subFolders As New List(Of String)
        Dim sbPermissions As New StringBuilder
        Dim strResolvedAD As String = String.Empty
        Dim isViewMembers As Boolean = False
        Dim strMembers As String = String.Empty
        Dim strMemberType As String = String.Empty
        Dim subgroupmembers As String = String.Empty
        Dim automatedlog As Object = Nothing
        Dim automatedTaskObj As Object = Nothing
        Dim sb As StringBuilder
        Dim sbExceptionPermissions1 As New StringBuilder
        Dim permissionName As String
        Dim arrPermissionName() As String
        Dim ExceptionalPermission As String
        Dim isState As Boolean = False
        ' memrows and isState carry the result of the member-cache Select over to the replay loop
        ' that follows it.
        Dim memrows() As DataRow = Nothing
        Dim strSourceInfo As String
        ' mlstExpandedMembers holds the member list for the rule being processed. Clearing it here keeps members
        ' from a previous folder out of this one.
        mlstExpandedMembers.Clear()
        ' Plevel starts empty, goes through GetInitialPath with the folder path, and is then
        ' written into every row stored for this folder.
        Dim Plevel As String = ""

        Try
            ' Any non-blank text in CancelTextBox means the scan was cancelled. mblnStopRequested tells the share
            ' loop in VulnerabilitiesSharesForDenyAccess to stop.
            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                mblnStopRequested = True
                Exit Sub
            End If

            ' The server name taken from the folder's UNC path is kept in AssignedServerName,
            ' which both the member lookup and every stored row use.
            strServerName = GetServerNameFromUNCPath(argShareFolderName)
            AssignedServerName = strServerName
            mstrCurrentFolder = argShareFolderName

            ' Reading the folder's security descriptor can throw for a missing path or denied
            ' access; the Catch block then logs it and no row is written for this folder.
            Directory = System.IO.Directory.GetAccessControl(argShareFolderName)
            GetInitialPath(argShareFolderName, Plevel)
            ' Both explicit and inherited rules are returned, with identities as
            ' SecurityIdentifier, which is what makes the CType in the loop valid.
            FileSysRuleCollection = Directory.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ' strShareUNCPath is set per share by VulnerabilitiesSharesForDenyAccess, so the root
            ' folder name comes from the share being scanned, not from argShareFolderName.
            ' Path.GetFileName keeps only the text after the last separator, so a value of
            ' \\srv\data gives data.
            strRootFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strRootFolder = IO.Path.GetFileName(strRootFolder)

            For Each SysRule In FileSysRuleCollection

                ' The SID is translated for every rule, Deny rules included, before the Allow
                ' filter below discards the Deny ones.
                TranslateAccountSid(CType(SysRule.IdentityReference, SecurityIdentifier), strServerName, strUnResolvedSIDValue, strResolvedSIDValue, "")
                ' Only Allow rules are evaluated; a Deny rule produces no row and no member
                ' lookup.
                If SysRule.AccessControlType = AccessControlType.Allow Then

                    ' isFolder is reset before each call so that a True left by the previous rule
                    ' cannot select the "#"-split branch for this one.
                    isFolder = False
                    strPermName = GetFileFolderAccessRights(SysRule.FileSystemRights, isFolder, strExceptionalPermission)
                    ' GetApplyTo takes the inheritance and propagation flag values as Short, plus
                    ' the folder path, and its result becomes the stored applies-to text.
                    strAppliesTo = CStr(GetApplyTo(CShort(SysRule.InheritanceFlags),
                                                   CShort(SysRule.PropagationFlags),
                                                   argShareFolderName))

                    If SysRule.IsInherited Then
                        strIsInherited = YES
                    Else
                        strIsInherited = NO
                    End If

                    If SysRule.AccessControlType = AccessControlType.Allow Then
                        strPermissionType = ALLOW_ONLY
                    Else
                        strPermissionType = DENY_ONLY
                    End If
                    ' Alias and Group are both shown as Group and given the Group object type,
                    ' which is what later allows member expansion; an unrecognized kind is shown
                    ' exactly as returned.
                    If strResolvedSIDValue = "Alias" Or strResolvedSIDValue = "Group" Then
                        strGrouporUser = "Group"
                        mObjectType = mGlob.ObjectType.Group
                    ElseIf strResolvedSIDValue = "User" Then
                        strGrouporUser = "User"
                        mObjectType = mGlob.ObjectType.User
                    ElseIf strResolvedSIDValue = "Well Known Sid" Then
                        strGrouporUser = "Well Known Sid"
                        mObjectType = mGlob.ObjectType.WellKnownSid
                    Else
                        strGrouporUser = strResolvedSIDValue
                    End If

                    ' Only user accounts get an account status. When argAssignedDomainName is set,
                    ' a domain controller is looked up again for each user rule. A failed lookup
                    ' leaves AssignedDomainController empty, logs a warning, and the status step
                    ' is skipped.
                    If strResolvedSIDValue = "User" Then

                        If Not String.IsNullOrEmpty(argAssignedDomainName) Then
                            AssignedDomainController = GetDomainController(argAssignedDomainName, automatedReportJobsObj, alertTypeRow, objectCreatorDeleterChecked, automatedAlertsObj, isMemberinforamtion, automatedlog, automatedTaskObj)
                            If AssignedDomainController = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForDestructiveAccess")
                            End If
                        End If

                        ' A status needs both a domain controller and a resolved directory name;
                        ' when either is missing, strGrouporUser stays the bare kind "User".
                        If Not String.IsNullOrEmpty(AssignedDomainController) Then
                            ResolveADAccountName(strUnResolvedSIDValue, strResolvedAD)
                            If Not String.IsNullOrEmpty(strResolvedAD) Then

                                ' When mblnHasRights is set, the status query gets empty values instead
                                ' of mstrDomainUserName and mstrDomainPassword. Those two are reset to empty for each
                                ' share.
                                If mblnHasRights Then
                                    accountObjStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strResolvedAD, "", "", False, Nothing, Nothing)
                                Else
                                    accountObjStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strResolvedAD, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                End If

                                ' GetAccountStatus returns status text that is appended in
                                ' parentheses. An empty result is shown as Active, so a status S
                                ' gives "User (S)" and no status gives "User (Active)".
                                strGrouporUser = accountObjStatus.GetAccountStatus(False, 0)
                                If Not String.IsNullOrEmpty(strGrouporUser) Then
                                    strGrouporUser = strResolvedSIDValue & " " & "(" & strGrouporUser & ")"
                                Else
                                    strGrouporUser = strResolvedSIDValue & " " & "(" & "Active" & ")"
                                End If
                            End If
                        End If
                    End If
                    ' Members are expanded only when IncludeMember is on, the account was
                    ' resolved, and it is a Group or Alias. Users and well-known SIDs always get a
                    ' single row with empty member fields.
                    If (IncludeMember = True And strUnResolvedSIDValue <> UNKNOWN_ACCOUNT) And (strResolvedSIDValue = "Group" Or strResolvedSIDValue = "Alias") Then

                        ' These five string columns are created once, in this order, if they are
                        ' missing. The replay loop reads each row by index 2, 3 and 4, which
                        ' relies on Members, MemberType and SubGroupMembers sitting at those
                        ' positions.
                        If mdtMemberCache.Columns.Contains("ServerName") = False Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "ServerName"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If mdtMemberCache.Columns.Contains("UserName") = False Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "UserName"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If mdtMemberCache.Columns.Contains("Members") = False Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "Members"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If mdtMemberCache.Columns.Contains("MemberType") = False Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "MemberType"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
                        If mdtMemberCache.Columns.Contains("SubGroupMembers") = False Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "SubGroupMembers"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        ' The cache is searched by server and account. Single quotes in the
                        ' account are doubled because DataTable.Select parses a quoted filter
                        ' expression, so an account text a'b is written as 'a''b'. When the cache
                        ' has no rows at all, isState keeps its previous value.
                        If mdtMemberCache.Rows.Count > 0 Then
                            strSourceInfo = "ServerName ='" & strServerName & "' And  UserName = '" & Replace(strUnResolvedSIDValue, "'", "''") & "'"
                            ' Select returns every cached row whose ServerName and UserName both
                            ' match; zero rows counts as a cache miss.
                            memrows = mdtMemberCache.Select(strSourceInfo)
                            If memrows.Length > 0 Then
                                isState = True
                            Else
                                isState = False
                            End If
                        End If
                        ' A cache hit replays the stored member rows through
                        ' WriteGroupMembersToList instead of querying the server again for this
                        ' group.
                        If isState = True Then
                            Dim i As Integer
                            For i = (0) To memrows.Length - 1
                                WriteGroupMembersToList(memrows(i).Item(2), memrows(i).Item(3), memrows(i).Item(4))
                            Next
                        Else
                            ' A cache miss sets mstrMemberSid to the account and queries members
                            ' on AssignedServerName. The object type passed is always Group here,
                            ' because only Group or Alias accounts reach this branch.
                            mstrMemberSid = strUnResolvedSIDValue
                            ' mlstExpandedMembers is emptied before the lookup so members of an earlier group are
                            ' not reported under this account.
                            mlstExpandedMembers.Clear()
                            GetMemberInformation(mObjectType, strUnResolvedSIDValue, AssignedServerName)
                        End If
                    End If

                    If IncludeMember = False Then
                        sbExceptionPermissions1.Clear()
                        sbExceptionPermissions1.Append("Option not selected")
                    End If

                    ' An unknown account is displayed by its raw value rather than by a kind or a
                    ' status.
                    If String.Equals(strUnResolvedSIDValue, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) = True Then
                        strGrouporUser = strUnResolvedSIDValue
                    End If
                    ' The permission text is built one name per line, each followed by a space.
                    ' sb.ToString is the value that gets stored, while the trimmed copy below is
                    ' used only for the checks.
                    sb = New StringBuilder
                    If isFolder = False Then
                        If Not String.IsNullOrEmpty(sb.ToString) Then
                            sb.Append(strPermName).Append(" ").Append(vbNewLine)
                        Else
                            sb.Append(strPermName).Append(" ").Append(vbNewLine)
                        End If
                    Else

                        ' Empty parts from the "#" split are skipped, so "Delete#Modify#" yields
                        ' two lines.
                        arrPermissionName = Split(strExceptionalPermission, "#")
                        For Each permissionName In arrPermissionName
                            If Not String.IsNullOrEmpty(permissionName) Then
                                If Not String.IsNullOrEmpty(sb.ToString) Then
                                    sb.Append(permissionName).Append(" ").Append(vbNewLine)
                                Else
                                    sb.Append(permissionName).Append(" ").Append(vbNewLine)
                                End If
                            End If
                        Next
                    End If
                    ' Trim removes the trailing space and newline but not the inner ones, so
                    ' "Delete#Modify#" is checked as "Delete ", a newline, then "Modify".
                    ExceptionalPermission = sb.ToString
                    ExceptionalPermission = ExceptionalPermission.Trim()

                    ' A non-empty mdictExceptionalPermissions restricts reporting to accounts whose key matches, ignoring
                    ' case. An empty mdictExceptionalPermissions checks every account. Exit For stops at the first matching
                    ' key.
                    If mdictExceptionalPermissions.Count > 0 Then
                        For Each fsKey As String In mdictExceptionalPermissions.Keys
                            If String.Equals(fsKey, strUnResolvedSIDValue, StringComparison.InvariantCultureIgnoreCase) = True Then
                                ' Full Control matches only when it is the whole trimmed text,
                                ' ignoring case. Text that holds Full Control together with
                                ' another name is judged only by the Delete/Modify test. Contains
                                ' in that test is case-sensitive, so a lower-case "delete" does
                                ' not match.
                                If String.Equals(ExceptionalPermission, "Full Control", StringComparison.InvariantCultureIgnoreCase) = True Then
                                    ' With members included and some found, one row is written per
                                    ' member, carrying that member's name, type and subgroup text;
                                    ' otherwise a single row is written with the member fields
                                    ' empty.
                                    If IncludeMember = True Then
                                        If mlstExpandedMembers.Count > 0 Then
                                            For Each member As Object In mlstExpandedMembers
                                                ' mlstExpandedMembers holds Object items read late-bound. Each item
                                                ' must expose Members, Type and SubGroup, or the
                                                ' call fails at run time and ends this folder's
                                                ' scan.
                                                strMembers = member.Members
                                                strMemberType = member.Type
                                                subgroupmembers = member.SubGroup
                                                ' Each row carries the untrimmed permission text
                                                ' from sb, the inherited flag, the applies-to text,
                                                ' the account display text and Plevel. The final
                                                ' False and empty string are the same for every row
                                                ' this method writes.
                                                Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                            Next
                                        Else
                                            ' strMembers, strMemberType and subgroupmembers are
                                            ' empty here because they start empty and are reset
                                            ' after each rule.
                                            Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                        End If
                                    Else
                                        Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                    End If
                                ElseIf ExceptionalPermission.Contains("Delete") = True Or ExceptionalPermission.Contains("Modify") = True Then
                                    If IncludeMember = True Then
                                        If mlstExpandedMembers.Count > 0 Then
                                            For Each member As Object In mlstExpandedMembers
                                                strMembers = member.Members
                                                strMemberType = member.Type
                                                subgroupmembers = member.SubGroup
                                                Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                            Next
                                        Else
                                            Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                        End If
                                    Else
                                        Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                    End If
                                End If
                                ' Once the matching key has been handled, the key search stops,
                                ' whether or not a row was written.
                                Exit For
                            End If
                        Next
                    Else
                        ' With no filter keys, every Allow rule is tested with the same Full
                        ' Control and Delete/Modify checks as above.
                        If String.Equals(ExceptionalPermission, "Full Control", StringComparison.InvariantCultureIgnoreCase) = True Then
                            If IncludeMember = True Then
                                If mlstExpandedMembers.Count > 0 Then
                                    For Each member As Object In mlstExpandedMembers
                                        strMembers = member.Members
                                        strMemberType = member.Type
                                        subgroupmembers = member.SubGroup
                                        Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                    Next
                                Else
                                    Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                End If
                            Else
                                Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                            End If
                        ElseIf ExceptionalPermission.Contains("Delete") = True Or ExceptionalPermission.Contains("Modify") = True Then
                            If IncludeMember = True Then
                                If mlstExpandedMembers.Count > 0 Then
                                    For Each member As Object In mlstExpandedMembers
                                        strMembers = member.Members
                                        strMemberType = member.Type
                                        subgroupmembers = member.SubGroup
                                        Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                    Next
                                Else
                                    Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                                End If
                            Else
                                Call StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strRootFolder, argSourceFolderName, argShareFolderName, strUnResolvedSIDValue, sb.ToString, strIsInherited, strAppliesTo, strGrouporUser, strPermissionType, strItemName, sbPermissions.ToString, strMembers.ToString, strMemberType.ToString, subgroupmembers.ToString, Plevel, False, "")
                            End If
                        End If
                    End If
                    ' Per-rule state is cleared so that the next rule's rows do not carry this
                    ' rule's members.
                    mlstExpandedMembers.Clear()
                    strMembers = String.Empty
                    strMemberType = String.Empty
                    subgroupmembers = String.Empty

                End If
            Next

        Catch ex As Exception
            ' The VB Err object reflects the caught exception, so its number and description are
            ' what get logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForDestructiveAccess")
        Finally
            ' Clearing locals has no effect beyond this call. If an exception stopped a rule
            ' midway, shared fields such as mlstExpandedMembers keep what they held until the
            ' start of the next folder clears them.
            Directory = Nothing
            FileSysRuleCollection = Nothing
            strResolvedSIDValue = Nothing
            strUnResolvedSIDValue = Nothing
            strServerName = Nothing
            strExceptionalPermission = Nothing
            strPermName = Nothing
            strDeletePath = Nothing
            strMembers = Nothing
            strMemberType = Nothing
            subgroupmembers = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Processes each share in turn. The parameter arrays are parallel: element varCount of each
    ''' array describes the same share. strTableName2 becomes mstrPermissionTable, the table
    ''' GetVulnerabilitiesForDestructiveAccess writes to, and blnHideIdenticalPermissons is passed
    ''' on as argSecurity of GetVulnerabilitiesSubFolderForDenyAccess.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForDenyAccess(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(),
                                                      ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String,
                                                      ByVal strTableName2 As String,
                                                      ByVal blnHideIdenticalPermissons As Boolean,
                                                      ByVal varShareDomainList As Object(), ByVal varEnumIncludeUptoList As Object(),
                                                      ByVal varEnumIncludeOnlyonList As Object(), ByVal varEnumIncludeAfterList As Object(),
                                                      ByVal varEnumIncludeLeafList As Object())

        Dim currentServerName As String = String.Empty
        Dim varCount As Integer


        Try

            Cursor.Current = Cursors.Arrow
            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2
            DatabaseName = "NTFSSASV.ark"

            For varCount = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' mblnStopRequested is not reset here. Once a cancel is seen, no further share is scanned.
                If mblnStopRequested = False Then
                    ' Each share's options are copied into shared fields that the subfolder method
                    ' and traversal helpers read instead of parameters; after the loop they keep
                    ' the values of the last share processed.
                    currentServerName = GetServerNameFromUNCPath(varShareFoldersList(varCount))
                    strShareUNCPath = CStr(varShareFoldersList(varCount))
                    IncludeUpto = varEnumIncludeUptoList(varCount)
                    IncludeAfter = varEnumIncludeAfterList(varCount)
                    IncludeLeaf = varEnumIncludeLeafList(varCount)
                    IncludeOnlyon = varEnumIncludeOnlyonList(varCount)
                    Subfolderlevel = varSubFolderlevelList(varCount)
                    ' The filter keys are reloaded for every share with the same ReportId, so each
                    ' share starts with a freshly returned dictionary.
                    mdictExceptionalPermissions = GetExceptionalPermissions4DenyAccess(ReportId)
                    ' The share values are passed by position: varEnumShareFolderslevel becomes
                    ' argEnumShareFolders, and varSubFolderlevelList becomes argSubFolderlevel.
                    GetVulnerabilitiesSubFolderForDenyAccess(currentServerName,
                                                varShareFoldersList(varCount),
                                                varEnumShareFolderslevel(varCount),
                                                varSubFolderlevelList(varCount),
                                                blnHideIdenticalPermissons,
                                                varShareDomainList(varCount))
                Else
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' An exception that escapes a share ends the loop, so later shares are not scanned;
            ' ex.Message is what gets logged.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForDenyAccess")
        End Try
    End Sub
    ''' <summary>
    ''' Processes one share. It resolves a domain controller if the domain changed, reports the root
    ''' folder, then builds a list of folders under it and reports each entry. The list comes from
    ''' one of two full traversals or from a level-based helper, chosen by IncludeFile,
    ''' argEnumShareFolders, argSubFolderlevel and the Include flags.
    ''' </summary>
    Private Sub GetVulnerabilitiesSubFolderForDenyAccess(ByVal argCurrentServerName As String, ByVal argShareFolderName As String,
                                                         ByVal argEnumShareFolders As Boolean, ByVal argSubFolderlevel As Long,
                                                         ByVal argSecurity As Boolean, ByVal argShareDomainName As String)
        Dim isMemberInformation As Object = Nothing
        Dim isSharePath As Boolean = False
        Dim objectStatus As Boolean
        Dim automatedReportJobsObj As Object
        Dim alertTypeRow As AutomatedAlerts.AlertType
        Dim automatedAlertsObj As Object = Nothing
        Dim isDomainMatched As Boolean = False
        Dim subfolderColl As New List(Of String)
        Dim automateLogs As Object = Nothing

        Try
            ' mstrRootFolder holds the share path for the whole call; progress display and the
            ' skip-root checks below compare against it.
            mstrRootFolder = argShareFolderName
            ' AssignedDomainName still holds the previous share's domain at this point, so this
            ' comparison tells whether the cached domain controller can be reused. With shares in
            ' domains A, A and B, a lookup runs only for the first and the third.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(argShareDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    isDomainMatched = True
                End If
            End If

            ' mstrDomainUserName and mstrDomainPassword are emptied here, so they are empty when
            ' each share's scan starts.
            AssignedDomainName = argShareDomainName
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            If Not String.IsNullOrEmpty(argShareDomainName) Then
                If Not isDomainMatched Then
                    ' An empty domain name skips the lookup and leaves AssignedDomainController as
                    ' it was.
                    AssignedDomainController = GetDomainController(argShareDomainName, automatedReportJobsObj, alertTypeRow, objectStatus, automatedAlertsObj, isSharePath, automateLogs, isMemberInformation)
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForDenyAccess")
                    End If
                End If
            End If

            ' The root is processed here. The loops below skip any entry equal to mstrRootFolder
            ' (case-sensitive) so the root is not reported twice.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            GetFolderObjectPermissionsForDenyAccess(argCurrentServerName, mstrRootFolder, argSecurity, argShareDomainName)

            ' IncludeFile only changes which full traversal builds the list; the level-based
            ' helpers are called the same way in both branches.
            If IncludeFile = True Then
                ' A full traversal runs when enumeration is on, no level is set and leaf mode is
                ' off. If enumeration is off with level 0 and leaf mode off, neither branch runs
                ' and only the root is reported.
                If argEnumShareFolders = True And argSubFolderlevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryWithFileForVulnerabilities(argEnumShareFolders, mstrRootFolder, subfolderColl)
                    For Each folderName As String In subfolderColl
                        ' A cancel exits before the next folder is read, leaving mblnStopRequested set for the
                        ' share loop.
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, folderName, "", False, False)
                        If Not String.Equals(folderName, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDenyAccess(argCurrentServerName, folderName, argSecurity, argShareDomainName)
                        End If
                    Next
                ElseIf argSubFolderlevel <> 0 Or IncludeLeaf = True Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(argShareFolderName, subfolderColl)
                    End If

                    For Each folderName As String In subfolderColl
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, folderName, "", False, False)
                        If Not String.Equals(folderName, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDenyAccess(argCurrentServerName, folderName, argSecurity, argShareDomainName)
                        End If
                    Next
                End If
            Else
                If argEnumShareFolders = True And argSubFolderlevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryForVulnerabilities(argEnumShareFolders, mstrRootFolder, subfolderColl)
                    For Each folderName As String In subfolderColl
                        ShowDetailedProgressTrack(mstrRootFolder, folderName, "", False, False)
                        ' In this loop progress is shown before the cancel check, and
                        ' CancelTextBox is tested for Nothing first; the other loops check cancel
                        ' before showing progress and read CancelTextBox.Text directly.
                        If CancelTextBox IsNot Nothing Then
                            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                                mblnStopRequested = True
                                Exit Sub
                            End If
                        End If
                        If Not String.Equals(folderName, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDenyAccess(argCurrentServerName, folderName, argSecurity, argShareDomainName)
                        End If
                    Next
                ElseIf argSubFolderlevel <> 0 Or IncludeLeaf = True Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(argShareFolderName, 0, subfolderColl)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(argShareFolderName, subfolderColl)
                    End If

                    For Each folderName As String In subfolderColl
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, folderName, "", False, False)
                        If Not String.Equals(folderName, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDenyAccess(argCurrentServerName, folderName, argSecurity, argShareDomainName)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Access denied is logged with fixed text instead of the exception description. Either
            ' way, the remaining folders of this share are skipped, and since mblnStopRequested is
            ' not set, the share loop goes on to the next share.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForDenyAccess")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForDenyAccess")
            End If
        Finally

        End Try
    End Sub

End Class
