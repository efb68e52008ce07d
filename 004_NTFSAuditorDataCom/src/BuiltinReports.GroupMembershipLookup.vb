' Collects group memberships for accounts and groups and returns them as de-duplicated name lists,
' read either from a machine through Win32 network management calls or from Active Directory over
' LDAP. Local lookups read a native buffer of fixed-size records by offset and hand it back with
' NetApiBufferFree. On access denied, they call again only after session and registry checks pass.
' Directory lookups take the text before the first backslash as the domain, store its domain
' controller in the shared AssignedDomainController, and bind each memberof distinguished name
' through it, using current credentials when mblnHasRights is set and stored domain credentials
' otherwise. A recursive walk follows nested groups with a shared visited list and a path string,
' and errors are logged through WriteToLog instead of raised, so callers get whatever was
' collected before a failure.
Imports System.Threading.Tasks.Dataflow
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon
Partial Public Class BuiltinReports

#Region "Variables"

#End Region

#Region "Builtin Members"

    ''' <summary>
    ''' Returns the local groups strUserName belongs to on strServername, read through
    ''' NetUserGetLocalGroups at level 0; the list is empty when the call returns a non-zero code or
    ''' throws.
    ''' </summary>
    Public Function GetBultinGroupMembers(ByVal strServername As String, ByVal strUserName As String) As List(Of String)
        Dim strBufGrp As New List(Of String)
        Dim ptrBuffer As IntPtr = IntPtr.Zero
        Dim grpInfo As New LOCALGROUP_USERS_INFO_0
        Dim blnFound As Boolean = False
        Dim intOffset As Integer = 0
        Dim intEntriesRead As Integer, intTotalEntries As Integer
        Dim intRet As Integer
        Try
            ' Flags value 1 asks for indirect (nested) local group membership as well, and 1024 is
            ' the preferred buffer size in bytes; only a zero return is read below.
            intRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, ptrBuffer, 1024, intEntriesRead, intTotalEntries)
            If intRet = 5 Then 'no access right,limited build-in users 
                ' Code 5 is access denied; the same call is repeated only when CheckSessionStatus
                ' and IsRegistryAccessAllowed for the Uninstall key both return True, otherwise
                ' the list stays empty.
                If mFunctions.CheckSessionStatus(strServername, IsInteractive) = True Then
                    If mFunctions.IsRegistryAccessAllowed(strServername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then
                        intRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, ptrBuffer, 1024, intEntriesRead, intTotalEntries)
                        If intRet = 0 Then
                            For It As Integer = 0 To intEntriesRead - 1
                                ' Entries lie back to back in the native buffer, so each is read
                                ' at the buffer start plus intOffset; if the structure marshals to
                                ' one 8-byte pointer, entries sit at offsets 0, 8, 16 and so on.
                                ' ToInt64 keeps the address arithmetic whole in 64-bit processes.
                                Dim itPtr As New IntPtr(ptrBuffer.ToInt64() + intOffset)
                                grpInfo = Marshal.PtrToStructure(itPtr, GetType(LOCALGROUP_USERS_INFO_0))
                                intOffset += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                                ' List.Contains compares strings ordinally and case-sensitively,
                                ' so "Users" and "USERS" would both be kept.
                                If strBufGrp.Contains(grpInfo.GroupName) = False Then
                                    strBufGrp.Add(grpInfo.GroupName)
                                End If
                            Next
                            ' The buffer is allocated by the API and must be returned with
                            ' NetApiBufferFree; here that happens only after a successful call.
                            NetApiBufferFree(ptrBuffer)
                        End If
                    End If
                End If
            Else
                ' Any code other than 5 leads to a second call, and that call's result, not the
                ' first, decides what is read.
                intRet = NetUserGetLocalGroups(strServername, strUserName, 0, 1, ptrBuffer, 1024, intEntriesRead, intTotalEntries)
                If (intRet = 0) Then
                    For It As Integer = 0 To intEntriesRead - 1
                        Dim itPtr As New IntPtr(ptrBuffer.ToInt64() + intOffset)
                        grpInfo = Marshal.PtrToStructure(itPtr, GetType(LOCALGROUP_USERS_INFO_0))
                        intOffset += Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                        If strBufGrp.Contains(grpInfo.GroupName) = False Then
                            strBufGrp.Add(grpInfo.GroupName)
                        End If
                    Next
                    NetApiBufferFree(ptrBuffer)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description come from the VB error object filled when the
            ' exception is caught; the entry is logged under the name CheckBultinGroupMembership.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return strBufGrp
    End Function

    ''' <summary>
    ''' Takes a "domain\account" path and returns the groups in the matching object's memberof
    ''' attribute, as relative names such as "CN=Sales" when the group entry binds and as full
    ''' distinguished names when it does not.
    ''' </summary>
    Public Function GetMembershipForUserFromDC(ByVal userpath As String) As List(Of String)
        Dim userGroupPath As String = String.Empty
        Dim blnisLdapConnectionRequired As Boolean = False
        Dim strDomain As String = String.Empty
        Dim intUsrGrpTyp As Integer = 0
        Dim strBufGrp As New List(Of String)
        Dim rootDirectoryEntry As DirectoryEntry = Nothing
        Dim rootSearcher As DirectorySearcher = Nothing
        Dim resultCollection As SearchResultCollection
        Dim usersamName As String()
        Dim blnAssDC As Boolean = False
        Dim objDomainContext As Object = Nothing
        Dim objDom As mVariables.ConMGRConnectionStatusEnum = Nothing
        Dim enttyp As Integer = Nothing, exc As Object = Nothing
        Dim NetBiosName As Object = Nothing, blnGetDMinfo As Boolean = False
        Dim objctx As Object = Nothing

        Try
            ' The directory is queried only if one of three things holds: a connection manager is
            ' set, the session is not marked "N", or mblnHasRights is set. Otherwise only a code 5
            ' message is logged and an empty list is returned.
            If (mobjDomainConnectionManager IsNot Nothing) OrElse (IsInteractive <> "N") OrElse (mblnHasRights = True) Then
                If mblnStopRequested = False Then
                    strDomain = Mid(userpath, 1, InStr(userpath, "\") - 1)
                    'get domaincontroller
                    AssignedDomainController = GetDomainController(strDomain, objDomainContext, objDom, blnAssDC, exc, blnGetDMinfo, NetBiosName, objctx)
                    ' An empty controller is logged but does not stop the lookup.
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Domain: " & strDomain & ",GroupName: " & userpath, "Built-in Reports", "GetMembershipForUserFromDC")
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetMembershipForUserFromDC")
                    End If
                    ' The search runs only if userGroupPath is non-empty after GetUserADsPath.
                    GetUserADsPath(userpath, userGroupPath)
                    If Not String.IsNullOrEmpty(userGroupPath) Then
                        Call GetUserTokenFormPath(userGroupPath, intUsrGrpTyp)
                        ' enttyp is not assigned in this method, so it keeps its initial value 0
                        ' and this branch is taken.
                        If enttyp <> 2 Then
                            ' mblnHasRights chooses the identity: the process's own credentials
                            ' when set, mstrDomainUserName and mstrDomainPassword otherwise. Each
                            ' group binding below follows the same rule.
                            If mblnHasRights = True Then
                                rootDirectoryEntry = New DirectoryEntry(userGroupPath)
                            Else
                                rootDirectoryEntry = New DirectoryEntry(userGroupPath, mstrDomainUserName, mstrDomainPassword)
                            End If
                            usersamName = New String() {"samaccountname", "memberof"}
                            ' The search is rooted at the account's own object with a match-all
                            ' filter and loads only samaccountname and memberof.
                            rootSearcher = New DirectorySearcher(rootDirectoryEntry, "(objectclass=*)", usersamName)
                            Dim membergroupname As String
                            For Each oResult As SearchResult In rootSearcher.FindAll
                                ' memberof holds distinguished names; each is bound through
                                ' AssignedDomainController so it can be listed by the group
                                ' entry's relative name.
                                For Each membergroupname In oResult.Properties("memberof")
                                    Dim ObjDirEntry As New DirectoryEntry
                                    If mblnHasRights = True Then
                                        ObjDirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & membergroupname)
                                    Else
                                        ObjDirEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & membergroupname, mstrDomainUserName, mstrDomainPassword)
                                    End If
                                    ' When binding succeeds but that name is already listed, the
                                    ' ElseIf still runs and adds the raw distinguished name if
                                    ' absent, so one group can appear in both forms.
                                    If CheckBinding(ObjDirEntry) = True AndAlso strBufGrp.Contains(ObjDirEntry.Name) = False Then
                                        strBufGrp.Add(ObjDirEntry.Name)
                                    ElseIf strBufGrp.Contains(membergroupname) = False Then
                                        strBufGrp.Add(membergroupname)
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            Else
                WriteToLog(5, "Unable to access domain controller " & AssignedDomainController & " with current credentials " & "UP: " & userpath, "Built-in Reports", "GetMembershipForUserFromDC")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description & "UP: " & userpath, "Built-in Reports", "GetMembershipForUserFromDC")
        Finally
            rootSearcher = Nothing
            rootDirectoryEntry = Nothing
        End Try
        Return strBufGrp
    End Function
    ''' <summary>
    ''' Reading DirectoryEntry.Name binds the entry, so this returns True only when the bind
    ''' succeeds and the name is non-empty; a failed bind throws, is logged, and yields False.
    ''' </summary>
    Public Function CheckBinding(ByRef ObjDirEntry As DirectoryEntry) As Boolean
        Dim blnBind As Boolean = False
        Try
            If String.IsNullOrEmpty(ObjDirEntry.Name) = False Then
                blnBind = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBinding")
            blnBind = False
        End Try
        Return blnBind
    End Function
    ''' <summary>
    ''' Same flow as GetMembershipForUserFromDC, but resolves the path with GetGroupTokenFrompath
    ''' and adds each memberof entry's Name without checking the bind first.
    ''' </summary>
    Public Function GetMembershipForGroupFromDC(ByVal strGrouppath As String) As List(Of String)
        Dim strParGrpPath As String = String.Empty
        Dim blnisLdapConnectionRequired As Boolean = False
        Dim strDomain As String = String.Empty
        Dim intGrpTyp As Integer = 0
        Dim strBufGrp As New List(Of String)
        Dim rootDirectoryEntry As DirectoryEntry = Nothing
        Dim rootSearcher As DirectorySearcher = Nothing
        Dim resultCollection As SearchResultCollection
        Dim oSearchResult As SearchResult
        Dim usersamName As String()
        Dim blnAssDC As Boolean = False
        Dim objDomainContext As Object = Nothing
        Dim objDom As mVariables.ConMGRConnectionStatusEnum = Nothing
        Dim enttyp As Integer = Nothing, exc As Object = Nothing
        Dim NetBiosName As Object = Nothing, blnGetDMinfo As Boolean = False
        Dim objctx As Object = Nothing
        Try
            If (mobjDomainConnectionManager IsNot Nothing) OrElse (IsInteractive <> "N") OrElse (mblnHasRights = True) Then
                If mblnStopRequested = False Then
                    strDomain = Mid(strGrouppath, 1, InStr(strGrouppath, "\") - 1)
                    'get domaincontroller
                    AssignedDomainController = GetDomainController(strDomain, objDomainContext, objDom, blnAssDC, exc, blnGetDMinfo, NetBiosName, objctx)

                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Domain: " & strDomain & ",GroupName: " & strGrouppath, "Built-in Reports", "GetMembershipForGroupFromDC")
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetMembershipForGroupFromDC")
                    End If
                    GetUserADsPath(strGrouppath, strParGrpPath)
                    If Not String.IsNullOrEmpty(strParGrpPath) Then
                        Call GetGroupTokenFrompath(strParGrpPath, intGrpTyp)
                        If enttyp <> 2 Then

                            If mblnHasRights = True Then
                                rootDirectoryEntry = New DirectoryEntry(strParGrpPath)
                            Else
                                rootDirectoryEntry = New DirectoryEntry(strParGrpPath, mstrDomainUserName, mstrDomainPassword)
                            End If
                            usersamName = New String() {"samaccountname", "memberof"}
                            rootSearcher = New DirectorySearcher(rootDirectoryEntry, "(objectclass=*)", usersamName)
                            Dim membergroupname As String
                            For Each oResult As SearchResult In rootSearcher.FindAll
                                For Each membergroupname In oResult.Properties("memberof")
                                    Dim ObjDirEntry As New DirectoryEntry
                                    If mblnHasRights = True Then
                                        ' rootDirectoryEntry is reused for each group in turn.
                                        ' Reading its Name below binds it; a failure jumps to the
                                        ' Catch, which ends the whole lookup and returns only the
                                        ' groups gathered so far.
                                        rootDirectoryEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & membergroupname)
                                    Else
                                        rootDirectoryEntry = New DirectoryEntry("LDAP://" & AssignedDomainController & "/" & membergroupname, mstrDomainUserName, mstrDomainPassword)
                                    End If
                                    If strBufGrp.Contains(rootDirectoryEntry.Name) = False Then
                                        strBufGrp.Add(rootDirectoryEntry.Name)
                                    End If
                                Next
                            Next

                        End If
                    End If
                End If
            Else
                WriteToLog(5, "Unable to access domain controller " & AssignedDomainController & " with current credentials " & "GP: " & strGrouppath, "Built-in Reports", "GetMembershipForGroupFromDC")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description & "GP: " & strGrouppath, "Built-in Reports", "GetMembershipForGroupFromDC")
        Finally
        End Try
        Return strBufGrp

    End Function
    ''' <summary>
    ''' Recursively searches the groups that are members of strGroupPath for one containing
    ''' strMemberName, returning True as soon as GroupHasMember or a deeper call reports it.
    ''' lstVisited is shared by every level, and strTraversedPath carries the chain of names back to
    ''' the caller.
    ''' </summary>
    Private Function GetMemberofGroups(ByVal strGroupPath As String, ByVal strMemberName As String, ByRef strTraversedPath As String, ByRef lstVisited As List(Of String)) As Boolean
        Dim intGrpTyp As Integer
        Dim blnLoop As Boolean = False
        Dim strBuff As String = String.Empty, blnIfDuplicate As String = String.Empty
        Dim rootDirectoryEntry As DirectoryEntry = Nothing
        Dim rootSearcher As DirectorySearcher = Nothing
        Try
            ' A group already in lstVisited is not searched again; this is logged as looping under
            ' the name FilterOnlyGroupsFromGivenGroup, and False is returned. Because the list is
            ' never pruned, a group reached through two separate branches is also searched only
            ' once.
            If (lstVisited.Contains(strGroupPath) = False) Then lstVisited.Add(strGroupPath) Else WriteToLog(0, "Looping detected in path:" & Space(1) & strTraversedPath & Space(1) & "while traversing group membership for" & Space(1) & strMemberName, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup") : Return blnLoop
            If (mblnStopRequested = False) Then
                If mblnHasRights = True Then
                    rootDirectoryEntry = New DirectoryEntry(strGroupPath)
                Else
                    rootDirectoryEntry = New DirectoryEntry(strGroupPath, mstrDomainUserName, mstrDomainPassword)
                End If
                ' With AttributeScopeQuery set to "member", the search returns the objects named
                ' in the base group's member attribute, and the filter keeps only those that are
                ' groups.
                rootSearcher = New DirectorySearcher(rootDirectoryEntry, "(&(objectClass=group))")
                rootSearcher.CacheResults = False
                ' A non-zero PageSize makes the server return results in pages of up to 999, and
                ' SizeLimit 0 sets no client-side limit.
                rootSearcher.PageSize = 999
                rootSearcher.SizeLimit = 0
                rootSearcher.AttributeScopeQuery = "member"
                Using colResults As SearchResultCollection = rootSearcher.FindAll
                For Each sResultSet As SearchResult In colResults
                    blnIfDuplicate = ""
                    Dim strPrevPath As String = strTraversedPath
                    ' Groups for which GetGroupTypeFromPath yields 2 are neither checked nor
                    ' descended into.
                    GetGroupTypeFromPath(sResultSet.Path, intGrpTyp)
                    If intGrpTyp <> 2 Then
                        blnLoop = GroupHasMember(sResultSet.Path, strMemberName, blnIfDuplicate)
                        ' GroupHasMember may return text through blnIfDuplicate, which is appended
                        ' to the path, so "A" becomes "A->B".
                        If (blnIfDuplicate <> "") Then strTraversedPath += "->" + blnIfDuplicate
                        ' Leaving the loop on True skips the restore below, so the caller receives
                        ' the path including the matched segments.
                        If blnLoop = True Then Exit For
                        blnLoop = GetMemberofGroups(sResultSet.Path, strMemberName, strTraversedPath, lstVisited)
                        If blnLoop = True Then Exit For
                        ' Undoes the append above before the next sibling, restoring the path
                        ' as it was before this result.
                        strTraversedPath = strPrevPath
                    End If
                Next
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberofGroups")
        Finally
            ' Searcher and entry are disposed whether the search completes, returns early or
            ' throws.
            If rootSearcher IsNot Nothing Then rootSearcher.Dispose()
            If rootDirectoryEntry IsNot Nothing Then rootDirectoryEntry.Dispose()
            rootDirectoryEntry = Nothing
            rootSearcher = Nothing
        End Try
        Return blnLoop
    End Function
    ''' <summary>
    ''' Decides from the group's holder prefix whether strGroupName is local: True when
    ''' GetGroupHolder yields "BUILTIN" or the assigned server name, False when it yields the
    ''' assigned domain name or anything else.
    ''' </summary>
    Public Function IsLocalGroupForMembership(ByRef strGroupName As String) As Boolean
        Dim blnGroupNotfound As Boolean = False
        Dim strparGroup As String = String.Empty, strGrpDomainname As String = String.Empty, strGrpServer As String = String.Empty
        Dim strSerAdminshare As String = String.Empty
        Try
            strparGroup = strGroupName
            ' The group, domain and server names are upper-cased so the equality tests below
            ' ignore case; a Nothing value throws here, is logged, and the result is False.
            strparGroup = strparGroup.ToUpper()
            strGrpDomainname = AssignedDomainName
            strGrpDomainname = strGrpDomainname.ToUpper()
            strGrpServer = AssignedServerName
            strGrpServer = strGrpServer.ToUpper()
            GetGroupHolder(strparGroup, strSerAdminshare)
            ' The domain test comes first, so when server and domain names are equal the group
            ' counts as not local.
            If strSerAdminshare = strGrpDomainname Then
                blnGroupNotfound = False
            ElseIf strSerAdminshare = "BUILTIN" Then

                blnGroupNotfound = True
            ElseIf strSerAdminshare = strGrpServer Then
                blnGroupNotfound = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupForMembership")
        Finally
            strparGroup = Nothing
            strGrpServer = Nothing
            strGrpDomainname = Nothing
        End Try
        Return blnGroupNotfound
    End Function
    ''' <summary>
    ''' Lists the members of GroupName on ServerName through NetGroupGetUsers, de-duplicated by
    ''' name; any failure leaves the list empty or partial.
    ''' </summary>
    Public Function GetLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String) As List(Of String)

        Dim ptrBuffer As IntPtr = IntPtr.Zero
        Dim intEntriesRead As Integer
        Dim lstMembers As New List(Of String)
        Dim intRet As Integer
        Dim strGrpName As String = String.Empty
        Dim arrNameParts As String()
        Try
            strGrpName = GroupName
            ' Both slash forms are accepted and only the second backslash-separated part is kept:
            ' "SRV/Admins" becomes "SRV\Admins" and then "Admins", while a name with no separator
            ' is used as is.
            strGrpName = strGrpName.Replace("/", "\")
            arrNameParts = strGrpName.Split("\")
            If strGrpName.Contains("\") Then
                If Not arrNameParts Is Nothing Then
                    If arrNameParts.Length = 1 Then
                        strGrpName = arrNameParts(0)
                    ElseIf arrNameParts.Length > 0 Then
                        strGrpName = arrNameParts(1)
                    End If
                End If
            End If
            Dim newStruct As New LOCALGROUP_MEMBERS_INFO_3
            Dim intTotalEntries As Integer
            ' A preferred length of -1 lets the API allocate a buffer large enough for all
            ' entries, and the zero resume handle starts at the first entry.
            intRet = NetGroupGetUsers(ServerName, strGrpName, 0, ptrBuffer, -1, intEntriesRead, intTotalEntries, IntPtr.Zero)
            If intRet = 5 Then
                If mFunctions.CheckSessionStatus(ServerName, IsInteractive) = True Then
                    If mFunctions.IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then
                        Dim offset As Integer = 0
                        ' This retry after access denied passes the original GroupName, not the
                        ' shortened strGrpName.
                        intRet = NetGroupGetUsers(ServerName, GroupName, 0, ptrBuffer, -1, intEntriesRead, intTotalEntries, IntPtr.Zero)
                        If (intRet = 0) Then
                            For a As Integer = 0 To (intEntriesRead - 1)
                                Dim itPtr As New IntPtr(ptrBuffer.ToInt64() + offset)
                                newStruct = Marshal.PtrToStructure(itPtr, GetType(LOCALGROUP_MEMBERS_INFO_3))
                                offset += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                                If lstMembers.Contains(newStruct.strname) = False Then
                                    lstMembers.Add(newStruct.strname)
                                End If
                            Next
                        End If
                        ' NetApiBufferFree is called here whether or not the retry succeeded.
                        NetApiBufferFree(ptrBuffer)
                    End If
                End If
            Else
                Dim newStruct2 As New LOCALGROUP_MEMBERS_INFO_3
                Dim ndx2 As IntPtr
                Dim offset2 As Integer = 0
                intRet = NetGroupGetUsers(ServerName, strGrpName, 0, ptrBuffer, -1, intEntriesRead, intTotalEntries, IntPtr.Zero)
                If (intRet = 0) Then
                    For a As Integer = 0 To (intEntriesRead - 1)
                        ndx2 = New IntPtr(ptrBuffer.ToInt64() + offset2)
                        newStruct2 = Marshal.PtrToStructure(ndx2, GetType(LOCALGROUP_MEMBERS_INFO_3))
                        offset2 += Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If lstMembers.Contains(newStruct2.strname) = False Then
                            lstMembers.Add(newStruct2.strname)
                        End If
                    Next
                End If
                NetApiBufferFree(ptrBuffer)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetLocalCustomGroupMemberhip")
        End Try

        Return lstMembers
    End Function
#End Region

#Region "Search Sharepermission Details"

    ''' <summary>
    ''' Runs one folder work item: when it is not Nothing, its server, folder and hide-permission
    ''' flag go to GetFileListedAuditPermission. Errors are logged with ex.Message under the name
    ''' TraverseAuditDetailsForPowerSearch.
    ''' </summary>
    Private Function SearchAuditFileDetails(ByVal objOptions As FolderPipeline.FolderWorkItem) As Task
        Try
            If IsNothing(objOptions) = False Then
                GetFileListedAuditPermission(objOptions.ServerName, objOptions.FolderName, objOptions.blnHidePerm)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseAuditDetailsForPowerSearch")
        End Try
    End Function
#End Region

End Class
