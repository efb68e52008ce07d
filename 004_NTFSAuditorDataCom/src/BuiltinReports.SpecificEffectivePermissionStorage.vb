' Builds per-account effective-permission rows for a folder or share and hands them to the report
' writers. For each account SID it reads four '#'-separated permission strings from a dictionary:
' allow, deny and the two NI variants. It combines them in two ComputeEffectivePermissions passes
' and resolves the SID to a name and type. For users it adds Read Permissions and Change
' Permissions when the account is an administrator or matches the given authorized account. User
' accounts also get a directory status through a domain controller, whose name and credentials are
' cached in serverDCInfo under a lock so later accounts skip the lookup.
' GetUsersSpecificEffectivePermissionFromDictionary_File drives the file path: it merges group and
' well-known-SID permissions into each user, calls StoreSpecificEffectivePermissionForUser_File,
' and then writes the group rows through StoreSpecificEffectivePermission_File.
Imports System.Text
Imports System.Security.Principal
Imports Pelvera.NTFSSecurityManagementSuite.Common

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Credentials used by StoreSpecificEffectivePermissionForUser_File for the account-status
    ''' lookup. They are read from a cached serverDCInfo entry or copied into a new one, so they
    ''' carry over from one call to the next.
    ''' </summary>
    Dim strUserName As String
    Dim strPassword As String
    ''' <summary>
    ''' Cleared at the start of each account in StoreSpecificEffectivePermission; nothing in this
    ''' file adds to it, so it must already exist when that method runs.
    ''' </summary>
    Dim strAllDomainControllerName As List(Of Object)
    ''' <summary>
    ''' Passed as the report name in the first argument of every row written in this file.
    ''' </summary>
    Dim strReportName As String




    ''' <summary>
    ''' Cache of domain controller name, credentials and rights flag. The first two methods key it
    ''' by upper-cased domain name, the file method by upper-cased server name, and all lookups
    ''' compare keys ignoring case. It is also the lock object, and the first two methods lock it
    ''' without a null check, so it must be created before they run.
    ''' </summary>
    Private serverDCInfo As Dictionary(Of String, DomainDCInfo)
    ''' <summary>
    ''' Receives group and alias rows instead of the writer when IncludeMember is set; only
    ''' StoreSpecificEffectivePermission adds to it.
    ''' </summary>
    Private lstMemberInfo As List(Of GroupMemeberInfo)

    ''' <summary>
    ''' Writes one report row for the account SID strUser, and only when dctUsers contains it;
    ''' otherwise it does nothing. Permissions travel as '#'-separated names throughout. The final
    ''' cell is either "Full control" or one permission per line. Any exception, such as an invalid
    ''' SID string, is logged by the Catch and no row is written.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUser(ByVal dctAuthorizedAccounts As Dictionary(Of String, String), ByVal assignedDomain As String, ByVal assignedServer As String, ByRef strUser As String, ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strInheritancePermission As String, ByRef dctUsers As Dictionary(Of String, String), ByRef strUsers As String)
        Dim strIsInherited, strIsFullControl, blnIsAllow As Boolean
        Dim strDomainUsername, strDomainName As String
        Dim blnIsHasRights As Boolean
        Dim objAccountStatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus
        Dim strStatusDesc As String
        Dim strAllowPermission As String = String.Empty
        Dim strInheritedStatus, strEffectivePerm, strCombineAce As String
        Dim sbFinalPermission As StringBuilder
        Dim strDomainControllerName As String
        Dim strDenyPermission As String = String.Empty
        strEffectivePerm = String.Empty
        sbFinalPermission = New StringBuilder
        strInheritedStatus = String.Empty
        Dim strStatus As String = String.Empty
        strCombineAce = String.Empty
        strDomainName = String.Empty
        strIsInherited = False
        strIsFullControl = False
        Dim strDomainPassword, strPreStatus, strPostStatus, strUserStatus As String
        Dim obj As Object = Nothing
        strPreStatus = String.Empty
        strPostStatus = String.Empty
        strUserStatus = String.Empty
        objAccountStatus = Nothing
        strStatusDesc = String.Empty
        strDomainControllerName = String.Empty
        strDomainUsername = String.Empty
        strDomainPassword = String.Empty
        blnIsAllow = False
        Try
            strAllowPermission = String.Empty
            strDenyPermission = String.Empty
            strEffectivePerm = String.Empty

            ' The four entries for an account are found by suffixing its SID. TryGetValue sets the
            ' variable to Nothing when a key is absent, so the String.Empty set above does not
            ' survive a missing entry.
            If dctUsers.ContainsKey(strUser) Then
                dctAuthorizedAccounts.TryGetValue(strUser & ALLOW, strAllowPermission)
                dctAuthorizedAccounts.TryGetValue(strUser & DENY, strDenyPermission)
                dctAuthorizedAccounts.TryGetValue(strUser & "$AllowNI", strInheritedStatus)
                dctAuthorizedAccounts.TryGetValue(strUser & "$DenyNI", strStatus)
                strAllowPermission = RemoveDuplicatePermissions(strAllowPermission)
                strDenyPermission = RemoveDuplicatePermissions(strDenyPermission)
                strInheritedStatus = RemoveDuplicatePermissions(strInheritedStatus)
                strStatus = RemoveDuplicatePermissions(strStatus)
                ' Two passes: allow is resolved against deny first, that result is appended to the
                ' AllowNI names, and the union is then resolved against DenyNI. DenyNI is
                ' therefore applied last and can remove names that came from either allow source.
                Call ComputeEffectivePermissions(strAllowPermission, strDenyPermission, strEffectivePerm)
                strInheritedStatus = strInheritedStatus & strEffectivePerm

                Call ComputeEffectivePermissions(strInheritedStatus, strStatus, strCombineAce)
                strCombineAce = RemoveDuplicatePermissions(strCombineAce)
                ' strCombineAce becomes the working result; strEffectivePerm is emptied so nothing
                ' from the first pass is kept separately.
                strEffectivePerm = ""
                strEffectivePerm = strEffectivePerm & strCombineAce
                strEffectivePerm = RemoveDuplicatePermissions(strEffectivePerm)
                ' The SecurityIdentifier constructor throws ArgumentException when strUser is not
                ' in SID string form, which lands in the Catch below with no row written.
                Dim sid As New SecurityIdentifier(strUser)

                Dim strauthAccs As New StringBuilder
                Dim strSIDName As String = String.Empty
                Dim strSIDType As String = String.Empty
                Dim strSIDDomain As String = String.Empty

                ' The SID is resolved against the AssignedServerName member, not the
                ' assignedServer parameter. The name, type and domain it returns drive every
                ' branch below.
                TranslateAccountSid(sid, AssignedServerName, strSIDName, strSIDType, strSIDDomain)

                ' Only User accounts get the domain controller, administrator and status handling.
                ' Groups and other types go straight to the row with an empty status.
                If (strSIDType = "User") Then

                    ' The SID's own domain is used unless it is empty or contains EVERYONE,
                    ' BUILTIN, NT AUTHORITY or the server name; those mark local or built-in
                    ' accounts, which fall back to assignedDomain. Example: SID domain "BUILTIN"
                    ' with assignedDomain "CORP" gives "CORP", while SID domain "SALES" gives
                    ' "SALES".
                    If (Not String.IsNullOrEmpty(strSIDDomain) And strSIDDomain.Contains("EVERYONE") = False And strSIDDomain.Contains("BUILTIN") = False And strSIDDomain.Contains("NT AUTHORITY") = False And strSIDDomain.Contains(assignedServer) = False) Then
                        strDomainName = strSIDDomain.Trim
                    Else
                        strDomainName = assignedDomain
                    End If
                    Dim objDomainController As DomainDCInfo = Nothing

                    ' Keys are compared ignoring case, so entries stored upper-cased below are
                    ' found whatever case strDomainName has.
                    SyncLock serverDCInfo
                        If serverDCInfo.Count > 0 Then
                            For Each item As KeyValuePair(Of String, DomainDCInfo) In serverDCInfo
                                If String.Equals(item.Key, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                                    objDomainController = item.Value
                                    ' The found entry records the current server before the loop
                                    ' is left.
                                    objDomainController.ServerName = assignedServer
                                    Exit For
                                End If
                            Next
                        End If
                    End SyncLock

                    ' On a cache hit the stored controller name, credentials and rights flag are
                    ' used. On a miss they are fetched and cached.
                    If Not IsNothing(objDomainController) Then
                        strDomainControllerName = objDomainController.DCName
                        strDomainUsername = objDomainController.UserName
                        strDomainPassword = objDomainController.Password
                        blnIsHasRights = objDomainController.IsHasRights
                    Else
                        ' The lookup runs inside the lock, so only one runs at a time. Two callers
                        ' can still both miss and look up the same domain in turn, and the
                        ' ContainsKey check on the upper-cased name keeps the second from adding a
                        ' duplicate key, which Dictionary.Add would reject with an exception.
                        SyncLock serverDCInfo
                            GetDomainControllerInfo(strDomainName, obj, strDomainControllerName, strDomainUsername, strDomainPassword, blnIsHasRights)
                            ' An empty controller name is logged and not cached, so the next user
                            ' in this domain tries again. The row is still written, but the status
                            ' check below is skipped and objDomainController stays Nothing for the
                            ' administrator check.
                            If (strDomainControllerName = String.Empty) Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                            Else
                                If Not serverDCInfo.ContainsKey(strDomainName.ToUpper) Then
                                    Dim objDomainDCInfo As New DomainDCInfo
                                    objDomainDCInfo.DomainName = strDomainName
                                    objDomainDCInfo.DCName = strDomainControllerName
                                    objDomainDCInfo.UserName = strDomainUsername
                                    objDomainDCInfo.Password = strDomainPassword
                                    objDomainDCInfo.IsHasRights = blnIsHasRights
                                    objDomainDCInfo.ServerName = assignedServer
                                    objDomainController = objDomainDCInfo
                                    serverDCInfo.Add(strDomainName.ToUpper(), objDomainController)

                                End If
                            End If
                        End SyncLock
                    End If

                    ' Administrators and the account matching strUsers each get the same two names
                    ' appended. When both hold, the repeats are removed by
                    ' RemoveDuplicatePermissions before output.
                    If IsMemberOfAdminstrator(strSIDName, objDomainController) Then

                        strEffectivePerm = strEffectivePerm & "Read Permissions#Change Permissions#"
                    End If
                    If String.Equals(strSIDName, strUsers, StringComparison.InvariantCultureIgnoreCase) Then

                        strEffectivePerm = strEffectivePerm & "Read Permissions#Change Permissions#"
                    End If
                End If
                ' A status needs both a domain and a controller name; without them strStatusDesc
                ' stays empty for this user.
                If (strSIDType = "User") Then
                    If (Not String.IsNullOrEmpty(strDomainName) AndAlso Not String.IsNullOrEmpty(strDomainControllerName)) Then

                        GetUserADsPath(strSIDName, strUserStatus, strSIDDomain, strDomainControllerName, strDomainUsername, strDomainPassword, blnIsHasRights)

                        ' No status text is built unless GetUserADsPath returned a path.
                        If Not String.IsNullOrEmpty(strUserStatus) Then
                            ' This tests the local blnIsHasRights from the domain controller
                            ' lookup. When it is set, the status object gets no credentials.
                            If blnIsHasRights Then
                                objAccountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strUserStatus, "", "", False)
                            Else
                                objAccountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strUserStatus, strDomainUsername, strDomainPassword, False)
                            End If
                            ' The returned text is wrapped with the account type, so a status S
                            ' becomes "User (S)" and an empty result becomes "User (Active)".
                            strStatusDesc = objAccountStatus.GetAccountStatus(False, 0)
                            If Not String.IsNullOrEmpty(strStatusDesc) Then
                                strStatusDesc = strSIDType & " " & "(" & strStatusDesc & ")"
                            Else
                                strStatusDesc = strSIDType & " " & "(Active)"
                            End If
                        End If
                    End If
                End If
                ' Example: "Read#Write#" splits into Read, Write and a trailing empty item. The
                ' empty item is skipped, giving "Read " and "Write " each followed by a newline.
                ' Both branches append the same text. When IsFullControl holds, the list stays
                ' empty and "Full control" is written instead.
                strEffectivePerm = RemoveDuplicatePermissions(strEffectivePerm)
                Dim strValu() As String = Split(strEffectivePerm, "#")
                If Not IsFullControl(strValu) Then
                    For aa = 0 To strValu.Length - 1
                        If Not String.IsNullOrEmpty(strValu(aa)) Then
                            If Not String.IsNullOrEmpty(strauthAccs.ToString) Then
                                strauthAccs.Append(strValu(aa)).Append(" ").Append(vbNewLine)
                            Else
                                strauthAccs.Append(strValu(aa)).Append(" ").Append(vbNewLine)
                            End If
                        End If
                    Next
                End If
                ' For an unresolved account the status column shows the account name itself,
                ' replacing any status found above.
                If String.Equals(strSIDName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                    strStatusDesc = strSIDName
                End If

                'Add PermissionEntry
                If (IsArrayEmpty(strValu)) Then
                End If
                ' strInheritancePermission fills the access-type column, and the status
                ' description goes in the last argument.
                If IsFullControl(strValu) Then
                    WriteEffectivePermissionsAccess(strReportName, AssignedServerName, strShareName, strFolderName, strFolderPath, strSIDName, "Full control", "", "", strInheritancePermission, "", "", "", False, "", strStatusDesc)
                Else
                    WriteEffectivePermissionsAccess(strReportName, AssignedServerName, strShareName, strFolderName, strFolderPath, strSIDName, strauthAccs.ToString, "", "", strInheritancePermission, "", "", "", False, "", strStatusDesc)
                End If

            End If

        Catch ex As Exception
            ' Err.Number and Err.Description reflect the caught exception, so the log carries its
            ' message.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForUser")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a row for each key in dctAcc that also appears in dictinctType. It uses the same
    ''' two-pass combination as StoreSpecificEffectivePermissionForUser and labels each row
    ''' "Explicitly assigned group". One Try wraps the whole loop, so an exception on any account,
    ''' such as a key that is not a SID string, stops every account after it. No account status is
    ''' looked up here, and the SID type is passed where the user method passes the status.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermission(ByVal dctAuthorizedAccounts As Dictionary(Of String, String), ByVal assignedServer As String, ByVal assignedDomain As String, ByRef dctAcc As Dictionary(Of String, String), ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef dictinctType As Dictionary(Of String, String), ByRef AssignedAuthorizedAccount As String)
        Dim strAuthorizedAccounts() As String
        Dim strAllowPermission As String = String.Empty
        Dim strInheritedPermission, strEffectivePerm, strCombineAce As String
        Dim strDenyPermission As String = String.Empty
        strEffectivePerm = String.Empty
        strInheritedPermission = String.Empty
        Dim strUserStatus As String = String.Empty
        strCombineAce = String.Empty
        Dim kvp As String
        Dim blnFound As Boolean
        Dim drRows() As DataRow
        Dim strSIDDomain, strTempServerInstance, strTemp As String
        Dim strauthAccs As StringBuilder
        Dim strAccount, strSIDType, strSIDName As String
        Dim sid As SecurityIdentifier
        Dim strDomainName As String
        Dim objDomainController As DomainDCInfo
        Dim strDomainUsername As String
        Dim blnIsHasRight As Boolean
        Dim strDomainControllerName, strDomainPassword As String
        Dim objt As Object
        Try
            For Each kvp In dctAcc.Keys
                strAllowPermission = String.Empty
                strDenyPermission = String.Empty
                strEffectivePerm = String.Empty
                ' Accounts absent from dictinctType are skipped before any lookup.
                If Not dictinctType.ContainsKey(kvp) Then
                    Continue For
                End If

                ' Same four suffixed entries as the user method; TryGetValue resets each variable
                ' to Nothing on a missing key, so values from the previous account do not leak in.
                dctAuthorizedAccounts.TryGetValue(kvp & ALLOW, strAllowPermission)
                dctAuthorizedAccounts.TryGetValue(kvp & DENY, strDenyPermission)
                dctAuthorizedAccounts.TryGetValue(kvp & "$AllowNI", strInheritedPermission)
                dctAuthorizedAccounts.TryGetValue(kvp & "$DenyNI", strUserStatus)
                strAllowPermission = RemoveDuplicatePermissions(strAllowPermission)
                strDenyPermission = RemoveDuplicatePermissions(strDenyPermission)
                strInheritedPermission = RemoveDuplicatePermissions(strInheritedPermission)
                strUserStatus = RemoveDuplicatePermissions(strUserStatus)
                ' Allow against deny first, then the AllowNI union against DenyNI, so DenyNI is
                ' applied last.
                Call ComputeEffectivePermissions(strAllowPermission, strDenyPermission, strEffectivePerm)
                strInheritedPermission = strInheritedPermission & strEffectivePerm

                Call ComputeEffectivePermissions(strInheritedPermission, strUserStatus, strCombineAce)
                strCombineAce = RemoveDuplicatePermissions(strCombineAce)
                strEffectivePerm = ""
                strEffectivePerm = strEffectivePerm & strCombineAce
                strEffectivePerm = RemoveDuplicatePermissions(strEffectivePerm)

                ' Throws for a key not in SID form, which ends the loop through the Catch.
                sid = New SecurityIdentifier(kvp)
                strauthAccs = New StringBuilder
                strSIDName = String.Empty
                strSIDType = String.Empty
                strSIDDomain = String.Empty

                ' Unlike the user method, resolution uses the assignedServer parameter.
                TranslateAccountSid(sid, assignedServer, strSIDName, strSIDType, strSIDDomain)
                ' The shared list is emptied for each account, so it never carries entries from
                ' one account to the next.
                strAllDomainControllerName.Clear()
                strTempServerInstance = String.Empty
                strTemp = String.Empty
                strAccount = String.Empty
                blnFound = False
                drRows = Nothing

                ' For users the domain and controller are resolved exactly as in
                ' StoreSpecificEffectivePermissionForUser; here the result only feeds the
                ' administrator check.
                If (strSIDType = "User") Then
                    'construct vaild user permission LIst
                    strDomainName = ""
                    If (Not String.IsNullOrEmpty(strSIDDomain) And strSIDDomain.Contains("EVERYONE") = False And strSIDDomain.Contains("BUILTIN") = False And strSIDDomain.Contains("NT AUTHORITY") = False And strSIDDomain.Contains(assignedServer) = False) Then
                        strDomainName = strSIDDomain.Trim
                    Else
                        strDomainName = assignedDomain
                    End If
                    objDomainController = Nothing
                    'check domainController is already visited for assigndServer
                    SyncLock serverDCInfo
                        If serverDCInfo.Count > 0 Then
                            For Each item As KeyValuePair(Of String, DomainDCInfo) In serverDCInfo
                                If String.Equals(item.Key, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                                    objDomainController = item.Value
                                    objDomainController.ServerName = assignedServer
                                    Exit For
                                End If
                            Next
                        End If
                    End SyncLock
                    'store DC name and username and password for assigned Domain Name
                    If IsNothing(objDomainController) Then
                        ' Reset so a failed lookup does not reuse the previous account's
                        ' controller or credentials.
                        strDomainControllerName = String.Empty
                        strDomainUsername = String.Empty
                        strDomainPassword = String.Empty
                        objt = Nothing
                        SyncLock serverDCInfo
                            GetDomainControllerInfo(strDomainName, objt, strDomainControllerName, strDomainUsername, strDomainPassword, blnIsHasRight)
                            If (strDomainControllerName = String.Empty) Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                            Else
                                If Not serverDCInfo.ContainsKey(strDomainName.ToUpper) Then
                                    Dim objDomainDCInfo As New DomainDCInfo
                                    objDomainDCInfo.DomainName = strDomainName
                                    objDomainDCInfo.DCName = strDomainControllerName
                                    objDomainDCInfo.UserName = strDomainUsername
                                    objDomainDCInfo.Password = strDomainPassword
                                    objDomainDCInfo.IsHasRights = blnIsHasRight
                                    objDomainDCInfo.ServerName = assignedServer
                                    objDomainController = objDomainDCInfo
                                    serverDCInfo.Add(strDomainName.ToUpper(), objDomainController)

                                End If
                            End If
                        End SyncLock
                    End If

                    ' objDomainController can still be Nothing here when no controller was found.
                    If IsMemberOfAdminstrator(strSIDName, objDomainController) Then
                        strEffectivePerm = strEffectivePerm & "Read Permissions#Change Permissions#"
                    End If
                    ' The named authorized account also gets Read Permissions and Change
                    ' Permissions; repeats are removed just below.
                    If String.Equals(strSIDName, AssignedAuthorizedAccount, StringComparison.InvariantCultureIgnoreCase) Then
                        strEffectivePerm = strEffectivePerm & "Read Permissions#Change Permissions#"
                    End If
                End If

                strEffectivePerm = RemoveDuplicatePermissions(strEffectivePerm)
                ' Split on '#', then formatted one name per line as in the user method, or left
                ' empty for full control.
                strAuthorizedAccounts = Split(strEffectivePerm, "#")
                If Not IsFullControl(strAuthorizedAccounts) Then
                    For aa = 0 To strAuthorizedAccounts.Length - 1
                        If Not String.IsNullOrEmpty(strAuthorizedAccounts(aa)) Then
                            If Not String.IsNullOrEmpty(strauthAccs.ToString) Then
                                strauthAccs.Append(strAuthorizedAccounts(aa)).Append(" ").Append(vbNewLine)
                            Else
                                strauthAccs.Append(strAuthorizedAccounts(aa)).Append(" ").Append(vbNewLine)
                            End If
                        End If
                    Next
                End If

                If (IsArrayEmpty(strAuthorizedAccounts)) Then
                End If

                If (IsFullControl(strAuthorizedAccounts)) Then
                    ' With IncludeMember set, groups and aliases go to lstMemberInfo instead of
                    ' the writer. Users, other types, and every type when IncludeMember is off are
                    ' written at once.
                    If (IncludeMember And (strSIDType = "Group" Or strSIDType = "Alias")) Then
                        Dim objPermissionEntry As New GroupMemeberInfo With { _
                                           .ServerName = assignedServer, _
                                           .strShareName = strShareName, _
                                           .strFolderName = strFolderName, _
                                           .strFolderPath = strFolderPath, _
                                           .strSidValue = strSIDName, _
                                           .strAccessType = "Explicitly assigned group", _
                                           .strAccountType = strSIDType, _
                                           .strPermission = "Full control" _
                                       }
                        lstMemberInfo.Add(objPermissionEntry)
                    Else
                        ' The SID type goes in the last argument, where the user method passes the
                        ' status.
                        WriteEffectivePermissionsAccess(strReportName, assignedServer, strShareName, strFolderName, strFolderPath, strSIDName, "Full control", "", "", "Explicitly assigned group", "", "", "", False, "", strSIDType)
                    End If
                Else
                    ' Same routing as the full-control branch, with the formatted permission list
                    ' as the permission text.
                    If IncludeMember And (strSIDType = "Group" Or strSIDType = "Alias") Then ' This is only for FileShare
                        Dim objPermissionEntry As New GroupMemeberInfo With { _
                                         .ServerName = assignedServer, _
                                         .strShareName = strShareName, _
                                         .strFolderName = strFolderName, _
                                         .strFolderPath = strFolderPath, _
                                         .strSidValue = strSIDName, _
                                         .strAccessType = "Explicitly assigned group", _
                                         .strAccountType = strSIDType, _
                                         .strPermission = strauthAccs.ToString _
                                         }
                        lstMemberInfo.Add(objPermissionEntry)
                    Else
                        WriteEffectivePermissionsAccess(strReportName, assignedServer, strShareName, strFolderName, strFolderPath, strSIDName, strauthAccs.ToString, "", "", "Explicitly assigned group", "", "", "", False, "", strSIDType)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for file-level effective permissions. For each account key in dctAcc it merges
    ''' permissions from the groups the account belongs to and from the Authenticated Users and
    ''' Everyone SIDs into dctAccNI. It then builds an inheritance description and writes the user's
    ''' row. Afterwards the group entries of dctInh and dctDataRule are written, even when dctAcc is
    ''' empty.
    ''' </summary>
    Private Sub GetUsersSpecificEffectivePermissionFromDictionary_File(ByRef dctAcc As Dictionary(Of String, String), ByRef dctAccNI As Dictionary(Of String, String), ByRef dctInh As Dictionary(Of String, String), ByRef dctInhNI As Dictionary(Of String, String), ByRef dctDataRule As Dictionary(Of String, String), ByRef dctNTDrive As Dictionary(Of String, String), ByRef strShareName As String, ByRef strFolderName As String, ByVal strFolderPath As String, ByVal Server As String, ByRef dctRec As Dictionary(Of String, String), ByVal AssignedAuthorizedAccount As String)
        Dim strInhe, strInhNI As String
        Dim strAllow As String = String.Empty
        Dim strDeny As String = String.Empty
        strInhNI = String.Empty
        strInhe = String.Empty
        Dim lstGroupNames As List(Of String)
        Dim strInherited As StringBuilder
        Dim strGroupName As String = String.Empty
        lstGroupNames = New List(Of String)
        strInherited = New StringBuilder
        Dim strVal, stKey, strGroupSid, strWellKnownSid, strSid, strName As String

        Try
            If dctAcc.Count > 0 Then
                For Each stKey In dctAcc.Keys
                    If dctInh.Count > 0 Then
                        For Each strGroupSid In dctInh.Keys
                            strGroupName = String.Empty
                            ' Membership is tested only for accounts listed in dctRec. Each
                            ' matching group's name is collected and its dctInhNI entries are
                            ' merged into the user's dctAccNI entries.
                            If dctRec.ContainsKey(stKey) AndAlso IsUserMemberOfGroup(stKey, strGroupSid, Nothing, strGroupName) Then
                                lstGroupNames.Add(strGroupName)
                                MergeGroupPermissionToUser(strGroupSid, stKey, dctInhNI, dctAccNI)
                            End If
                        Next
                        For Each strWellKnownSid In dctDataRule.Keys
                            ' S-1-5-11, Authenticated Users, applies to every account except
                            ' guests. S-1-1-0, Everyone, applies to all accounts but adds no name
                            ' to the inheritance text. Both merge from dctNTDrive.
                            If Not IsGuestAccount(stKey) AndAlso strWellKnownSid = "S-1-5-11" Then
                                lstGroupNames.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strWellKnownSid, stKey, dctNTDrive, dctAccNI)
                            End If
                            If strWellKnownSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strWellKnownSid, stKey, dctNTDrive, dctAccNI)
                            End If
                        Next
                    Else
                        ' With no groups in dctInh, only the well-known SIDs are considered, under
                        ' the same rules.
                        For Each strSid In dctDataRule.Keys
                            If Not IsGuestAccount(stKey) AndAlso strSid = "S-1-5-11" Then
                                lstGroupNames.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strSid, stKey, dctNTDrive, dctAccNI)
                            End If
                            If strSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strSid, stKey, dctNTDrive, dctAccNI)
                            End If
                        Next
                    End If

                    ' Both branches append the same text: each collected group becomes one line,
                    ' so groups A and B give an INHERITEDFRO A line and an INHERITEDFRO B line.
                    For Each strName In lstGroupNames
                        If strInherited.ToString <> "" Then
                            strInherited.Append(INHERITEDFRO).Append(Space(1)).Append(strName).Append(vbCrLf)
                        Else
                            strInherited.Append(INHERITEDFRO).Append(Space(1)).Append(strName).Append(vbCrLf)
                        End If
                    Next

                    strVal = String.Empty
                    ' Any value other than "NEXP", including a missing key, adds "Explicitly
                    ' assigned" after the group lines.
                    dctAcc.TryGetValue(stKey, strVal)
                    If strVal <> "NEXP" Then
                        strInherited.Append("Explicitly assigned")
                    End If
                    ' dctAccNI, now holding the merged permissions, is the source for the user's
                    ' row. dctRec decides inside the call whether a row is written at all.
                    StoreSpecificEffectivePermissionForUser_File(dctAccNI, Server, stKey, strShareName, strFolderName, strFolderPath, strInherited.ToString, dctRec, AssignedAuthorizedAccount)
                    ' Cleared so the next account starts with no group names and an empty
                    ' description.
                    lstGroupNames.Clear()
                    strInherited.Length = 0
                Next
            End If
            ' Group-level rows are written after all users, once for each source and dictionary
            ' pair.
            StoreSpecificEffectivePermission_File(dctInhNI, dctInh, strShareName, strFolderName, strFolderPath)
            StoreSpecificEffectivePermission_File(dctNTDrive, dctDataRule, strShareName, strFolderName, strFolderPath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersSpecificEffectivePermissionFromDictionary_File")
        Finally
            strAllow = Nothing
            strDeny = Nothing
            strInhe = Nothing
            strInhNI = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one OLEDB row for the account SID stKey when dctUsers contains it. Permissions
    ''' combine as in the other methods. The domain controller is looked up by server name, and its
    ''' name, credentials and rights flag go into shared class fields (AssignedDomainController,
    ''' strUserName, strPassword, blnHasRights), so values can carry over from one call to the next.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUser_File(ByVal dctAcc As Dictionary(Of String, String), ByVal Server As String, ByRef stKey As String, ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strInheritancePermission As String, ByRef dctUsers As Dictionary(Of String, String), ByRef AssignedAuthorizedAccount As String)
        Dim blnIsRemote, blnIsLocal, blnStatus As Boolean
        Dim strOwner As String
        Dim objAccountStatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus
        Dim objEntry, objSearcher As Object
        Dim strAuthAccounts() As String
        Dim obj As Object
        Dim strStatusDesc As String
        Dim strAllow As String = String.Empty
        Dim strInheNI, strInhe, strCombineValue As String
        Dim sbTemp As StringBuilder
        Dim strDeny As String = String.Empty
        strInhe = String.Empty
        sbTemp = New StringBuilder
        strInheNI = String.Empty
        Dim strInhNI As String = String.Empty
        strCombineValue = String.Empty
        strOwner = String.Empty
        blnIsRemote = False
        blnStatus = False
        objSearcher = Nothing
        objEntry = Nothing
        Dim strPreStatus, strPostStatus, strstatus As String
        Dim objResult As Object = Nothing
        strPreStatus = String.Empty
        strPostStatus = String.Empty
        strstatus = String.Empty
        objAccountStatus = Nothing
        strStatusDesc = String.Empty
        Dim strauthAccs As StringBuilder
        Dim strSIDDomain, strSIDType, strSIDOrName As String
        Dim secid As SecurityIdentifier

        Try
            strAllow = String.Empty
            strDeny = String.Empty
            strInhe = String.Empty
            ' Accounts not listed in dctUsers return without a row.
            If Not dctUsers.ContainsKey(stKey) Then
                Return
            End If
            dctAcc.TryGetValue(stKey & ALLOW, strAllow)
            dctAcc.TryGetValue(stKey & DENY, strDeny)
            dctAcc.TryGetValue(stKey & "$AllowNI", strInheNI)
            dctAcc.TryGetValue(stKey & "$DenyNI", strInhNI)
            strAllow = RemoveDuplicatePermissions(strAllow)
            strDeny = RemoveDuplicatePermissions(strDeny)
            strInheNI = RemoveDuplicatePermissions(strInheNI)
            strInhNI = RemoveDuplicatePermissions(strInhNI)
            ' Allow against deny first, then the AllowNI union against DenyNI, which is applied
            ' last.
            Call ComputeEffectivePermissions(strAllow, strDeny, strInhe)
            strInheNI = strInheNI & strInhe
            Call ComputeEffectivePermissions(strInheNI, strInhNI, strCombineValue)
            strCombineValue = RemoveDuplicatePermissions(strCombineValue)
            strInhe = ""
            strInhe = strInhe & strCombineValue
            strInhe = RemoveDuplicatePermissions(strInhe)

            secid = New SecurityIdentifier(stKey)
            strauthAccs = New StringBuilder
            strSIDOrName = String.Empty
            strSIDType = String.Empty
            strSIDDomain = String.Empty
            ' A literal is passed for the domain, so no SID domain comes back; only the name and
            ' type are used below.
            TranslateAccountSid(secid, AssignedServerName, strSIDOrName, strSIDType, "")

            'Check to see if Aces has Administrator account
            If (strSIDType = "User") Then
                ' This administrator check takes only the account name, with no domain controller
                ' entry.
                If IsMemberOfAdminstrator(strSIDOrName) Then
                    strInhe = strInhe & "Read Permissions#Change Permissions#"
                End If
                If String.Equals(strSIDOrName, AssignedAuthorizedAccount, StringComparison.InvariantCultureIgnoreCase) Then
                    strInhe = strInhe & "Read Permissions#Change Permissions#"
                End If
            End If


            If (strSIDType = "User") Then

                ' When Server is empty the lookup is skipped and AssignedDomainController keeps
                ' whatever an earlier call left.
                If ((Not String.IsNullOrEmpty(Server))) Then

                    Dim DomainCDs As DomainDCInfo = Nothing
                    ' This lookup matches on the server name, not a domain name, and it does not
                    ' record a ServerName on the entry.
                    If Not IsNothing(serverDCInfo) AndAlso serverDCInfo.Count > 0 Then
                        SyncLock serverDCInfo
                            For Each item As KeyValuePair(Of String, DomainDCInfo) In serverDCInfo
                                If String.Equals(item.Key, Server, StringComparison.InvariantCultureIgnoreCase) Then
                                    DomainCDs = item.Value
                                    Exit For
                                End If
                            Next
                        End SyncLock
                    End If


                    If Not IsNothing(DomainCDs) Then
                        AssignedDomainController = DomainCDs.DCName
                        strUserName = DomainCDs.UserName
                        strPassword = DomainCDs.Password
                        blnHasRights = DomainCDs.IsHasRights
                    Else
                        ' On a miss the controller is fetched by server name. The new cache entry
                        ' takes strUserName, strPassword and blnHasRights as they stand at this
                        ' point.
                        AssignedDomainController = GetDomainController(Server, obj, Nothing, blnIsLocal, objEntry, blnIsRemote, objSearcher, objResult)
                        If (AssignedDomainController = String.Empty) Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "StoreEffectivePermissionForUser")
                        Else
                            SyncLock serverDCInfo
                                ' ContainsKey stops a second insert when another caller cached the
                                ' same server first.
                                If Not serverDCInfo.ContainsKey(Server.ToUpper) Then
                                    serverDCInfo.Add(Server.ToUpper(), New DomainDCInfo With {.DomainName = Server, .DCName = AssignedDomainController, .UserName = strUserName, .Password = strPassword, .IsHasRights = blnHasRights})
                                End If
                            End SyncLock
                        End If
                    End If
                End If

                ' GetUserADsPath gets only the name and the output. The status object gets the
                ' shared credentials unless blnHasRights is set, in which case empty credentials
                ' are passed.
                If Not String.IsNullOrEmpty(AssignedDomainController) Then
                    GetUserADsPath(strSIDOrName, strstatus)

                    If Not String.IsNullOrEmpty(strstatus) Then

                        If blnHasRights Then
                            objAccountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strstatus, "", "", False)
                        Else
                            objAccountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strstatus, strUserName, strPassword, False)
                        End If
                        strStatusDesc = objAccountStatus.GetAccountStatus(False, 0)
                        If Not String.IsNullOrEmpty(strStatusDesc) Then
                            ' A status S becomes "User (S)", and an empty result becomes "User
                            ' (Active)".
                            strStatusDesc = strSIDType & " " & "(" & strStatusDesc & ")"
                        Else
                            strStatusDesc = strSIDType & " " & "(Active)"
                        End If

                    End If
                End If

            End If
            ' An unresolved account shows its own name as the status, replacing anything found
            ' above.
            If String.Equals(strSIDOrName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                strStatusDesc = strSIDOrName
            End If

            ' "A#B#" gives "A " and "B " on separate lines, with the trailing empty item skipped.
            ' Under full control the list stays empty.
            strAuthAccounts = Split(strInhe, "#")
            If Not IsFullControl(strAuthAccounts) Then
                For start = 0 To strAuthAccounts.Length - 1
                    If Not String.IsNullOrEmpty(strAuthAccounts(start)) Then
                        If Not String.IsNullOrEmpty(strauthAccs.ToString) Then
                            strauthAccs.Append(strAuthAccounts(start)).Append(" ").Append(vbNewLine)
                        Else
                            strauthAccs.Append(strAuthAccounts(start)).Append(" ").Append(vbNewLine)
                        End If
                    End If
                Next
            End If
            'Add PermissionEntry
            If (IsArrayEmpty(strAuthAccounts)) Then
            End If
            If IsFullControl(strAuthAccounts) Then
                ' Same row content as the other writers, sent through
                ' StoreEffectivePermissionForUserOLEDB, which takes one argument fewer and ends
                ' with False and the status text.
                StoreEffectivePermissionForUserOLEDB(strReportName, AssignedServerName, strShareName, strFolderName, strFolderPath, strSIDOrName, "Full control", "", "", strInheritancePermission, "", "", "", False, strStatusDesc)
            Else
                StoreEffectivePermissionForUserOLEDB(strReportName, AssignedServerName, strShareName, strFolderName, strFolderPath, strSIDOrName, strauthAccs.ToString, "", "", strInheritancePermission, "", "", "", False, strStatusDesc)
            End If

        Catch ex As Exception
            ' Logs the caught exception's number and message; no row is written for this account.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecficEffectivePermissionForUser_File")
        End Try
    End Sub

End Class
