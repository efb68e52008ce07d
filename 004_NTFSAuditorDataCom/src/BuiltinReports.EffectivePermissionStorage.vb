' Turns the allow and deny permission strings gathered per account SID into effective-permission
' rows for one folder or share, and stores them in either an Access database or a SQL Server bulk
' write. For each SID the two Store routines remove duplicate rights from the lists. They resolve
' the account, find its domain controller through a shared, locked cache of DomainDCInfo entries,
' and add rights for administrators and a named account. The result becomes one line per right, or
' "Full control" when the list is empty. AddPermissionToList merges lists from one SID into
' another beforehand, and the remaining methods walk WinNT group membership and split group paths.
Imports System.Text
Imports System.DirectoryServices
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Cleared once for each SID that StoreEffectivePermission processes, so it never carries
    ''' accounts from one SID to the next.
    ''' </summary>
    Private lstoAccountlist As List(Of Object)

    ''' <summary>
    ''' Passed as the first argument to every database writer in this file, whichever back end is
    ''' selected.
    ''' </summary>
    Private m_DatabasePath As String

    ''' <summary>
    ''' Set to False in StoreEffectivePermissionForUser whenever the disabled or expired filter is
    ''' on, and read by its SQL Server branch to decide whether rows are written.
    ''' </summary>
    Private m_ValidAccounts As Boolean

    ''' <summary>
    ''' Cache of domain controller details keyed by the upper-cased domain name. Readers scan it
    ''' case-insensitively, and both lookups and inserts happen inside SyncLock on the dictionary
    ''' itself.
    ''' </summary>
    Private lstDomainInfo As Dictionary(Of String, DomainDCInfo)

    ''' <summary>
    ''' Collects group and alias rows that StoreEffectivePermission defers instead of writing when
    ''' IncludeMember is on, so members can be expanded later.
    ''' </summary>
    Private lstoGroupMembers As List(Of GroupMemeberInfo)

    ''' <summary>
    ''' Computes and stores the effective permissions of one account SID. It merges the four
    ''' permission lists and resolves the account and its domain controller. For users, it also
    ''' works out an account status such as "User (Disabled)". Any exception is logged and ends the
    ''' method, which also skips the SQL Server bulk write at the end.
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser(ByVal dctParsedExplicitAndInheritedPermListForSID As Dictionary(Of String, String), ByRef sid As String, ByVal dc As String, ByVal serverName As String, ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strAccessType As String, ByRef adsPerformanceAnalyzerUsers As String)
        Dim strAllow As String = ""
        Dim strDeny As String = ""
        Dim strAllowNI As String = String.Empty
        Dim strDenyNI As String = String.Empty

        Dim strTemp As String = ""
        Dim lstEffectivePermission() As String
        Dim strName As String = ""
        Dim strComment As String = ""

        Dim lstToWriteEffectivePermission As New List(Of String)

        Dim status As AccountObjectStatus
        status = Nothing

        Dim effectiveDomain As String = String.Empty

        Dim ismembergroup As Boolean = False
        Dim includeLocalgroup As Boolean = False

        Try

            Dim explicitsid As Object = Nothing
            Dim strAccount As String = String.Empty

            Dim accountStatusOutput As String = String.Empty

            Dim isNeedtoAdd As Boolean = False

            Dim acctPrincipalName As String = Nothing

            Dim explicitDomainControllerName As String = String.Empty
            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty
            Dim isUserHasRights As Boolean

            strAllow = String.Empty
            strDeny = String.Empty
            strTemp = String.Empty
            ' Keys are the SID followed by a suffix. On a missing key TryGetValue sets the out
            ' variable to Nothing, so each of the four lists may reach RemoveDuplicatePermissions
            ' as Nothing.
            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + BuiltinReports.ALLOW, strAllow)
            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + BuiltinReports.DENY, strDeny)
            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + "$AllowNI", strAllowNI)
            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + "$DenyNI", strDenyNI)

            ' Duplicates are removed before the merge because the lists can contain repeated
            ' rights after AddPermissionToList concatenates several sources.
            strAllow = RemoveDuplicatePermissions(strAllow)
            strDeny = RemoveDuplicatePermissions(strDeny)
            strAllowNI = RemoveDuplicatePermissions(strAllowNI)
            strDenyNI = RemoveDuplicatePermissions(strDenyNI)

            ' Two-stage merge: the first ALLOW and DENY pair is resolved into strTemp, that result
            ' is appended to the "$AllowNI" list, and the "$DenyNI" list is applied last to the
            ' combined set, giving strComment.
            ComputeEffectivePermissions(strAllow, strDeny, strTemp)

            strAllowNI = strAllowNI + strTemp
            ComputeEffectivePermissions(strAllowNI, strDenyNI, strComment)

            strComment = RemoveDuplicatePermissions(strComment)

            ' strTemp is rebuilt from the merged result only, so the intermediate first-stage
            ' value does not leak into the final list.
            strTemp = ""
            strTemp = strTemp + strComment
            strTemp = RemoveDuplicatePermissions(strTemp)

            Dim sidd As SecurityIdentifier
            ' The constructor throws for a string that is not a valid SID, which sends control to
            ' the Catch and skips every write for this call.
            sidd = New SecurityIdentifier(sid)

            Dim stbrDomainNameAndAccountName As New StringBuilder

            Dim strAcctFriendlyName As String = String.Empty
            Dim strAcctClassName As String = String.Empty

            ' Fills the friendly name, schema class name and principal name for the SID, resolved
            ' against AssignedServerName rather than the serverName parameter.
            TranslateAccountSid(sidd, AssignedServerName, strAcctFriendlyName, strAcctClassName, acctPrincipalName)

            ' Domain lookup, the extra rights and the account status are done only when the
            ' account resolves to the class "User".
            If strAcctClassName = "User" Then

                ' The principal name is used as the domain unless it is empty or contains
                ' "EVERYONE", "BUILTIN", "NT AUTHORITY" or the server name (all case-sensitive).
                ' In those cases the caller's dc value is used instead.
                If Not String.IsNullOrEmpty(acctPrincipalName) And Not acctPrincipalName.Contains("EVERYONE") And Not acctPrincipalName.Contains("BUILTIN") And Not acctPrincipalName.Contains("NT AUTHORITY") And Not acctPrincipalName.Contains(serverName) Then
                    effectiveDomain = acctPrincipalName.Trim
                Else
                    effectiveDomain = dc
                End If


                Dim domaininfo As DomainDCInfo
                domaininfo = Nothing


                ' The linear scan with a case-insensitive comparison finds an entry whether the
                ' caller's domain is upper, lower or mixed case.
                If lstDomainInfo.Count > 0 Then

                    SyncLock lstDomainInfo
                    For Each kvpFind As KeyValuePair(Of String, DomainDCInfo) In lstDomainInfo
                        If String.Equals(kvpFind.Key, effectiveDomain, StringComparison.InvariantCultureIgnoreCase) Then
                            domaininfo = kvpFind.Value
                            ' The cached object itself is changed, so every later reader of this
                            ' domain entry sees the most recent server name.
                            domaininfo.ServerName = serverName
                            Exit For
                        End If
                    Next
                    End SyncLock
                End If

                ' A cache hit copies the stored controller name, credentials and rights flag, so
                ' GetDomainControllerInfo runs only once per domain that resolved successfully.
                If Not IsNothing(domaininfo) Then
                    explicitDomainControllerName = domaininfo.DCName
                    strUserName = domaininfo.UserName
                    strPassword = domaininfo.Password
                    isUserHasRights = domaininfo.IsHasRights

                Else
                    ' The query and the insert share one lock, so only one thread at a time
                    ' queries controllers through this path.
                    SyncLock lstDomainInfo
                        GetDomainControllerInfo(effectiveDomain, explicitsid, explicitDomainControllerName, strUserName, strPassword, isUserHasRights)

                        ' When no controller is found nothing is cached, so the next account from
                        ' the same domain repeats the query. domaininfo stays Nothing and is still
                        ' passed to IsMemberOfAdminstrator.
                        If explicitDomainControllerName = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        Else
                            ' The first lookup released the lock before this one, so another thread may have
                            ' added this domain in the meantime. This check keeps Dictionary.Add
                            ' from throwing on a duplicate key. Keys are stored upper-cased and
                            ' the search above ignores case, so either spelling finds the entry.
                            If Not lstDomainInfo.ContainsKey(effectiveDomain.ToUpper) Then
                                Dim domaininfonew As New DomainDCInfo
                                domaininfonew.DomainName = effectiveDomain
                                domaininfonew.DCName = explicitDomainControllerName
                                domaininfonew.UserName = strUserName
                                domaininfonew.Password = strPassword
                                domaininfonew.IsHasRights = isUserHasRights
                                domaininfonew.ServerName = serverName
                                domaininfo = domaininfonew
                                lstDomainInfo.Add(effectiveDomain.ToUpper, domaininfo)
                            End If
                        End If

                    End SyncLock
                End If

                ' Administrators and the single account named in adsPerformanceAnalyzerUsers
                ' (compared ignoring case) get these two rights appended after the merge. They
                ' then pass through the final RemoveDuplicatePermissions with the rest.
                If IsMemberOfAdminstrator(strAcctFriendlyName, domaininfo) Then
                    strTemp = strTemp + "Read Permissions#Change Permissions#"
                End If

                If String.Equals(strAcctFriendlyName, adsPerformanceAnalyzerUsers, StringComparison.InvariantCultureIgnoreCase) Then
                    strTemp = strTemp + "Read Permissions#Change Permissions#"
                End If

            End If

            ' Status is looked up only for users whose domain controller is known. For any other
            ' account accountStatusOutput stays empty unless the name is the unknown-account
            ' marker.
            If (strAcctClassName = "User" AndAlso Not String.IsNullOrEmpty(explicitDomainControllerName)) Then
                GetUserADsPath(strAcctFriendlyName, strAccount, acctPrincipalName, explicitDomainControllerName, strUserName, strPassword, isUserHasRights)

                If Not String.IsNullOrEmpty(strAccount) Then

                    ' When the stored rights flag is set, the status object gets empty
                    ' credentials; otherwise it receives the user name and password stored for the
                    ' domain.
                    If isUserHasRights Then
                        status = New AccountObjectStatus(strAccount, "", "", False, Nothing, Nothing)
                    Else
                        status = New AccountObjectStatus(strAccount, strUserName, strPassword, False, Nothing, Nothing)
                    End If

                    accountStatusOutput = status.GetAccountStatus(False, 0)

                    ' An empty status result is reported as active, for example "User (Active)"; a
                    ' result such as "Expired" becomes "User (Expired)".
                    If Not String.IsNullOrEmpty(accountStatusOutput) Then
                        accountStatusOutput = strAcctClassName & " (" & accountStatusOutput & ")"
                    Else
                        accountStatusOutput = strAcctClassName & " (Active)"
                    End If

                End If

            End If

            ' Runs again because the extra rights appended above may repeat ones already in the
            ' list.
            strTemp = RemoveDuplicatePermissions(strTemp)
            ' Rights are "#"-separated with a trailing "#", so for example "Read
            ' Permissions#Change Permissions#" splits into three elements, the last one empty.
            lstEffectivePermission = Split(strTemp, "#")

            ' Unresolved accounts report the marker itself as their status.
            If strAcctFriendlyName = UNKNOWN_ACCOUNT Then
                accountStatusOutput = strAcctFriendlyName
            End If

            ' With the disabled or expired filter on, isNeedtoAdd becomes True only for the exact
            ' status strings listed. For example, DisabledAccounts with "User (Expired, Disabled)"
            ' sets it, and the Access writes below are then skipped for this account.
            If (DisabledAccounts = True Or ExpiredAccounts = True) Then

                m_ValidAccounts = False

                If DisabledAccounts = True Then
                    If (accountStatusOutput = "User (Disabled)") Then
                        isNeedtoAdd = True
                    ElseIf (accountStatusOutput = "User (Expired, Disabled)") Then
                        isNeedtoAdd = True
                    End If
                End If

                If ExpiredAccounts = True Then
                    If (accountStatusOutput = "User (Expired)") Then
                        isNeedtoAdd = True
                    ElseIf (accountStatusOutput = "User (Expired, Disabled)") Then
                        isNeedtoAdd = True
                    End If
                End If

            End If

            ' Empty elements such as the trailing one from Split are skipped. "Read
            ' Permissions#Change Permissions#" becomes "Read Permissions \r\nChange Permissions
            ' \r\n", each right followed by a space and CRLF whichever branch runs.
            If Not IsArrayEmpty(lstEffectivePermission) Then
                Dim index As Integer
                For index = 0 To lstEffectivePermission.Length - 1

                    If Not String.IsNullOrEmpty(lstEffectivePermission(index)) Then
                        If Not String.IsNullOrEmpty(stbrDomainNameAndAccountName.ToString) Then
                            stbrDomainNameAndAccountName.Append(lstEffectivePermission(index)).Append(" ").Append(vbCrLf)
                        Else
                            stbrDomainNameAndAccountName.Append(lstEffectivePermission(index)).Append(" ").Append(vbCrLf)
                        End If
                    End If

                Next

            End If

            ' The full-control check and the empty-list check are separate If blocks, not one
            ' chain. A list accepted by IsFullControl writes a row with blank permission text and
            ' still reaches the next check.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                If IsFullControl(lstEffectivePermission) AndAlso isNeedtoAdd = False Then
                    WriteEffectivePermissionsAccess(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "", "", "", strAccessType, "", "", "", False, "", accountStatusOutput)
                End If

                ' An empty effective list is stored with the text "Full control"; any other list
                ' is stored as the multi-line text built above.
                If IsArrayEmpty(lstEffectivePermission) Then
                    If isNeedtoAdd = False Then
                        WriteEffectivePermissionsAccess(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "Full control", "", "", strAccessType, "", "", "", False, "", accountStatusOutput)
                    End If
                Else
                    If isNeedtoAdd = False Then
                        WriteEffectivePermissionsAccess(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, stbrDomainNameAndAccountName.ToString, "", "", strAccessType, "", "", "", False, "", accountStatusOutput)
                    End If
                End If

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' This branch gates on m_ValidAccounts, except for the empty-list case, which uses
                ' isNeedtoAdd. Rows are passed to the other StoreEffectivePermissionForUser
                ' overload, which takes lstToWriteEffectivePermission for a later single write.
                If IsFullControl(lstEffectivePermission) AndAlso m_ValidAccounts = False Then
                    StoreEffectivePermissionForUser(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "", "", "", accountStatusOutput, strAccessType, "", "", "", lstToWriteEffectivePermission)
                End If

                If IsArrayEmpty(lstEffectivePermission) Then
                    If isNeedtoAdd = False Then
                        StoreEffectivePermissionForUser(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "Full control", "", "", accountStatusOutput, strAccessType, "", "", "", lstToWriteEffectivePermission)
                    End If
                Else
                    If m_ValidAccounts = False Then
                        StoreEffectivePermissionForUser(m_DatabasePath, AssignedServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, stbrDomainNameAndAccountName.ToString, "", "", accountStatusOutput, strAccessType, "", "", "", lstToWriteEffectivePermission)
                    End If
                End If

            End If


            ' The collected entries are joined with ";" and written in one call. Unlike
            ' StoreEffectivePermission, the write happens here even when the list is empty, with
            ' an empty string.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Dim totalValue As String = String.Empty

                If lstToWriteEffectivePermission.Count > 0 Then
                    totalValue = String.Join(";", lstToWriteEffectivePermission.ToArray)
                End If

                WriteBulkEffectivePermissionAsSQLServer(m_DatabasePath, totalValue)
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUser")
        End Try
    End Sub

    ''' <summary>
    ''' Processes every SID key of dctEffectiveACL for one folder. It uses the same two-stage merge
    ''' and domain lookup as StoreEffectivePermissionForUser, but skips the status lookup, records
    ''' the class name in the account column and labels rows "Explicitly assigned group". Groups and
    ''' aliases are queued in lstoGroupMembers when IncludeMember is on, and SQL Server rows are
    ''' written together after the loop.
    ''' </summary>
    Private Sub StoreEffectivePermission(ByVal dctParsedExplicitAndInheritedPermList As Dictionary(Of String, String), ByRef dctEffectiveACL As Dictionary(Of String, String), ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef adsPerformanceAnalyzerUsers As String, ByRef strtServerName As String, ByVal dc As String)
        Dim strAllow As String = String.Empty
        Dim strDeny As String = String.Empty
        Dim strAllowNI As String = String.Empty
        Dim strDenyNI As String = String.Empty

        Dim strTemp As String = String.Empty
        Dim lstEffectivePermission() As String
        Dim strName As String
        Dim strAccountType As String
        Dim pathType As String
        Dim strComment As String = String.Empty
        Dim lstToWriteEffectivePermission As New List(Of String)()

        Dim stbrDomainNameAndAccountName As StringBuilder

        Dim effectiveDomain As String
        Dim domaininfo As DomainDCInfo

        Try

            Dim explicitsid As Object

            Dim explicitDomainControllerName As String
            Dim strUserName As String
            Dim strPassword As String
            Dim isUserHasRights As Boolean

            ' Only the keys of dctEffectiveACL are used; its values are not read here.
            For Each strKey As String In dctEffectiveACL.Keys

                strAllow = String.Empty
                strDeny = String.Empty

                strTemp = String.Empty
                dctParsedExplicitAndInheritedPermList.TryGetValue(strKey + BuiltinReports.ALLOW, strAllow)
                dctParsedExplicitAndInheritedPermList.TryGetValue(strKey + BuiltinReports.DENY, strDeny)
                ' These two lists are not reset before the lookup, but TryGetValue overwrites
                ' them, with Nothing on a miss, so no value carries over from the previous SID.
                dctParsedExplicitAndInheritedPermList.TryGetValue(strKey + "$AllowNI", strAllowNI)
                dctParsedExplicitAndInheritedPermList.TryGetValue(strKey + "$DenyNI", strDenyNI)

                strAllow = RemoveDuplicatePermissions(strAllow)
                strDeny = RemoveDuplicatePermissions(strDeny)
                strAllowNI = RemoveDuplicatePermissions(strAllowNI)
                strDenyNI = RemoveDuplicatePermissions(strDenyNI)

                ComputeEffectivePermissions(strAllow, strDeny, strTemp)

                strAllowNI = strAllowNI + strTemp
                ComputeEffectivePermissions(strAllowNI, strDenyNI, strComment)

                strComment = RemoveDuplicatePermissions(strComment)

                strTemp = ""
                strTemp = strTemp + strComment
                strTemp = RemoveDuplicatePermissions(strTemp)

                Dim sid As SecurityIdentifier
                ' An invalid SID string throws here, which leaves the loop through the Catch, so
                ' later SIDs and the bulk SQL Server write are skipped.
                sid = New SecurityIdentifier(strKey)


                stbrDomainNameAndAccountName = New StringBuilder

                Dim strAcctFriendlyName As String = String.Empty
                Dim strAcctClassName As String = String.Empty
                Dim acctPrincipalName As String = String.Empty

                TranslateAccountSid(sid, strtServerName, strAcctFriendlyName, strAcctClassName, acctPrincipalName)

                lstoAccountlist.Clear()

                ' These three stay empty and are passed as they are to the SQL Server row builder
                ' below.
                strName = String.Empty
                strAccountType = String.Empty
                pathType = String.Empty

                If strAcctClassName = "User" Then

                    effectiveDomain = String.Empty

                    ' Same domain choice as for a single user: the trimmed principal name unless
                    ' it contains one of the well-known prefixes or this server's name, and the dc
                    ' argument otherwise.
                    If Not String.IsNullOrEmpty(acctPrincipalName) And Not acctPrincipalName.Contains("EVERYONE") And Not acctPrincipalName.Contains("BUILTIN") And Not acctPrincipalName.Contains("NT AUTHORITY") And Not acctPrincipalName.Contains(strtServerName) Then
                        effectiveDomain = acctPrincipalName.Trim
                    Else
                        effectiveDomain = dc
                    End If

                    domaininfo = Nothing

                    If lstDomainInfo.Count > 0 Then

                        SyncLock lstDomainInfo
                        For Each kvpFind As KeyValuePair(Of String, DomainDCInfo) In lstDomainInfo
                            If String.Equals(kvpFind.Key, effectiveDomain, StringComparison.InvariantCultureIgnoreCase) Then
                                domaininfo = kvpFind.Value
                                domaininfo.ServerName = strtServerName
                                Exit For
                            End If
                        Next
                        End SyncLock
                    End If

                    ' Every out variable is reset first so a value from the previous SID cannot be
                    ' cached under this domain if the lookup leaves one unset.
                    If IsNothing(domaininfo) Then
                        explicitDomainControllerName = String.Empty
                        strUserName = String.Empty
                        strPassword = String.Empty
                        isUserHasRights = False
                        explicitsid = Nothing

                        SyncLock lstDomainInfo
                            GetDomainControllerInfo(effectiveDomain, explicitsid, explicitDomainControllerName, strUserName, strPassword, isUserHasRights)

                            If explicitDomainControllerName = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                            Else
                                ' The check is needed because another thread may have added this
                                ' domain between the unlocked lookup above and this locked block.
                                ' Dictionary.Add would throw on the duplicate key.
                                If Not lstDomainInfo.ContainsKey(effectiveDomain.ToUpper) Then
                                    Dim domaininfonew As New DomainDCInfo
                                    domaininfonew.DomainName = effectiveDomain
                                    domaininfonew.DCName = explicitDomainControllerName
                                    domaininfonew.UserName = strUserName
                                    domaininfonew.Password = strPassword
                                    domaininfonew.IsHasRights = isUserHasRights
                                    domaininfonew.ServerName = strtServerName
                                    domaininfo = domaininfonew
                                    lstDomainInfo.Add(effectiveDomain.ToUpper, domaininfo)
                                End If
                            End If

                        End SyncLock
                    End If

                    ' The same two rights are added for administrators and for the single account
                    ' named in adsPerformanceAnalyzerUsers. The second RemoveDuplicatePermissions
                    ' pass collapses them if both apply.
                    If IsMemberOfAdminstrator(strAcctFriendlyName, domaininfo) Then
                        strTemp = strTemp + "Read Permissions#Change Permissions#"
                    End If

                    If String.Equals(strAcctFriendlyName, adsPerformanceAnalyzerUsers, StringComparison.InvariantCultureIgnoreCase) Then
                        strTemp = strTemp + "Read Permissions#Change Permissions#"
                    End If

                End If

                strTemp = RemoveDuplicatePermissions(strTemp)

                ' An empty strTemp splits into one empty element. IsArrayEmpty decides whether
                ' that counts as empty, which selects the "Full control" rows below.
                lstEffectivePermission = Split(strTemp, "#")

                If Not IsArrayEmpty(lstEffectivePermission) Then
                    Dim index As Integer
                    For index = 0 To lstEffectivePermission.Length - 1

                        If Not String.IsNullOrEmpty(lstEffectivePermission(index)) Then
                            If Not String.IsNullOrEmpty(stbrDomainNameAndAccountName.ToString) Then
                                stbrDomainNameAndAccountName.Append(lstEffectivePermission(index)).Append(" ").Append(vbCrLf)
                            Else
                                stbrDomainNameAndAccountName.Append(lstEffectivePermission(index)).Append(" ").Append(vbCrLf)
                            End If
                        End If

                    Next
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' As in the single-user method, the full-control block is separate from the
                    ' empty and non-empty choice that follows, so one SID can produce two rows or
                    ' two queued entries.
                    If IsFullControl(lstEffectivePermission) Then

                        ' With IncludeMember on, groups and aliases are queued with the same
                        ' fields a row would have, instead of being written now.
                        If IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                            lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                              .strShareName = strShareName,
                                                                              .strFolderName = strFolderName,
                                                                              .strFolderPath = strFolderPath,
                                                                              .strSidValue = strAcctFriendlyName,
                                                                              .strAccessType = "Explicitly assigned group",
                                                                              .strAccountType = strAcctClassName,
                                                                              .strPermission = ""})

                        Else

                            WriteEffectivePermissionsAccess(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "", "", "", "Explicitly assigned group", "", "", "", False, "", strAcctClassName)

                        End If

                    End If

                    ' For an empty list the permission text is "Full control"; otherwise it is the
                    ' CRLF-separated text built above.
                    If IsArrayEmpty(lstEffectivePermission) Then

                        If IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                            lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                              .strShareName = strShareName,
                                                                              .strFolderName = strFolderName,
                                                                              .strFolderPath = strFolderPath,
                                                                              .strSidValue = strAcctFriendlyName,
                                                                              .strAccessType = "Explicitly assigned group",
                                                                              .strAccountType = strAcctClassName,
                                                                              .strPermission = "Full control"})

                        Else

                            WriteEffectivePermissionsAccess(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "Full control", "", "", "Explicitly assigned group", "", "", "", False, "", strAcctClassName)

                        End If

                    ElseIf IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                        lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                          .strShareName = strShareName,
                                                                          .strFolderName = strFolderName,
                                                                          .strFolderPath = strFolderPath,
                                                                          .strSidValue = strAcctFriendlyName,
                                                                          .strAccessType = "Explicitly assigned group",
                                                                          .strAccountType = strAcctClassName,
                                                                          .strPermission = stbrDomainNameAndAccountName.ToString()})

                    Else

                        WriteEffectivePermissionsAccess(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, stbrDomainNameAndAccountName.ToString(), "", "", "Explicitly assigned group", "", "", "", False, "", strAcctClassName)

                    End If

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    ' The SQL Server branch mirrors the Access one, but non-group rows go to the
                    ' overload that adds to lstToWriteEffectivePermission instead of being written
                    ' directly.
                    If IsFullControl(lstEffectivePermission) Then

                        If IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                            lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                              .strShareName = strShareName,
                                                                              .strFolderName = strFolderName,
                                                                              .strFolderPath = strFolderPath,
                                                                              .strSidValue = strAcctFriendlyName,
                                                                              .strAccessType = "Explicitly assigned group",
                                                                              .strAccountType = strAcctClassName,
                                                                              .strPermission = ""})

                        Else

                            StoreEffectivePermissionForUser(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "", "", "", strAcctClassName, "Explicitly assigned group", strName, strAccountType, pathType, lstToWriteEffectivePermission)

                        End If

                    End If

                    If IsArrayEmpty(lstEffectivePermission) Then

                        If IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                            lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                              .strShareName = strShareName,
                                                                              .strFolderName = strFolderName,
                                                                              .strFolderPath = strFolderPath,
                                                                              .strSidValue = strAcctFriendlyName,
                                                                              .strAccessType = "Explicitly assigned group",
                                                                              .strAccountType = strAcctClassName,
                                                                              .strPermission = "Full control"})

                        Else

                            StoreEffectivePermissionForUser(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, "Full control", "", "", strAcctClassName, "Explicitly assigned group", strName, strAccountType, pathType, lstToWriteEffectivePermission)

                        End If

                    ElseIf IncludeMember = True And (strAcctClassName = "Group" Or strAcctClassName = "Alias") Then

                        lstoGroupMembers.Add(New GroupMemeberInfo() With {.ServerName = strtServerName,
                                                                          .strShareName = strShareName,
                                                                          .strFolderName = strFolderName,
                                                                          .strFolderPath = strFolderPath,
                                                                          .strSidValue = strAcctFriendlyName,
                                                                          .strAccessType = "Explicitly assigned group",
                                                                          .strAccountType = strAcctClassName,
                                                                          .strPermission = stbrDomainNameAndAccountName.ToString()})

                    Else

                        StoreEffectivePermissionForUser(m_DatabasePath, strtServerName, strShareName, strFolderName, strFolderPath, strAcctFriendlyName, stbrDomainNameAndAccountName.ToString(), "", "", strAcctClassName, "Explicitly assigned group", strName, strAccountType, pathType, lstToWriteEffectivePermission)

                    End If

                End If
            Next

            ' All rows for every SID are joined with ";" and sent in one call, and only when at
            ' least one was collected.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                Dim total As String = String.Empty

                If (lstToWriteEffectivePermission.Count > 0) Then
                    total = String.Join(";", lstToWriteEffectivePermission.ToArray)
                    WriteBulkEffectivePermissionAsSQLServer(m_DatabasePath, total)
                End If

            End If


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermission")

        End Try
    End Sub

    ''' <summary>
    ''' Appends the four permission lists stored for sourceSid in the first dictionary to the lists
    ''' held for sid in the second dictionary. Source text comes first, so a source allow of "Read
    ''' Permissions#" and an existing "Change Permissions#" give "Read Permissions#Change
    ''' Permissions#". Duplicates are left for the Store methods to remove.
    ''' </summary>
    Private Sub AddPermissionToList(ByRef sourceSid As String, ByRef sid As String, ByRef dctExplicitAndInheritedPermList_forSid As Dictionary(Of String, String), ByRef dctParsedExplicitAndInheritedPermListForSID As Dictionary(Of String, String))
        Dim strTempAllowAllow As New StringBuilder
        Dim strAllow As String = String.Empty

        Dim strTempDenyDeny As New StringBuilder
        Dim strDeny As String = String.Empty

        Dim strTempAllowValue As String = String.Empty
        Dim strTempDenyValue As String = String.Empty

        Try

            ' A missing source key yields Nothing, which StringBuilder.Append ignores, so the
            ' existing target value is kept unchanged.
            dctExplicitAndInheritedPermList_forSid.TryGetValue(sourceSid + BuiltinReports.ALLOW, strAllow)
            strTempAllowAllow.Append(strAllow)

            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + BuiltinReports.ALLOW, strTempAllowValue)
            strTempAllowAllow.Append(strTempAllowValue)

            ' Assigning through the indexer creates the key when it is absent, so after this call
            ' all four suffixed keys exist for sid even if both sides were empty.
            dctParsedExplicitAndInheritedPermListForSID(sid + BuiltinReports.ALLOW) = strTempAllowAllow.ToString()

            ' The builder and temporary strings are cleared between lists so text from one suffix
            ' cannot run into the next.
            strTempAllowAllow.Length = 0
            strTempAllowValue = ""
            strAllow = ""

            dctExplicitAndInheritedPermList_forSid.TryGetValue(sourceSid + "$AllowNI", strAllow)
            strTempAllowAllow.Append(strAllow)

            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + "$AllowNI", strTempAllowValue)
            strTempAllowAllow.Append(strTempAllowValue)

            dctParsedExplicitAndInheritedPermListForSID(sid + "$AllowNI") = strTempAllowAllow.ToString()

            strTempAllowAllow.Length = 0
            strTempAllowValue = ""
            strAllow = ""

            ' Deny lists are merged in the same way as allow lists, with the source text first and
            ' then the existing text.
            dctExplicitAndInheritedPermList_forSid.TryGetValue(sourceSid + BuiltinReports.DENY, strDeny)

            strTempDenyDeny.Append(strDeny)

            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + BuiltinReports.DENY, strTempDenyValue)
            strTempDenyDeny.Append(strTempDenyValue)

            dctParsedExplicitAndInheritedPermListForSID(sid + BuiltinReports.DENY) = strTempDenyDeny.ToString()

            strTempDenyDeny.Length = 0
            strDeny = ""
            strTempDenyValue = ""

            dctExplicitAndInheritedPermList_forSid.TryGetValue(sourceSid + "$DenyNI", strDeny)

            strTempDenyDeny.Append(strDeny)

            dctParsedExplicitAndInheritedPermListForSID.TryGetValue(sid + "$DenyNI", strTempDenyValue)
            strTempDenyDeny.Append(strTempDenyValue)

            dctParsedExplicitAndInheritedPermListForSID(sid + "$DenyNI") = strTempDenyDeny.ToString()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddPermissionTolist")

        Finally

            ' Only locals are cleared here; the merged dictionary is the caller's object and keeps
            ' every update made above.
            strTempAllowAllow = Nothing
            strAllow = Nothing
            strTempDenyDeny = Nothing
            strDeny = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether the account in userDomain belongs to any group that is a member of the named
    ''' WinNT group. Matching group names are added to strFullPath as "-&gt;name". With On Error
    ''' Resume Next, any failing statement is skipped; for example, if the "members" call fails,
    ''' objMembers stays Nothing and the function returns False.
    ''' </summary>
    Private Function CheckUserMembershipInDCgroup(ByVal adsPerformanceAnalyzerGroups As String, ByVal userDomain As String, ByRef strFullPath As String) As Boolean
        Dim domainGroup As DirectoryEntry
        Dim objMembers As Object
        Dim objMember As Object
        Dim adsPerformanceAnalyzeruser As DirectoryEntry
        Dim bolAuthenticated As Boolean = False
        Dim GroupPath As String
        Dim ggg As Object
        Dim GroupProvider As String = "WinNT://"
        On Error Resume Next

        If Not Me.IsLocalComputer(adsPerformanceAnalyzerGroups, AssignedServerName) Then
            domainGroup = New DirectoryEntry(GroupProvider & AssignedServerName & "/" & adsPerformanceAnalyzerGroups)
        Else
            domainGroup = New DirectoryEntry(GroupProvider & adsPerformanceAnalyzerGroups)
        End If
        objMembers = domainGroup.Invoke("members")

        If objMembers IsNot Nothing Then
            For Each objMember In objMembers
                ' The entry for the previous member is disposed before it is replaced, so only the
                ' current member's entry is held open.
                If adsPerformanceAnalyzeruser IsNot Nothing Then adsPerformanceAnalyzeruser.Dispose()
                adsPerformanceAnalyzeruser = New DirectoryEntry(objMember)
                ' Members that are not groups are skipped; only nested groups are tested for the
                ' account.
                If adsPerformanceAnalyzeruser.SchemaClassName() = "Group" Then
                    userDomain = Trim(userDomain.Replace(GroupProvider, ""))
                    GroupPath = GroupProvider & userDomain
                    GroupPath = GroupPath.Replace("\", "/")
                    ' The return value is compared with True. On a match the group name is
                    ' appended to strFullPath and the search stops.
                    ggg = adsPerformanceAnalyzeruser.Invoke("ismember", GroupPath)
                    If ggg = True Then
                        bolAuthenticated = True
                        strFullPath = strFullPath & "->" & adsPerformanceAnalyzeruser.Name()
                        Exit For
                    Else

                        Dim strGroupFullName As String = String.Empty
                        strGroupFullName = adsPerformanceAnalyzeruser.Path()
                        strGroupFullName = Trim(strGroupFullName.Replace(GroupProvider, ""))
                        ' For a local group the search continues through
                        ' GetMembershipForLocalGroups and stops on its first success.
                        If IsLocalGroup(strGroupFullName) Then
                            If GetMembershipForLocalGroups(strGroupFullName, userDomain, strFullPath) Then
                                bolAuthenticated = True
                                Exit For
                            End If
                        Else
                            ' Paths are changed to backslash form for the domain lookup. The
                            ' result is assigned and the loop keeps going, so a later group can
                            ' replace an earlier True with False.
                            strGroupFullName = strGroupFullName.Replace("/", "\")
                            userDomain = userDomain.Replace("/", "\")
                            bolAuthenticated = GetUserMembershipFromDCgroups(strGroupFullName, userDomain, strFullPath)
                        End If

                    End If

                End If
            Next
        End If

        If adsPerformanceAnalyzeruser IsNot Nothing Then adsPerformanceAnalyzeruser.Dispose()
        If domainGroup IsNot Nothing Then domainGroup.Dispose()

        CheckUserMembershipInDCgroup = bolAuthenticated
    End Function

    ''' <summary>
    ''' Returns in onlyname the text after the first "/" or, if there is none, after the first "\".
    ''' For example "DOM/Admins" and "DOM\Admins" both give "Admins", and a name without either
    ''' separator comes back whole. An empty groupname gives an empty result.
    ''' </summary>
    Public Sub GetGroupName(ByRef groupname As String, ByRef onlyname As String)
        Dim index As Integer = 0
        Dim groupindex As Integer = 0
        Dim pathindex As String = "/"
        Dim pathbackslash As String = "\"

        Dim gname As String = String.Empty
        Dim strGname As String = String.Empty

        Try
            onlyname = String.Empty
            gname = groupname
            strGname = onlyname
            If gname <> "" Then
                ' InStr returns 0 when "/" is absent, and Mid$ from position 1 then returns the
                ' whole name. The equality test below detects that case and switches to the
                ' backslash.
                index = InStr(1, gname, pathindex, CompareMethod.Text)

                strGname = Mid$(gname, index + 1)
                If String.Compare(strGname, groupname) = 0 Then
                    strGname = String.Empty
                    groupindex = InStr(1, gname, pathbackslash, CompareMethod.Text)
                    strGname = Mid$(gname, groupindex + 1)
                    onlyname = strGname
                Else
                    onlyname = strGname
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupName")
        End Try
    End Sub

    ''' <summary>
    ''' Returns in onlyname the text before the first "/" or, if there is none, before the first
    ''' "\". For example "DOM/Admins" and "DOM\Admins" both give "DOM", and a name without a
    ''' separator is returned unchanged.
    ''' </summary>
    Public Sub GetGroupHolder(ByRef groupname As String, ByRef onlyname As String)
        Dim index As Integer = 0
        Dim groupindex As Integer = 0
        Dim pathindex As String = "/"
        Dim pathbackslash As String = "\"

        Dim gname As String = String.Empty
        Dim strGname As String = String.Empty

        Try

            onlyname = String.Empty
            gname = groupname
            strGname = onlyname
            If gname <> "" Then
                If (gname.Contains("/") Or gname.Contains("\")) Then

                    index = InStr(1, gname, pathindex, CompareMethod.Text)
                    ' Exit Sub skips the fallback at the end, so a name starting with "/" returns
                    ' an empty onlyname.
                    If index <> 0 Then
                        strGname = Mid$(gname, 1, index - 1)
                        onlyname = strGname
                        Exit Sub
                    ElseIf index = 0 Then
                        strGname = String.Empty
                        groupindex = InStr(1, gname, pathbackslash, CompareMethod.Text)
                        ' groupindex cannot be 0 here because the name holds a "\" when it holds
                        ' no "/". A leading "\" yields an empty string, which the fallback below
                        ' replaces with the whole name.
                        strGname = Mid$(gname, 1, groupindex - 1)
                        onlyname = strGname
                    End If
                Else
                    onlyname = groupname
                End If
            End If
            ' Any empty result that reaches this point, including an empty input, falls back to
            ' the original groupname.
            If onlyname = "" Then
                onlyname = groupname
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupHolder")
        End Try
    End Sub

End Class
