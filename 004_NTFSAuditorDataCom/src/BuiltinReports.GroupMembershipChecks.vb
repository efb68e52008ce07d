' Decides whether a user belongs to a group, covering local machine groups through the WinNT
' provider and domain groups through LDAP bindings, and also cleans up '#'-separated NTFS
' permission lists. GetMembershipForLocalGroups and GetUserMembershipFromDCgroups are the entry
' points: each first tries a direct "ismember" call (or a primary-group token match) and then
' hands off to GetDCgroupMembership, which lists a group's members and calls back into both entry
' points for each nested group. The recursion shares one traversal string passed ByRef, which
' collects the chain of groups that led to a hit. Every directory bind depends on
' IsUserHasRightsToConnectToDCusingImpersonation, which stays False until HasRights succeeds.
' While it is False, binds use StrNewUser/StrNewPwd instead of the process identity. The
' permission helpers expand "Full Control", remove duplicates, and subtract parent rights from
' inherited ones.
Imports System.DirectoryServices
Imports System.Text
Imports CommonUtilities.Utility

Partial Public Class BuiltinReports

#Region " Private Members "
    ''' <summary>
    ''' Alternate account name, paired with StrNewPwd, passed to DirectoryEntry whenever the
    ''' impersonation flag is False.
    ''' </summary>
    Dim StrNewUser As String
    Dim StrNewPwd As String
    ''' <summary>
    ''' When True, GetMembershipForLocalGroups, GetUserMembershipFromDCgroups and
    ''' GetDCgroupMembership skip all directory queries and report no membership.
    ''' </summary>
    Dim bolIsDCUnavailable As Boolean
    ''' <summary>
    ''' Only tested for Nothing, as one of the conditions that let GetUserMembershipFromDCgroups
    ''' continue.
    ''' </summary>
    Dim m_connMngr As NTFSSecurityManagementSuiteCommon.ConnectionManager
    ''' <summary>
    ''' Set by HasRights: True means binds use the current process identity, False means they use
    ''' StrNewUser/StrNewPwd.
    ''' </summary>
    Dim IsUserHasRightsToConnectToDCusingImpersonation As Boolean
#End Region

    ''' <summary>
    ''' checks if the passed user is a member of local groups
    ''' </summary>
    ''' <param name="strtraversedpath">keeps track of group traversal path to be displayed </param>
    Public Function GetMembershipForLocalGroups(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        ' GroupPath is modified in place, so the caller sees it without any "BUILTIN/" text. A
        ' membership found here returns at once; otherwise the search continues into nested groups
        ' through GetDCgroupMembership.
        Const ADsPath As String = "WinNT://"
        Dim objGroupEntry As DirectoryEntry
        Dim result As Object
        Dim bolIsMember As Boolean = False
        Dim GroupHolder As String
        Dim strTemppath As String = String.Empty
        Dim strUserAdsPath As String
        Try

            If Not bolIsDCUnavailable Then
                Dim strtemp As String
                strTemppath = GroupPath
                GroupPath = GroupPath.Replace("BUILTIN/", "")
                If Not IsFormattedPath(GroupPath, AssignedServerName) Then
                    objGroupEntry = New DirectoryEntry(ADsPath & AssignedServerName & "/" & GroupPath) 'create a reference to the Windows NT local computer
                    strtemp = AssignedServerName & "/" & GroupPath
                Else
                    objGroupEntry = New DirectoryEntry(ADsPath & GroupPath) 'create a reference to the Windows NT local computer
                    strtemp = GroupPath
                End If

                ' Only objects whose schema class is Group are checked; any other class leaves the
                ' result False.
                If objGroupEntry.SchemaClassName = "Group" Then
                    strUserAdsPath = ADsPath & userpath
                    ' Machine-local accounts go through CheckLocalMemberShip with a bare account
                    ' name, while domain accounts use ADSI's ismember with a full WinNT path.
                    If IslocalMachineuser(userpath) Then
                        Dim MachineUserPath As String
                        MachineUserPath = userpath
                        MachineUserPath = RemoveFirstOccurence(MachineUserPath, AssignedServerName, "")

                        ' Leftover separators are removed, so with RemoveFirstOccurence taking out
                        ' SRV, "SRV/alice" ends up as "alice".
                        MachineUserPath = MachineUserPath.Replace("/", "")
                        MachineUserPath = MachineUserPath.Replace("\", "")

                        result = CheckLocalMemberShip(AssignedServerName, MachineUserPath, GroupPath)
                    Else
                        result = objGroupEntry.Invoke("ismember", New Object() {strUserAdsPath})
                    End If

                    ' result is a late-bound Object, so this compares whatever ismember or
                    ' CheckLocalMemberShip returned against True.
                    If result = True Then
                        bolIsMember = True
                        Return bolIsMember
                    ElseIf GetDCgroupMembership(strtemp, userpath, strtraversedpath) Then
                        bolIsMember = True
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any failure, including a bind to a missing group, is logged and leaves the result
            ' False unless a hit was already recorded.
            WriteToLog(Err.Number, Err.Description,
                       "Built-in Reports", "GetMembershipForLocalGroups")
        End Try
        Return bolIsMember
    End Function

#Region " USER MEMBERSHIP IN LOCAL GROUP "

    ''' <summary>
    '''  checks if the passed user is a member of DC groups
    ''' </summary>
    ''' <param name="dctraversedpath">keeps track of group traversal path to be displayed</param>
    ''' <remarks>Traverse only that domain controller which is a member of groupname's hierarchy</remarks>
    Public Function GetUserMembershipFromDCgroups(ByRef GroupPath1 As String, ByVal userpath As String, ByRef dctraversedpath As String) As Boolean

        Dim GroupHolder As String = String.Empty
        Dim bolIsMember As Boolean = False
        Dim strGroupPath As String = String.Empty
        Dim objUserEntry As DirectoryEntry
        Dim arstemp As String = String.Empty
        Dim UserHolder As String = String.Empty
        Dim ntype As Integer = 0
        Dim memberResult As Object
        Dim groupTraversedPath As String
        Dim lngGroupToken As Integer = 0
        Dim lngUserToken As Integer = 0
        Dim lstMembers As New List(Of String)
        Try
            ' Work continues only if a connection manager exists, the run is interactive
            ' (IsInteractive not "N"), or HasRights succeeded. Otherwise the function logs and
            ' returns its default False.
            If (Not m_connMngr Is Nothing OrElse Not IsInteractive = "N") OrElse IsUserHasRightsToConnectToDCusingImpersonation Then
            Else
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
                Exit Function
            End If
            ' The group name is resolved to an ADsPath in strGroupPath. An empty result ends the
            ' check with False.
            GetUserADsPath(GroupPath1, strGroupPath)

            If Not bolIsDCUnavailable Then
                If Not String.IsNullOrEmpty(strGroupPath) Then
                    GetUserADsPath(userpath, UserHolder)
                    If Not String.IsNullOrEmpty(UserHolder) Then
                        ' AD keeps a user's primary group out of the member list, so a user's
                        ' primarygroupid is matched against the group's primarygrouptoken instead.
                        GetGroupTokenFrompath(strGroupPath, lngGroupToken)
                        GetUserTokenFormPath(UserHolder, lngUserToken)

                        ' A match needs both values equal and non-zero. Example: token 1105 with
                        ' primarygroupid 1105 is a member; 0 and 1105 falls through; both 0 is
                        ' skipped.
                        If Not (lngGroupToken = 0 And lngUserToken = 0) Then
                            If lngGroupToken = lngUserToken Then
                                bolIsMember = True
                                Return bolIsMember
                            End If
                        End If
                        GetGroupTypeFromPath(strGroupPath, ntype)

                        ' A grouptype of exactly 2 skips both the ismember call and the nested
                        ' search, so the result stays False.
                        If Not ntype = 2 Then

                            If IsUserHasRightsToConnectToDCusingImpersonation = True Then
                                objUserEntry = New DirectoryEntry(strGroupPath)
                            Else
                                objUserEntry = New DirectoryEntry(strGroupPath, StrNewUser, StrNewPwd)
                            End If

                            ' ismember is invoked on the group entry with the user's resolved
                            ' ADsPath.
                            memberResult = objUserEntry.Invoke("ismember", New Object() {UserHolder})
                            If memberResult = True Then
                                bolIsMember = True
                                Return bolIsMember
                            Else
                                ' When there is no direct membership, the search falls back to
                                ' nested groups, passing the traversal path and the still-empty
                                ' lstMembers list.
                                bolIsMember = GetDCgroupMembership(strGroupPath, UserHolder, dctraversedpath, lstMembers)
                                If bolIsMember Then
                                    Return bolIsMember
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors from binding or from Invoke are logged, and the current bolIsMember value
            ' (normally False) is returned.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserMembershipFromDCgroups")
        Finally

        End Try
        Return bolIsMember
    End Function
#End Region

#Region " GENERAL FUNCTIONS "

    ''' <summary>
    ''' checks if builtin reports has rights to query the domain
    ''' </summary>
    Public Function HasRights(Optional ByVal strDCName As String = "") As Boolean
        Dim obj As DirectoryEntry
        Dim bolIsOK As Boolean = False
        Dim tempguid As String = String.Empty
        Try

            ' An explicit DC name takes priority. An empty or missing one falls back to
            ' AssignedDomainController.
            If Not mGlob.ISEmpty(strDCName) Then
                obj = New DirectoryEntry("LDAP://" & strDCName)
            Else
                obj = New DirectoryEntry("LDAP://" & AssignedDomainController)
            End If
            ' DirectoryEntry binds lazily, so reading Guid is what forces the real connection and
            ' raises an error when access is denied.
            tempguid = obj.Guid.ToString
            bolIsOK = True
            ' Success switches every later bind in this class to the current process identity.
            IsUserHasRightsToConnectToDCusingImpersonation = True
        Catch ex As Exception
            bolIsOK = False
            ' Failure makes later binds pass StrNewUser/StrNewPwd explicitly.
            IsUserHasRightsToConnectToDCusingImpersonation = False
            WriteToLog(Err.Number, ex.Message + " DC: " + AssignedDomainController, "Built-in Reports", "HasRights")
        Finally
            obj = Nothing
        End Try

        Return bolIsOK

    End Function

    ''' <summary>
    ''' Gets the name of the Group Token from path.
    ''' </summary>
    ''' <param name="Path">The Path.</param>
    ''' <param name="lngGroupToken">The group token identifier.</param>
    Public Sub GetGroupTokenFrompath(ByVal path As String, ByRef lngGroupToken As Integer)

        Try
            Dim objEntry As DirectoryEntry
            ' The same impersonation switch as the other binds: use the process identity, or the
            ' stored alternate credentials.
            If IsUserHasRightsToConnectToDCusingImpersonation Then
                objEntry = New DirectoryEntry(path)

            Else
                objEntry = New DirectoryEntry(path, StrNewUser, StrNewPwd)

            End If
            Dim iTemp As Integer

            ' Reset before any query, so a failed bind or a missing property leaves the token at
            ' 0.
            lngGroupToken = 0

            If Not objEntry Is Nothing Then
                ' RefreshCache loads only the constructed primarygrouptoken attribute, which a
                ' plain property read does not return.
                objEntry.RefreshCache(New String(0) {"primarygrouptoken"})
                iTemp = 0
                ' The loop keeps the last value. With one value it is the token; with none the
                ' token stays 0.
                For Each iTemp In objEntry.Properties("primarygrouptoken")
                    lngGroupToken = iTemp
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTokenFromPath")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Gets the name of the Group Token from path.
    ''' </summary>
    ''' <param name="lngGroupToken">The group token identifier.</param>
    Public Sub GetUserTokenFormPath(ByVal userpath As String, ByRef lngGroupToken As Integer)

        Try
            ' An empty path returns 0 without binding, which the callers' non-zero test treats as
            ' "no token".
            lngGroupToken = 0
            If userpath <> "" Then
                Dim objUserEntry As DirectoryEntry
                If IsUserHasRightsToConnectToDCusingImpersonation Then

                    objUserEntry = New DirectoryEntry(userpath)
                Else
                    objUserEntry = New DirectoryEntry(userpath, StrNewUser, StrNewPwd)
                End If

                Dim iTemp As Integer

                If Not objUserEntry Is Nothing Then
                    ' primarygroupid on a user corresponds to primarygrouptoken on its primary
                    ' group, which is why the callers compare the two.
                    objUserEntry.RefreshCache(New String(0) {"primarygroupid"})
                    For Each iTemp In objUserEntry.Properties("primarygroupid")
                        lngGroupToken = iTemp
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserTokenFromPath")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether the given group is member of Domain controller group's hierarchy
    ''' </summary>
    ''' <param name="retDomainName">returns the Name of the domain on which group is a member</param>
    ''' <returns>Returns True if group is a member of Domain controller group's hierarchy</returns>
    Private Function BindToDomainControllerPath(ByRef strGroupName As String, ByVal strUserName As String, ByRef retDomainName As String) As Boolean
        ' Returns True on a primary-group token match or a direct ismember hit. retDomainName
        ' receives the Name of the group entry that was bound.
        Dim lngGroupToken As Integer
        Dim bolIsMember As Boolean = False
        Dim lngUserToken As Integer
        Dim objEntry As DirectoryEntry
        Dim strGroupHolder As String = String.Empty
        Dim dUsers As Object
        Dim objTokenEntry As DirectoryEntry
        Dim oTempObj As DirectoryEntry
        Dim strDCPath As String
        Try
            strGroupHolder = strGroupName
            strDCPath = strUserName

            GetGroupTokenFrompath(strGroupHolder, lngGroupToken)
            GetUserTokenFormPath(strDCPath, lngUserToken)

            ' Same rule as GetUserMembershipFromDCgroups: both tokens must be non-zero and equal.
            If Not (lngGroupToken = 0 And lngUserToken = 0) Then
                If lngGroupToken = lngUserToken Then
                    bolIsMember = True
                    If IsUserHasRightsToConnectToDCusingImpersonation Then
                        objTokenEntry = New DirectoryEntry(strGroupHolder)
                    Else
                        objTokenEntry = New DirectoryEntry(strGroupHolder, StrNewUser, StrNewPwd)
                    End If
                    retDomainName = objTokenEntry.Name
                    Return bolIsMember
                End If
            End If

            If Not ContainsText(strGroupHolder, AssignedDomainController) Then
                strGroupHolder = AssignedDomainController & "/" & strGroupHolder
            End If

            If Not ContainsText(strGroupHolder, "LDAP://") Then
                strGroupHolder = "LDAP://" & strGroupHolder
            End If

            If IsUserHasRightsToConnectToDCusingImpersonation Then

                objEntry = New DirectoryEntry(strGroupHolder)

            Else
                objEntry = New DirectoryEntry(strGroupHolder, StrNewUser, StrNewPwd)

            End If

            ' Reading Name forces the bind, so an unreachable group raises an error here, before
            ' ismember is attempted.
            retDomainName = objEntry.Name

            If IsUserHasRightsToConnectToDCusingImpersonation Then
                oTempObj = New DirectoryEntry(strGroupHolder)
            Else
                oTempObj = New DirectoryEntry(strGroupHolder, StrNewUser, StrNewPwd)
            End If
            ' strDCPath is the caller's user path, passed to ismember unchanged.
            dUsers = oTempObj.Invoke("ismember", New Object() {strDCPath})

            If dUsers = True Then
                bolIsMember = True
                Return bolIsMember
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "BindToDomainControllerPath")
        Finally
            ' Clearing these locals has no effect on the returned value.
            strGroupHolder = Nothing
            strDCPath = Nothing
            dUsers = Nothing
        End Try

        Return bolIsMember

    End Function

    ''' <summary>
    ''' Returns True when the prefix that GetGroupHolder extracts from strPath equals
    ''' strPathToAttach. Both are upper-cased, so "srv/Users" with "SRV" counts as formatted. On
    ''' error the result is False.
    ''' </summary>
    Private Function IsFormattedPath(ByRef strPath As String, ByRef strPathToAttach As String) As Boolean
        Dim strGroupHolder As String
        Dim strHolder As String
        Dim strTemphold As String
        Dim bolIsFormatted As Boolean = False
        Try
            strTemphold = String.Empty
            strGroupHolder = strPath
            strHolder = strPathToAttach
            strGroupHolder = strGroupHolder.ToUpper
            strHolder = strHolder.ToUpper

            ' strTemphold is derived from the already upper-cased path, so the comparison is
            ' case-insensitive.
            GetGroupHolder(strGroupHolder, strTemphold)
            If strTemphold = strHolder Then
                bolIsFormatted = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPath")
        Finally
            strHolder = Nothing
            strGroupHolder = Nothing
        End Try

        Return bolIsFormatted
    End Function


    ''' <summary>
    ''' Same bind and RefreshCache pattern as GetGroupTokenFrompath, but it reads grouptype. The
    ''' ByRef output therefore holds the group type, or 0 when the value is unavailable.
    ''' </summary>
    Public Sub GetGroupTypeFromPath(ByVal path As String, ByRef lngGroupToken As Integer)

        Try
            Dim objEntry As DirectoryEntry
            If IsUserHasRightsToConnectToDCusingImpersonation Then
                objEntry = New DirectoryEntry(path)

            Else
                objEntry = New DirectoryEntry(path, StrNewUser, StrNewPwd)

            End If
            Dim iTemp As Integer

            lngGroupToken = 0

            If Not objEntry Is Nothing Then
                objEntry.RefreshCache(New String(0) {"grouptype"})
                iTemp = 0
                For Each iTemp In objEntry.Properties("grouptype")
                    lngGroupToken = iTemp
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTypeFromPath")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Lists a local group's members and checks each member group for the user. Unlike
    ''' GetDCgroupMembership, it appends every member group visited to the traversal path, not only
    ''' the chain that succeeded.
    ''' </summary>
    Private Function CheckingDCGroupsMembership(ByVal Groupname As String,
                                   ByVal UserPath As String,
                                   ByRef grouptraversedpath As String) As Boolean
        Const ADspath As String = "WinNT://"
        Dim objEntry As DirectoryEntry
        Dim objMembers As Object
        Dim member As Object
        Dim bolIsMember As Boolean = False
        Dim strGroupname As String = String.Empty
        Dim temppath As String = String.Empty
        ' With On Error Resume Next, a failed bind or Invoke skips that statement. For example, a
        ' failed "members" call leaves objMembers Nothing, and the function returns False.
        On Error Resume Next

        ' Unformatted names are reduced by GetGroupName before the server prefix is added.
        ' Formatted names are bound directly.
        If Not IsFormattedPath(Groupname, AssignedServerName) Then
            GetGroupName(Groupname, strGroupname)
            objEntry = New DirectoryEntry(ADspath & AssignedServerName & "/" & strGroupname)
        Else
            objEntry = New DirectoryEntry(ADspath & Groupname)
        End If
        ' "members" returns the raw ADSI member collection. Each item is wrapped in a
        ' DirectoryEntry so its schema class and path can be read.
        objMembers = objEntry.Invoke("members")
        If Not objMembers Is Nothing Then
            For Each member In objMembers
                Dim objtempentry As New DirectoryEntry(member)
                ' Only nested groups are examined; user members are skipped, because the direct
                ' ismember call on the outer group already covers them.
                If objtempentry.SchemaClassName = "Group" Then
                    Dim TempGroupHolder As String = String.Empty
                    TempGroupHolder = objtempentry.Path
                    TempGroupHolder = Trim(TempGroupHolder.Replace(ADspath, ""))
                    grouptraversedpath += "->" & objtempentry.Name
                    If IsLocalGroup(TempGroupHolder) Then
                        UserPath = Trim(UserPath.Replace(ADspath, ""))
                        temppath = ADspath & UserPath
                        temppath = temppath.Replace("\", "/")
                        Dim result As Object = objtempentry.Invoke("Ismember", New Object() {temppath})
                        If result = True Then
                            bolIsMember = True
                            Exit For
                        Else
                            Dim BuiltInGrouppath As String = String.Empty
                            BuiltInGrouppath = objtempentry.Path
                            BuiltInGrouppath = Trim(BuiltInGrouppath.Replace(ADspath, ""))
                            If IsLocalGroup(BuiltInGrouppath) Then
                                If GetMembershipForLocalGroups(BuiltInGrouppath, UserPath, grouptraversedpath) Then
                                    bolIsMember = True
                                    Exit For
                                End If
                            Else
                                ' Domain groups are handed to GetUserMembershipFromDCgroups in
                                ' backslash form, for example "DOM/Admins" becomes "DOM\Admins".
                                BuiltInGrouppath = BuiltInGrouppath.Replace("/", "\")
                                UserPath = UserPath.Replace("/", "\")
                                bolIsMember = GetUserMembershipFromDCgroups(BuiltInGrouppath, UserPath, grouptraversedpath)
                                If bolIsMember Then
                                    Exit For
                                End If
                            End If

                        End If
                    Else
                        TempGroupHolder = TempGroupHolder.Replace("/", "\")
                        UserPath = UserPath.Replace("/", "\")
                        bolIsMember = GetUserMembershipFromDCgroups(TempGroupHolder, UserPath, grouptraversedpath)
                        If bolIsMember Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        Return bolIsMember

    End Function

    ''' <summary>
    ''' Searches the members of a WinNT group for nested groups that contain the user, recursing
    ''' through GetMembershipForLocalGroups for local groups and GetUserMembershipFromDCgroups for
    ''' domain groups. It stops at the first hit.
    ''' </summary>
    Private Function GetDCgroupMembership(ByVal Groupname As String, ByVal UserPath As String, ByRef grouptraversedpath As String) As Boolean
        Const ADspath As String = "WinNT://"
        Dim objEntry As DirectoryEntry
        Dim objMembers As Object
        Dim bolIsMember As Boolean = False
        Dim strGroupname As String
        ' Errors are suppressed statement by statement. An unreachable group or a failed "members"
        ' call simply yields False.
        On Error Resume Next
        If Not bolIsDCUnavailable Then
            If Not IsFormattedPath(Groupname, AssignedServerName) Then
                objEntry = New DirectoryEntry(ADspath & AssignedServerName & "/" & Groupname)
            Else
                objEntry = New DirectoryEntry(ADspath & Groupname)
            End If
            objMembers = objEntry.Invoke("members")
            If Not objMembers Is Nothing Then
                For Each member In objMembers
                    Dim objtempentry As New DirectoryEntry(member)
                    If objtempentry.SchemaClassName = "Group" Then
                        Dim TempGroupHolder As String = String.Empty
                        TempGroupHolder = objtempentry.Path
                        TempGroupHolder = Trim(TempGroupHolder.Replace(ADspath, ""))
                        ' Local and BUILTIN member groups are checked with WinNT calls. Domain
                        ' member groups take the LDAP route in the Else branch.
                        If IsLocalGroup(TempGroupHolder) Then
                            UserPath = Trim(UserPath.Replace(ADspath, ""))
                            Dim temppath As String
                            temppath = ADspath & UserPath
                            temppath = temppath.Replace("\", "/")
                            Dim result As Object
                            ' A machine-local user is checked through CheckLocalMemberShip against
                            ' the nested group's path. Other users get an ismember call with a
                            ' slash-form WinNT path.
                            If Not IslocalMachineuser(UserPath) Then
                                result = objtempentry.Invoke("Ismember", New Object() {temppath})
                            Else
                                result = CheckLocalMemberShip(AssignedServerName, UserPath, TempGroupHolder)

                            End If
                            If result = True Then
                                bolIsMember = True
                                ' The nested group's name is appended only on a hit, so the
                                ' traversal path shows the chain that actually contains the user.
                                grouptraversedpath += "->" & objtempentry.Name
                                Exit For
                            Else
                                Dim BuiltInGrouppath As String = String.Empty
                                BuiltInGrouppath = objtempentry.Path
                                BuiltInGrouppath = Trim(BuiltInGrouppath.Replace(ADspath, ""))
                                If IsLocalGroup(BuiltInGrouppath) Then
                                    If GetMembershipForLocalGroups(BuiltInGrouppath, UserPath, grouptraversedpath) Then
                                        bolIsMember = True
                                        Exit For
                                    End If
                                Else
                                    BuiltInGrouppath = BuiltInGrouppath.Replace("/", "\")
                                    ' UserPath is rewritten in place, so later loop iterations
                                    ' receive the backslash form.
                                    UserPath = UserPath.Replace("/", "\")
                                    bolIsMember = GetUserMembershipFromDCgroups(BuiltInGrouppath, UserPath, grouptraversedpath)
                                    If bolIsMember Then
                                        Exit For
                                    End If
                                End If

                            End If
                        Else
                            TempGroupHolder = TempGroupHolder.Replace("/", "\")
                            UserPath = UserPath.Replace("/", "\")
                            ' The path is saved before descending so that a failed branch can be
                            ' undone. For example, "Admins" grows to "Admins->DOM\Ops" during the
                            ' search and returns to "Admins" if DOM\Ops does not contain the user.
                            Dim strPrevTraversedPath As String = grouptraversedpath
                            grouptraversedpath += "->" & TempGroupHolder
                            bolIsMember = GetUserMembershipFromDCgroups(TempGroupHolder, UserPath, grouptraversedpath)
                            If bolIsMember Then
                                Exit For
                            Else
                                grouptraversedpath = strPrevTraversedPath
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return bolIsMember
    End Function

    ''' <summary>
    ''' Classifies a user by the prefix GetGroupHolder extracts. If it matches the domain, the user
    ''' is not local; if it matches the server, the user is local; anything else, or an error, gives
    ''' False. The domain is tested first, so a domain with the same name as the server counts as
    ''' domain.
    ''' </summary>
    Public Function IslocalMachineuser(ByRef strUserName As String) As Boolean
        Dim bolIsLocal As Boolean = False
        Dim strUserHolder, strUserDomain, strMachineName As String
        Dim strTemphold As String = String.Empty
        strUserDomain = String.Empty
        strMachineName = String.Empty
        strTemphold = String.Empty
        Try
            strUserHolder = strUserName

            strUserHolder = strUserHolder.ToUpper

            strUserDomain = AssignedDomainName
            strUserDomain = strUserDomain.ToUpper

            strMachineName = AssignedServerName
            strMachineName = strMachineName.ToUpper

            GetGroupHolder(strUserHolder, strTemphold)

            ' All three values are upper-cased, so "srv/alice" matches server SRV.
            If strTemphold = strUserDomain Then
                bolIsLocal = False
            ElseIf strTemphold = strMachineName Then
                bolIsLocal = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUser")
        Finally
            strUserHolder = Nothing
            strUserDomain = Nothing
            strMachineName = Nothing
        End Try

        Return bolIsLocal
    End Function

    ''' <summary>
    ''' Checks whether the given group is local group of Server
    ''' </summary>
    ''' <returns>Returns True if group is a local group of server</returns>
    Public Function IsLocalGroup(ByRef strGroupName As String) As Boolean
        ' Like IslocalMachineuser, but a BUILTIN prefix also counts as local. For example,
        ' prefixes BUILTIN or the server name give True, the domain name gives False, and anything
        ' else gives False.
        Dim bolIsLocal As Boolean = False
        Dim strGroupHolder, strDomainName As String
        Dim strTemphold As String = String.Empty
        strDomainName = String.Empty
        Dim strMachineName As String = String.Empty
        strTemphold = String.Empty
        Try

            strGroupHolder = strGroupName
            strGroupHolder = strGroupHolder.ToUpper

            strDomainName = AssignedDomainName
            strDomainName = strDomainName.ToUpper

            strMachineName = AssignedServerName
            strMachineName = strMachineName.ToUpper
            GetGroupHolder(strGroupHolder, strTemphold)

            If strTemphold = strDomainName Then
                bolIsLocal = False
            ElseIf strTemphold = "BUILTIN" Then
                bolIsLocal = True
            ElseIf strTemphold = strMachineName Then
                bolIsLocal = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroup")
        Finally

            strGroupHolder = Nothing
            strMachineName = Nothing
            strDomainName = Nothing
        End Try

        Return bolIsLocal
    End Function

    ''' <summary>
    ''' Remove repeated permissions from the string for given inherited folder
    ''' </summary>
    ''' <param name="strPermission">list of permissions</param>
    Private Function RemoveRepeatedPermissionsFromString(ByRef strPermission As String) As String
        ' Splits on "#", keeps the first occurrence of each entry in order, and rejoins them. For
        ' example, "Read#Write#Read#" splits into Read, Write, Read and an empty entry, and comes
        ' back as "Read#Write#".
        Dim sbPermission As New StringBuilder
        Dim strSplit As String = "^"
        Dim strSplit2 As String = "#"
        Dim RegListKeys As New List(Of String)
        Dim itr As Integer
        Dim result As String = String.Empty
        Dim splitarray As String()
        Try
            splitarray = Split(strPermission, strSplit2)
            For itr = 0 To splitarray.Length - 1
                ' List.Contains makes this quadratic, which is acceptable for the short rights
                ' lists it handles.
                If Not RegListKeys.Contains(splitarray(itr)) Then
                    RegListKeys.Add(splitarray(itr))
                End If
            Next
            For Each record As String In RegListKeys
                ' An empty entry is appended without a separator, so a trailing "#" in the input
                ' does not produce "##".
                If Not record = "" Then
                    sbPermission.Append(record).Append(strSplit2)
                Else
                    sbPermission.Append(record)
                End If
            Next
            result = sbPermission.ToString
            RegListKeys.Clear()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionsFromString")
        Finally
            RegListKeys = Nothing
            sbPermission = Nothing
            splitarray = Nothing
            strSplit = Nothing
            strSplit2 = Nothing
        End Try
        ' Returns String.Empty if splitting or rebuilding fails.
        Return result
    End Function

    ''' <summary>
    ''' Remove repeated permissions from the parent path
    ''' </summary>
    ''' <param name="strInheritPermission">list of permissions from inherited value</param>
    ''' <param name="strParentPermission">list of permissions from parent </param>
    Private Sub InterSectGrouprights(ByVal strInheritPermission As String, ByVal strParentPermission As String, ByRef strFinalPermission As String)
        ' Produces the inherited rights that the parent does not already grant, each followed by
        ' "#". For example, inherited "Read Attributes#Delete#" with parent "Delete#" gives "Read
        ' Attributes#". An empty parent list lets every inherited right through.
        Dim inheritrightsList As New List(Of String)
        Dim ParentpermissionList As New List(Of String)
        Dim strinherit As String() = Nothing
        Dim strparent As String() = Nothing

        Dim tempstr As String = String.Empty
        Try
            strFinalPermission = ""
            ' Lists the 13 individual rights joined by "#", which GetFullControlRights uses to
            ' expand a "Full Control" entry.
            tempstr = "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#" _
                          & "Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#" _
                            & "Take Ownership#"

            strinherit = Split(strInheritPermission, "#")
            strparent = Split(strParentPermission, "#")
            Dim temp As String
            For Each temp In strinherit
                If temp = "Full Control" Then
                    GetFullControlRights(tempstr, inheritrightsList)
                    ' Setting temp to Nothing keeps the literal "Full Control" out of the list
                    ' once its parts have been added.
                    temp = Nothing
                End If
                ' In VB, a string compared with Nothing equals "", so this also drops the empty
                ' entry left by a trailing "#".
                If Not inheritrightsList.Contains(temp) And Not temp = Nothing Then
                    inheritrightsList.Add(temp)
                End If
            Next
            ' Removes any duplicates introduced by the Full Control expansion, since the Contains
            ' test above only guards the entries added in the loop.
            RemoveRepeatedPermissionFromList(inheritrightsList)
            Dim strtemp As String
            For Each strtemp In strparent
                If strtemp = "Full Control" Then
                    GetFullControlRights(tempstr, ParentpermissionList)
                    strtemp = Nothing
                End If
                If Not ParentpermissionList.Contains(strtemp) And Not strtemp = Nothing Then
                    ParentpermissionList.Add(strtemp)
                End If
            Next
            RemoveRepeatedPermissionFromList(ParentpermissionList)
            For Each strRight As String In inheritrightsList
                ' When the parent has no rights, every inherited right is kept. Otherwise, only
                ' rights the parent lacks are kept.
                If ParentpermissionList.Count > 0 Then
                    If Not ParentpermissionList.Contains(strRight) Then
                        strFinalPermission += strRight + "#"
                    End If
                Else
                    strFinalPermission += strRight + "#"
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterSectGrouprights")
        Finally
            inheritrightsList = Nothing
            ParentpermissionList = Nothing
            strinherit = Nothing
            strparent = Nothing
            tempstr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Remove repeated permissions from the given list
    ''' </summary>
    ''' <param name="lstPermissions">list of permissions</param>
    Private Sub RemoveRepeatedPermissionFromList(ByRef lstPermissions As List(Of String))
        ' The caller's list is cleared and its variable is then pointed at a new, duplicate-free
        ' list in first-seen order. ByRef is needed so the caller sees the replacement.
        Dim lstUnique As New List(Of String)
        Dim strRight As String
        Try
            For Each strRight In lstPermissions
                If Not lstUnique.Contains(strRight) Then
                    lstUnique.Add(strRight)
                End If
            Next
            ' The old list object is emptied, so any other reference to it also sees it cleared.
            lstPermissions.Clear()
            lstPermissions = lstUnique
            lstUnique = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveRepeatedPermissionFromList")
        End Try
    End Sub

#End Region

End Class
