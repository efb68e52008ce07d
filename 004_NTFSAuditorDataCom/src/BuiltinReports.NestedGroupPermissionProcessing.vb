' Builds permission report rows for one NTFS access rule and expands group membership into
' per-member rows. PerformPermissionProcessingForGroupChildObjs resolves the rule's account,
' rights, inheritance and allow/deny state, then routes by account kind. Users are checked through
' a domain controller cached in mdictDomainControllers and written to mstrPermissionTable with
' StoreFolderSecurity. Groups are queued in mlstPendingGroups instead, and well-known SIDs are
' written at once. GetMemberShipInformationForNestedGroups starts a group's expansion; the
' local-group helper enumerates members with NetLocalGroupGetMembers, writes rows for leaf members
' and recurses into member groups, extending a traversal path string. All paths stop early when
' CancelTextBox holds text, setting mblnStopRequested.
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.Text
Imports System.Security.AccessControl
Imports System.IO

Partial Public Class BuiltinReports




    ''' <summary>
    ''' Turns one access rule on a folder into report rows, or defers it as a pending group. The
    ''' ByRef parameters are only read here, and strApplyTo is not consulted; ApplyTo is recomputed
    ''' from the rule's flags. Any exception is logged and ends processing of this rule, so rows not
    ''' yet stored for it are lost.
    ''' </summary>
    Private Sub PerformPermissionProcessingForGroupChildObjs(ByVal eSecurity As FileSystemAccessRule, ByRef strShareName As String, ByRef strFileName As String, ByRef strFullName As String, ByRef ServerName As String, ByRef strApplyTo As String, ByVal StrDomainName As String)
        Dim Flags As String = String.Empty
        Dim strDomainAndName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strInheritedPermissions As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim strRuleSidValue As String = String.Empty
        Dim blnhasMatches As Boolean = False
        Dim ApplyTo As String = String.Empty
        Dim strShareOwner As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim strAccountType As String = String.Empty
        Dim id As ObjectType
        Dim ActualUserPermission As String = String.Empty
        Dim strObjectSIDValue As String = String.Empty
        Dim objIdentityReference As AccountObjectStatus = Nothing
        Dim strDCName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strUserPAssword As String = String.Empty
        Dim IsHasOperation As Boolean = False
        Dim objDomain As DomainDCInfo = Nothing
        Dim strOUContent As Object = Nothing
        Dim Sid As String = String.Empty
        Dim blnIsValidMatch As Boolean = False
        Try
            strServerName = ServerName
            ShowDetailedProgressTrack(mstrRootFolder, strFullName, "", False, False)
            ' The share column is taken from strShareUNCPath, not strShareName, and only its last
            ' path segment is kept.
            strShareOwner = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareOwner = Path.GetFileName(strShareOwner)
            Dim strAccountDomain As String = String.Empty
            ' TranslateAccountSid fills strDomainAndName, Flags and strAccountDomain through
            ' ByRef. Flags is compared below against "User", "Group", "Alias" and "Well Known
            ' Sid", and strAccountDomain chooses which domain resolves a user.
            TranslateAccountSid(eSecurity.IdentityReference, strServerName, strDomainAndName, Flags, strAccountDomain)
            Dim strAssLocation As String = String.Empty
            ' A user's own domain is used unless it is empty or contains EVERYONE, BUILTIN, NT
            ' AUTHORITY or the server name; the tests are case-sensitive substring matches. Every
            ' other case falls back to StrDomainName. Example: on server "FS1", account domain
            ' "SALES" gives "SALES", while "FS1" or "FS1-OLD" gives StrDomainName.
            If Flags = "User" Then
                If (Not String.IsNullOrEmpty(strAccountDomain) And Not strAccountDomain.Contains("EVERYONE") And Not strAccountDomain.Contains("BUILTIN") And Not strAccountDomain.Contains("NT AUTHORITY") And Not strAccountDomain.Contains(strServerName)) Then
                    strAssLocation = strAccountDomain.Trim
                Else
                    strAssLocation = StrDomainName
                End If
            Else
                strAssLocation = StrDomainName
            End If
            blnhasMatches = False
            ' blnhasMatches is cleared first because the call sets it through ByRef. When it
            ' returns True, the rights come back as '#'-separated parts in
            ' strInheritedPermissions; when False, the single string in strPermission is used.
            strPermission = InterpretAccessMaskBasicRights(eSecurity.FileSystemRights, blnhasMatches, strInheritedPermissions)
            If (blnhasMatches = False) Then
                ActualUserPermission = strPermission
            Else
                ' Appending the split parts drops the separators, so "A#B#" becomes "AB". Only a
                ' queued group carries this joined value; user rows below are written one per part
                ' instead.
                Dim strValues As String() = Split(strInheritedPermissions, "#")
                Dim joinedString As StringBuilder = New StringBuilder
                For Each value As String In strValues
                    joinedString = joinedString.Append(value)
                Next
                ActualUserPermission = joinedString.ToString()
            End If
            ApplyTo = GetApplyTo(eSecurity.InheritanceFlags, eSecurity.PropagationFlags, strFullName)
            If eSecurity.IsInherited = True Then
                strIsInherited = YES
            Else
                strIsInherited = NO
            End If
            If (eSecurity.AccessControlType = AccessControlType.Allow) Then
                strAccessType = ALLOW_ONLY
            Else
                strAccessType = DENY_ONLY
            End If
            ' Alias and Group are tested first, so an unresolved account with a group flag stays a
            ' group. Any other unresolved account counts as a user. If no case matches, id keeps
            ' the enum's default value and strAccountType stays empty.
            If Flags = "Alias" Or Flags = "Group" Then
                strAccountType = "Group"
                id = ObjectType.Group
            ElseIf (Flags = "User") Or strDomainAndName = UNKNOWN_ACCOUNT Then
                strAccountType = "User"
                id = ObjectType.User
            ElseIf Flags = "Well Known Sid" Then
                strAccountType = "Well Known Sid"
                id = ObjectType.WellKnownSid
            End If
            ' If CancelTextBox holds non-blank text, mblnStopRequested is set and the entry is left before anything
            ' is queued or reported.
            If Not CancelTextBox Is Nothing Then
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                    mblnStopRequested = True
                    Return
                End If
            End If
            ' Groups are not expanded here. They are queued in mlstPendingGroups together with the row data
            ' already computed for this entry.
            If (id = ObjectType.Group And Not strDomainAndName = UNKNOWN_ACCOUNT) Then
                Dim objGroupMember As GroupMemeberInfo = New GroupMemeberInfo
                objGroupMember.ServerName = ServerName
                objGroupMember.strShareName = strShareName
                objGroupMember.strFolderName = strFileName
                objGroupMember.strFolderPath = strFullName
                ' strSidValue receives the translated account name from TranslateAccountSid, not a
                ' SID string.
                objGroupMember.strSidValue = strDomainAndName
                ' The joined permission string is stored here, not the per-part list.
                objGroupMember.strPermission = ActualUserPermission.ToString
                objGroupMember.strIsInherited = strIsInherited
                objGroupMember.strApplyTo = ApplyTo
                objGroupMember.strAccountType = strAccountType
                objGroupMember.strAccessType = strAccessType
                objGroupMember.strObjectSIDValue = strObjectSIDValue
                objGroupMember.objType = id
                objGroupMember.strDomainName = StrDomainName
                mlstPendingGroups.Add(objGroupMember)
            ElseIf (id = ObjectType.User) Then
                If Not String.IsNullOrEmpty(strAssLocation) Then
                    ' The scan compares keys case-insensitively, while new keys are stored
                    ' upper-cased. Either spelling of a domain therefore finds the same entry.
                    SyncLock mdictDomainControllers
                        For Each strOU As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                            If String.Equals(strOU.Key, strAssLocation, StringComparison.InvariantCultureIgnoreCase) Then
                                objDomain = strOU.Value
                                Exit For
                            End If
                        Next
                    End SyncLock
                    ' A cached entry supplies the DC name, credentials and rights flag, so
                    ' GetDomainControllerInfo is not called again for that domain.
                    If Not IsNothing(objDomain) Then
                        strDCName = objDomain.DCName
                        strUserName = objDomain.UserName
                        strUserPAssword = objDomain.Password
                        IsHasOperation = objDomain.IsHasRights
                    Else
                        ' The lookup above held the lock only while reading, so the key is checked
                        ' again inside it. Another caller may have added the same domain since that
                        ' lookup, and Dictionary.Add throws on a duplicate key.
                        SyncLock (mdictDomainControllers)
                            ' Discovery runs while the lock is held, so every other caller needing
                            ' the cache waits for it. A failed discovery, shown by an empty DC
                            ' name, is logged but not cached, so the next user in that domain
                            ' tries discovery again.
                            GetDomainControllerInfo(strAssLocation, strOUContent, strDCName, strUserName, strUserPAssword, IsHasOperation)

                            If strDCName = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller." + "The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                            Else
                                If Not mdictDomainControllers.ContainsKey((strAssLocation).ToUpper()) Then
                                    mdictDomainControllers.Add((strAssLocation).ToUpper(), New DomainDCInfo() With {
                                               .DomainName = strAssLocation,
                                               .DCName = strDCName,
                                               .UserName = strUserName,
                                               .Password = strUserPAssword,
                                                  .IsHasRights = IsHasOperation
                                           })
                                End If
                            End If
                        End SyncLock
                    End If
                End If
                ' Without a DC name, the SID lookup and status check are skipped and
                ' strAccountType stays "User".
                If Not String.IsNullOrEmpty(strDCName) Then
                    GetSidFromAccountName(strDomainAndName, Sid, strAssLocation, strDCName, strUserName, strUserPAssword, IsHasOperation)
                    If Not String.IsNullOrEmpty(Sid) Then
                        ' With IsHasOperation True, the status object gets empty credentials;
                        ' otherwise it gets the user name and password stored for that domain.
                        If IsHasOperation = True Then
                            objIdentityReference = New AccountObjectStatus(Sid, "", "", False, Nothing, Nothing)
                        Else
                            objIdentityReference = New AccountObjectStatus(Sid, strUserName, strUserPAssword, False, Nothing, Nothing)
                        End If
                        ' The status is wrapped with Flags, so a status of "Disabled" gives "User
                        ' (Disabled)", and an empty status gives "User (Active)". The filters
                        ' below compare these exact strings.
                        strAccountType = objIdentityReference.GetAccountStatus()
                        If Not String.IsNullOrEmpty(strAccountType) Then
                            strAccountType = Flags & " (" & strAccountType & ")"
                        Else
                            strAccountType = Flags & " (Active)"
                        End If
                    End If
                End If
                ' An unresolved account is labelled with UNKNOWN_ACCOUNT itself, replacing any
                ' status built above.
                If String.Equals(strDomainAndName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                    strAccountType = strDomainAndName
                End If
                ' blnIsValidMatch is True only when a selected filter matches the formatted type.
                ' Example: DisabledAccounts True and ExpiredAccounts False; "User (Expired,
                ' Disabled)" sets it, "User (Expired)" leaves it False. With neither filter set,
                ' it keeps its initial False.
                If DisabledAccounts = True Or ExpiredAccounts = True Then
                    blnIsValidMatch = False
                    If DisabledAccounts = True Then
                        If strAccountType = "User (Disabled)" Then
                            blnIsValidMatch = True
                        ElseIf strAccountType = "User (Expired, Disabled)" Then
                            blnIsValidMatch = True
                        End If
                    End If
                    If ExpiredAccounts = True Then
                        If strAccountType = "User (Expired)" Then
                            blnIsValidMatch = True
                        ElseIf strAccountType = "User (Expired, Disabled)" Then
                            blnIsValidMatch = True
                        End If
                    End If
                End If
                ' Rows are stored only while blnIsValidMatch is False, so an account matched by a
                ' selected filter writes no row here. The share column uses strShareOwner, and the
                ' server column uses AssignedServerName rather than ServerName.
                If blnhasMatches = False Then
                    If Not blnIsValidMatch = True Then
                        StoreFolderSecurity(mstrPermissionTable, AssignedServerName, strShareOwner, strFileName, strFullName, strDomainAndName, strPermission, strIsInherited, ApplyTo, strAccountType, strAccessType, "", "Explicitly assigned", False)
                    End If
                ElseIf blnhasMatches = True Then
                    ' One row is written per non-empty part. Example: "A#B#" splits into "A", "B"
                    ' and "", giving two rows; the trailing empty part is skipped.
                    Dim strFinalPermissions As String() = Split(strInheritedPermissions, "#")
                    For Each strValue As String In strFinalPermissions
                        If Not String.IsNullOrEmpty(strValue) Then
                            If Not blnIsValidMatch = True Then
                                StoreFolderSecurity(mstrPermissionTable, AssignedServerName, strShareOwner, strFileName, strFullName, strDomainAndName, strValue, strIsInherited, ApplyTo, strAccountType, strAccessType, "", "Explicitly assigned", False)
                            End If
                        End If
                    Next
                End If
            ElseIf (id = ObjectType.WellKnownSid) Then
                ' Well-known SIDs get no status lookup and no filter. They always get a single row
                ' with strPermission, even when the rights came back as '#' parts.
                StoreFolderSecurity(mstrPermissionTable, AssignedServerName, strShareOwner, strFileName, strFullName, strDomainAndName, strPermission, strIsInherited, ApplyTo, strAccountType, strAccessType, "", "Explicitly assigned", False)
            End If
        Catch ex As Exception
            ' The log uses Err.Number and Err.Description from the legacy Err object rather than
            ' ex.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessUserAndGroupsFromAceListWithNestedGroupMembers")
        Finally
            Flags = Nothing
            strDomainAndName = Nothing
            strServerName = Nothing
            strInheritedPermissions = Nothing
            strPermission = Nothing
            strRuleSidValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts membership expansion for a group; any other objType does nothing. Domain groups go to
    ''' GetMembershipForGroupFromDCForNestedGroups and local groups to
    ''' GetLocalCustomGroupMemberhipForNestedGroups. Both receive the same row data and a fresh
    ''' TraversalGroups list, and fromGroup is not used.
    ''' </summary>
    Public Function GetMemberShipInformationForNestedGroups(ByVal objType As ObjectType, ByVal strObjectName As String, ByVal strServerName As String,
                                           ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String,
                                           ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String,
                                           ByVal AccessType As String, ByVal StrDomainName As String, Optional ByVal fromGroup As Boolean = False) As List(Of String)
        Dim strTraversalOrganization As String = String.Empty
        Dim strMembers As New List(Of String)
        Dim TraversalGroups As New List(Of String)
        Try
            If objType = ObjectType.Group Then
                ' The traversal path is built from strObjectName, prefixed with INHERITEDFRO on
                ' the branch that adds it. Nested calls extend this path with " ->" and each
                ' member group's name.
                If strTraversalOrganization.Contains(INHERITEDFRO) Then
                    strTraversalOrganization = strObjectName
                Else
                    strTraversalOrganization = INHERITEDFRO & strObjectName
                End If
                ' strObjectName is also passed as the last argument, which the local helper takes
                ' as strUserSidValue and forwards to StoreUserInfo for every member it records.
                If IsLocalGroupForMembership(strObjectName) = False Then
                    GetMembershipForGroupFromDCForNestedGroups(strObjectName, strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, strTraversalOrganization, TraversalGroups, StrDomainName, strObjectName, False)
                Else
                    'Get group memebrship from Local Machine
                    GetLocalCustomGroupMemberhipForNestedGroups(strServerName, strObjectName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, strTraversalOrganization, TraversalGroups, StrDomainName, strObjectName)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberShipInformationForNestedGroups")
        End Try
        ' Nothing is added to strMembers in this method; rows reach the report through
        ' StoreFolderSecurity in the helpers, and the list is returned as created.
        GetMemberShipInformationForNestedGroups = strMembers
    End Function

    ''' <summary>
    ''' Lists a local group's members on ServerName and writes one report row per leaf member,
    ''' labelled with the group it came from. Member groups are expanded recursively, through the
    ''' domain helper or this method, based on IsLocalGroupForMembership. TraversalGroups is handed
    ''' unchanged to every recursive call.
    ''' </summary>
    Public Sub GetLocalCustomGroupMemberhipForNestedGroups(ByVal ServerName As String, ByVal GroupName As String, ByVal ShareName As String,
                                                         ByVal ShareFolderName As String, ByVal ShareFolderPath As String,
                                                         ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String,
                                                         ByVal AccessType As String, ByVal TraversalOrder As String,
                                                         ByVal TraversalGroups As List(Of String), ByVal DomainName As String, ByVal strUserSidValue As String)
        Dim bufptr As IntPtr = New IntPtr
        Dim tmpbuf As NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2
        Dim entriesread As Integer
        Dim strAccountType As String = String.Empty
        Dim DomainandName As String = String.Empty
        Dim objIdentityReference As AccountObjectStatus = Nothing
        Dim sTATUS As Integer
        Dim Groupmemers As String = String.Empty
        Dim actDtlsString As String
        Dim totalentries, i, offset As Integer
        Dim CurrentGroup As String = String.Empty
        Dim MemberOrder As String

        Try
            ' If CancelTextBox holds non-blank text, mblnStopRequested is set and the group is not read or expanded.
            If Not CancelTextBox Is Nothing Then
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                    mblnStopRequested = True
                    Return
                End If
            End If
            ' Only the part after the first separator is kept, after '/' is turned into '\'.
            ' Example: "FS1\Admins" or "FS1/Admins" gives "Admins", and "A\B\C" gives "B". A name
            ' with no separator is used unchanged. Length 1 cannot occur once a '\' is present.
            CurrentGroup = GroupName
            CurrentGroup = CurrentGroup.Replace("/", "\")
            Dim strGroupName() As String = CurrentGroup.Split("\"c)
            If CurrentGroup.Contains("\") Then
                If Not strGroupName Is Nothing Then
                    If strGroupName.Length = 1 Then
                        CurrentGroup = strGroupName(0)
                    ElseIf strGroupName.Length > 0 Then
                        CurrentGroup = strGroupName(1)
                    End If
                End If
            End If


            ShowDetailedProgressTrack(mstrRootFolder, CurrentGroup, String.Empty, True, False)
            ' Level 2 returns LOCALGROUP_MEMBERS_INFO_2 entries; a prefmaxlen of -1 lets the API
            ' size the buffer for every entry, which is why the loops below can run to
            ' totalentries in one pass. Status 0 is success.
            sTATUS = NTFSSecurityManagementSuiteCommon.Utilities.NetLocalGroupGetMembers(ServerName, CurrentGroup, 2, bufptr, -1, totalentries, entriesread, 0)

            ' On status 5, the same call is retried only after the session check and the remote
            ' registry read both succeed. Otherwise no members are listed.
            If sTATUS = 5 Then
                If mFunctions.CheckSessionStatus(ServerName, IsInteractive) = True Then
                    If mFunctions.IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then
                        offset = 0
                        sTATUS = NTFSSecurityManagementSuiteCommon.Utilities.NetLocalGroupGetMembers(ServerName, CurrentGroup, 2, bufptr, -1, totalentries, entriesread, 0)
                        If sTATUS = 0 Then
                            ' Entries sit back to back in the returned buffer, so each is read at
                            ' bufptr plus a running offset of one structure size; ToInt64 keeps
                            ' the address arithmetic intact for 64-bit pointers.
                            For i = 0 To totalentries - 1
                                Dim newIntPtr As New IntPtr(bufptr.ToInt64 + offset)
                                tmpbuf = Marshal.PtrToStructure(newIntPtr, GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))
                                offset += Marshal.SizeOf(GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))
                                DomainandName = Marshal.PtrToStringUni(tmpbuf.DomainAndName)
                                ' SidUsage 2 marks a nested group; entries with 5 match neither
                                ' branch and are skipped. In this retry path, users are labelled
                                ' plain "User" with no account-status lookup.
                                If (tmpbuf.SidUsage <> 2) And (tmpbuf.SidUsage <> 5) Then
                                    If tmpbuf.SidUsage = 1 Then
                                        strAccountType = "User"
                                    ElseIf tmpbuf.SidUsage = 3 Then
                                        strAccountType = "WellKnownSid"
                                    End If
                                    ' Leaf rows record INHERITEDFRO plus the group being read, not
                                    ' the full TraversalOrder path.
                                    MemberOrder = INHERITEDFRO & GroupName
                                    StoreFolderSecurity(mstrPermissionTable, ServerName, ShareName, ShareFolderName, ShareFolderPath, DomainandName, Permissions, Inherited, ApplyTo, strAccountType, AccessType, "", MemberOrder, False)
                                    StoreUserInfo(ServerName, strUserSidValue, DomainandName, strAccountType, MemberOrder)
                                ElseIf (tmpbuf.SidUsage = 2) And (tmpbuf.SidUsage <> 5) Then
                                    If (Not String.IsNullOrEmpty(TraversalOrder)) Then
                                        If (Not TraversalOrder.Contains(INHERITEDFRO)) Then
                                            MemberOrder = INHERITEDFRO & TraversalOrder & " ->" & DomainandName
                                        Else
                                            MemberOrder = TraversalOrder & " ->" & DomainandName
                                        End If
                                    Else
                                        MemberOrder = INHERITEDFRO
                                        MemberOrder = MemberOrder & DomainandName
                                    End If
                                    If IsLocalGroupForMembership(DomainandName) = False Then
                                        GetMembershipForGroupFromDCForNestedGroups(DomainandName, ServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, MemberOrder, TraversalGroups, DomainName, strUserSidValue, False)
                                    Else
                                        GetLocalCustomGroupMemberhipForNestedGroups(ServerName, DomainandName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, MemberOrder, TraversalGroups, DomainName, strUserSidValue)
                                    End If
                                End If
                            Next
                        End If
                        ' In this path the buffer is freed only after the registry check passes,
                        ' whatever the retry returns.
                        NetApiBufferFree(bufptr)
                    End If
                End If

            Else
                offset = 0
                Groupmemers = String.Empty
                actDtlsString = String.Empty
                ' When status is neither 0 nor 5, no entries are read; the buffer is still passed
                ' to NetApiBufferFree below.
                If (sTATUS = 0) Then

                    For i = 0 To totalentries - 1
                        Dim newIntPtr As New IntPtr(bufptr.ToInt64 + offset)
                        tmpbuf = Marshal.PtrToStructure(newIntPtr, GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))
                        offset += Marshal.SizeOf(GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))
                        DomainandName = Marshal.PtrToStringUni(tmpbuf.DomainAndName)


                        If (tmpbuf.SidUsage <> 2) And (tmpbuf.SidUsage <> 5) Then
                            If tmpbuf.SidUsage = 1 Then
                                strAccountType = "User"
                                ' This uses the two-argument GetSidFromAccountName, and the
                                ' resulting SID lands in Groupmemers. The status check then uses
                                ' mstrDomainUserName and mstrDomainPassword unless mblnHasRights
                                ' is True, in which case empty credentials are used.
                                GetSidFromAccountName(DomainandName, Groupmemers)
                                If Not String.IsNullOrEmpty(Groupmemers) Then
                                    If mblnHasRights = True Then
                                        objIdentityReference = New AccountObjectStatus(Groupmemers, "", "", False, Nothing, Nothing)
                                    Else
                                        objIdentityReference = New AccountObjectStatus(Groupmemers, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                    End If
                                    actDtlsString = objIdentityReference.GetAccountStatus()
                                    If Not String.IsNullOrEmpty(actDtlsString) Then
                                        ' As in the per-rule path, an empty status becomes
                                        ' "(Active)", so a disabled member reads "User
                                        ' (Disabled)".
                                        strAccountType = strAccountType & " (" & actDtlsString & ")"
                                    Else
                                        strAccountType = strAccountType & " (Active)"
                                    End If
                                End If

                            ElseIf tmpbuf.SidUsage = 3 Then
                                strAccountType = "WellKnownSid"
                            End If
                            MemberOrder = INHERITEDFRO & GroupName
                            ' Leaf members inherit the parent rule's permission, inheritance,
                            ' apply-to and access type unchanged; only the account and source
                            ' label differ.
                            StoreFolderSecurity(mstrPermissionTable, ServerName, ShareName, ShareFolderName, ShareFolderPath, DomainandName, Permissions, Inherited, ApplyTo, strAccountType, AccessType, "", MemberOrder, False)

                            ' StoreUserInfo receives strUserSidValue, the value passed down from
                            ' the top-level call, alongside the member's name and type.
                            StoreUserInfo(ServerName, strUserSidValue, DomainandName, strAccountType, MemberOrder)

                        ElseIf (tmpbuf.SidUsage = 2) And (tmpbuf.SidUsage <> 5) Then
                            If (Not String.IsNullOrEmpty(TraversalOrder)) Then
                                If (Not TraversalOrder.Contains(INHERITEDFRO)) Then
                                    MemberOrder = INHERITEDFRO & TraversalOrder & " ->" & DomainandName
                                Else
                                    MemberOrder = TraversalOrder & " ->" & DomainandName
                                End If
                            Else
                                MemberOrder = INHERITEDFRO
                                MemberOrder = MemberOrder & DomainandName
                            End If
                            If IsLocalGroupForMembership(DomainandName) = False Then
                                ' Recursion passes the extended MemberOrder as the next
                                ' TraversalOrder and keeps strUserSidValue the same at every
                                ' depth.
                                GetMembershipForGroupFromDCForNestedGroups(DomainandName, ServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, MemberOrder, TraversalGroups, DomainName, strUserSidValue, False)
                            Else
                                GetLocalCustomGroupMemberhipForNestedGroups(ServerName, DomainandName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, MemberOrder, TraversalGroups, DomainName, strUserSidValue)
                            End If
                        End If
                    Next


                End If
                ' The buffer is freed after all entries are read, because DomainAndName points
                ' into it and is copied with PtrToStringUni before this call.
                NetApiBufferFree(bufptr)
            End If
        Catch ex As Exception
            ' Errors are logged and end this group's expansion, but rows already stored and
            ' recursive calls already finished remain in the report.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetLocalCustomGroupMemberhipForNestedGroups")
        End Try


    End Sub


End Class
