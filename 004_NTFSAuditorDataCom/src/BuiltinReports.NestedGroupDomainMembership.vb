' Expands a group that has access to a shared folder into the users it contains, whether they are
' direct members, members of nested groups, or accounts that have the group as their primary
' group. Each user is stored as a permission row plus a user-info entry.
' GetMembershipForGroupFromDCForNestedGroups resolves the group path and uses a shared
' TraversedGroupList so that no group is expanded twice. It writes direct non-group members,
' searches the domain controller for objects whose primaryGroupID equals the group's RID, and then
' recurses into each member group with a longer traversal chain. Groups whose token falls in a
' fixed set go instead to EnumerateEntireDirectory, which scans the whole directory by
' primarygroupid, and rows are written through StoreBasicFolderSecurityNestedGroups, which builds
' a literal INSERT for Access or delegates to a parameterized SQL Server insert.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.Security.Principal
Imports VB = Microsoft.VisualBasic
Imports System.Threading.Tasks.Dataflow
Imports System.IO

Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports NTFSAuditorDataCom.NTFSAuditorDataComFunctions
Partial Public Class BuiltinReports
#Region "Variables And Constants"
#Region "(Domain) Variables And Constants"
#End Region
#Region "(Common) Variables And Constants"

#End Region
#End Region
#Region "Enumeation With Group Name"
    ''' <summary>
    ''' Recursive entry point. strGrouppath is resolved through GetUserADsPath unless fromGroup is
    ''' True, in which case it is already an ADsPath taken from a parent's member entry.
    ''' Permissions, Inherited, ApplyTo, AccessType and the share fields are copied unchanged into
    ''' every row. TraversalOrder is the chain recorded for this group's members. TraversedGroupList
    ''' is the same list object across the whole recursion, so within one top-level call a group is
    ''' expanded at most once, even when two routes reach it. Errors are logged, not thrown.
    ''' </summary>
    Public Sub GetMembershipForGroupFromDCForNestedGroups(ByVal strGrouppath As String, ByVal strServerName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccessType As String, ByVal TraversalOrder As String, ByVal TraversedGroupList As List(Of String), ByVal StrDomainName As String, ByVal strUserSidValue As String, Optional ByVal fromGroup As Boolean = False)
        Dim objGroup As DirectoryEntry = New DirectoryEntry
        Dim objOwnerEntry As DirectoryEntry = New DirectoryEntry
        Dim objAccountStatus As AccountObjectStatus = Nothing
        Dim strTempPath As String = String.Empty
        Dim ErrDesc As String = String.Empty
        Dim SubGroupOrder As String
        Try
            ' Any non-blank text in CancelTextBox sets mblnStopRequested and ends the call. Nothing in this class
            ' clears mblnStopRequested. After it is set, later calls skip all enumeration, and
            ' EnumerateEntireDirectory stops after its current search result.
            If Not CancelTextBox Is Nothing Then
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                    mblnStopRequested = True
                    Exit Sub
                End If
            End If
            ' Work proceeds when mobjDomainConnectionManager is set, when IsInteractive is anything but "N", or when it
            ' is "N" and mblnHasRights is True. Otherwise only the credentials error is logged.
            If mobjDomainConnectionManager IsNot Nothing OrElse If(IsInteractive = "N", mblnHasRights, True) Then
                If Not mblnStopRequested Then
                    If Not fromGroup Then
                        ' GetUserADsPath fills strTempPath ByRef; an empty result skips all work
                        ' without logging.
                        GetUserADsPath(strGrouppath, strTempPath)
                    Else
                        strTempPath = strGrouppath
                    End If
                    If Not String.IsNullOrEmpty(strTempPath) Then
                        ' The visited check runs before any bind. A revisited path only logs its
                        ' chain and leaves via Exit Try, which jumps to the cleanup after the Try
                        ' block without writing rows.
                        If Not TraversedGroupList.Contains(strTempPath) Then
                            TraversedGroupList.Add(strTempPath)
                        Else
                            If Not String.IsNullOrEmpty(TraversalOrder) Then
                                If Not TraversalOrder.Contains(INHERITEDFRO) Then
                                    TraversalOrder = INHERITEDFRO + TraversalOrder + " ->" + objOwnerEntry.Name
                                Else
                                    TraversalOrder = TraversalOrder + " ->" + objOwnerEntry.Name
                                End If
                            Else
                                TraversalOrder = INHERITEDFRO
                                TraversalOrder += objOwnerEntry.Name
                            End If
                            WriteToLog(0, "Looping detected from path:" + TraversalOrder, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsC")
                            Exit Try
                        End If

                        Dim lGroupToken As Integer
                        ' GetGroupTokenFrompath fills lGroupToken ByRef, and the token picks the
                        ' route. Values 513 to 518 go to EnumerateEntireDirectory, 2 takes neither
                        ' route, and any other value is expanded through the member attribute
                        ' here.
                        GetGroupTokenFrompath(strTempPath, lGroupToken)
                        If Not (lGroupToken = 2) And Not (lGroupToken = 517 Or lGroupToken = 515 Or lGroupToken = 516 Or lGroupToken = 514 Or lGroupToken = 513 Or lGroupToken = 518) Then
                            ShowDetailedProgressTrack(mstrRootFolder, strTempPath, String.Empty, True, False)
                            ' When mblnHasRights is True, binding uses the current process identity.
                            ' Otherwise it uses mstrDomainUserName and mstrDomainPassword. Every bind and status lookup in
                            ' this method follows the same rule.
                            If (mblnHasRights) Then
                                objGroup = New DirectoryEntry(strTempPath)
                            Else
                                objGroup = New DirectoryEntry(strTempPath, mstrDomainUserName, mstrDomainPassword)
                            End If
                            ' The first pass over the member attribute handles only non-group
                            ' entries and leaves member groups for the second pass below, so a
                            ' group's own users are stored before any subgroup is expanded. Each
                            ' member value is a distinguished name, prefixed with the assigned
                            ' domain controller to form an LDAP path.
                            For Each objMember As Object In objGroup.Properties("member")
                                If (mblnHasRights) Then
                                    objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString())
                                Else
                                    objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString(), mstrDomainUserName, mstrDomainPassword)

                                End If
                                ' Any entry whose schema class is not group is labelled User.
                                ' Reading SchemaClassName binds the entry, so an unreachable
                                ' member throws to the outer catch, which ends processing of the
                                ' rest of this group.
                                If objOwnerEntry IsNot Nothing AndAlso objOwnerEntry.SchemaClassName <> "group" Then
                                    Dim strAccountType As String = String.Empty
                                    strAccountType = "User"
                                    Dim strAccountStatus As String
                                    If Not String.IsNullOrEmpty(objMember.ToString()) Then
                                        If (mblnHasRights) Then
                                            objAccountStatus = New AccountObjectStatus(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString(), "", "", False, Nothing, Nothing)
                                        Else
                                            objAccountStatus = New AccountObjectStatus(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString(), mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                        End If
                                        ' The status returned by GetAccountStatus goes in brackets
                                        ' after the type: a status S gives "User (S)", and an
                                        ' empty status gives "User (Active)".
                                        strAccountStatus = objAccountStatus.GetAccountStatus(False, 0)
                                        If Not String.IsNullOrEmpty(strAccountStatus) Then
                                            strAccountType = strAccountType & " (" & strAccountStatus & ")"
                                        Else
                                            strAccountType = strAccountType & " (Active)"
                                        End If
                                    Else
                                        strAccountType = strAccountType & " (Active)"
                                    End If
                                    ' Each user gets two writes with the same TraversalOrder: a
                                    ' folder security row in table mstrPermissionTable and a StoreUserInfo
                                    ' entry under strUserSidValue.
                                    StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, objOwnerEntry.Name, Permissions, Inherited, ApplyTo, strAccountType, AccessType, "", TraversalOrder, False)
                                    StoreUserInfo(strServerName, strUserSidValue, objOwnerEntry.Name, strAccountType, TraversalOrder)
                                End If
                            Next

                            ' Accounts that have this group as their primary group are not listed
                            ' in its member attribute. They are found by searching the domain for
                            ' primaryGroupID equal to the group's RID.
                            Dim objGroupSid As SecurityIdentifier = Nothing
                            If GetObjectSIDCol(objGroup, objGroupSid) Then
                                Dim lGroupRid As Integer
                                ' GetAccountRid takes the last dash-separated part of the SID
                                ' string. A SID ending in -1105 gives RID 1105 and the filter
                                ' (&(objectClass=*)(primaryGroupID=1105)).
                                If GetAccountRid(objGroupSid.ToString, lGroupRid) Then
                                    If (mblnHasRights) Then
                                        objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController))
                                    Else
                                        objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController), mstrDomainUserName, mstrDomainPassword)
                                    End If
                                    If objOwnerEntry IsNot Nothing Then
                                        Dim objPSearch As DirectorySearcher
                                        objPSearch = New DirectorySearcher(objOwnerEntry, "(&(objectClass=*)(primaryGroupID=" & lGroupRid & "))")

                                        ' This inner Try stops a failed primary-group search from
                                        ' skipping the subgroup pass below. Its errors are logged
                                        ' under the same rules as the outer handler's.
                                        Try
                                            Using colPResults As SearchResultCollection = objPSearch.FindAll
                                            For Each objMembers As SearchResult In colPResults
                                                For Each objDD As Object In objMembers.Properties("objectSid")

                                                    Dim StrName As String

                                                    Dim dvntityName As String
                                                    Dim strAccountType0 As String
                                                    Dim objmemberSid As SecurityIdentifier
                                                    ' Each objectSid value is a binary SID read from
                                                    ' offset 0. TranslateAccountSid fills the name and
                                                    ' the account type, and only entries typed User are
                                                    ' stored.
                                                    objmemberSid = New SecurityIdentifier(CType(objDD, Byte()), 0)
                                                    TranslateAccountSid(objmemberSid, AssignedDomainController, dvntityName, strAccountType0, "")

                                                    If strAccountType0 = "User" Then
                                                        ' Here the status is looked up by the sAM account
                                                        ' name from GetSamAccountNameFromName, while the
                                                        ' first pass uses the LDAP path; the stored user
                                                        ' name is still dvntityName. A name that yields no
                                                        ' sAM account name is skipped and gets no row.
                                                        GetSamAccountNameFromName(dvntityName, StrName)
                                                        If Not String.IsNullOrEmpty(StrName) Then
                                                            Dim strAccountStatus As String
                                                            If (mblnHasRights) Then
                                                                objAccountStatus = New AccountObjectStatus(StrName, "", "", False, Nothing, Nothing)
                                                            Else
                                                                objAccountStatus = New AccountObjectStatus(StrName, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                                            End If
                                                            strAccountStatus = objAccountStatus.GetAccountStatus(False, 0)
                                                            If Not String.IsNullOrEmpty(strAccountStatus) Then
                                                                ' strAccountStatus is reused to hold the full label,
                                                                ' such as "User (S)" or "User (Active)", and that
                                                                ' label is what gets stored as the account type.
                                                                strAccountStatus = strAccountType0 & " (" & strAccountStatus & ")"
                                                            Else
                                                                strAccountStatus = strAccountType0 & " (Active)"
                                                            End If

                                                            StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, dvntityName, Permissions, Inherited, ApplyTo, strAccountStatus, AccessType, "", TraversalOrder, False)
                                                            StoreUserInfo(strServerName, strUserSidValue, dvntityName, strAccountStatus, TraversalOrder)
                                                        End If
                                                    End If
                                                Next

                                            Next
                                            End Using
                                        Catch ex As Exception
                                            ' Inside a Catch, the VB Err object mirrors the caught
                                            ' exception, so Err.Description holds its message. The
                                            ' operations-error message is logged as a credentials
                                            ' problem with code 5; any other error is logged with
                                            ' its own number and text.
                                            ErrDesc = Err.Description
                                            If ErrDesc.Contains("An operations error occurred") Then
                                                WriteToLog(5, "Unable to access the domain controller " + AssignedDomainController + " with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
                                            Else
                                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
                                            End If
                                        End Try
                                    End If
                                End If
                            End If
                            ' The second pass binds every member again, this time to find groups.
                            ' Each group not yet visited is recursed into with fromGroup True and
                            ' its Path, which is the same form the child stores in
                            ' TraversedGroupList.
                            For Each objMember As Object In objGroup.Properties("member")

                                If (mblnHasRights) Then
                                    objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString())
                                Else
                                    objOwnerEntry = New DirectoryEntry(Convert.ToString("LDAP://" + AssignedDomainController + "/") & objMember.ToString(), mstrDomainUserName, mstrDomainPassword)

                                End If
                                If objOwnerEntry IsNot Nothing AndAlso objOwnerEntry.SchemaClassName = "group" Then
                                    If Not TraversedGroupList.Contains(objOwnerEntry.Path) Then

                                        ' The chain gets the INHERITEDFRO prefix once, and each
                                        ' level then appends " ->" and the subgroup's RDN from
                                        ' DirectoryEntry.Name. An empty chain and subgroup CN=B
                                        ' give INHERITEDFRO & "CN=B"; a chain "A" without the
                                        ' prefix gives INHERITEDFRO & "A ->CN=B".
                                        If Not String.IsNullOrEmpty(TraversalOrder) Then
                                            If Not TraversalOrder.Contains(INHERITEDFRO) Then
                                                SubGroupOrder = INHERITEDFRO + TraversalOrder + " ->" + objOwnerEntry.Name
                                            Else
                                                SubGroupOrder = TraversalOrder + " ->" + objOwnerEntry.Name
                                            End If
                                        Else

                                            SubGroupOrder = INHERITEDFRO
                                            SubGroupOrder += objOwnerEntry.Name
                                        End If
                                        ' Each subgroup's chain is built from this group's own,
                                        ' without its earlier siblings, and segments the
                                        ' recursive call adds to the chain are not seen here.
                                        GetMembershipForGroupFromDCForNestedGroups(Convert.ToString(objOwnerEntry.Path), strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, SubGroupOrder, TraversedGroupList, StrDomainName, strUserSidValue, True)
                                    Else
                                        ' For a subgroup already visited, the chain is built only
                                        ' for the log message and no recursion happens. Because
                                        ' the list holds every group expanded so far in this call,
                                        ' this branch also runs when a second, non-circular route
                                        ' reaches a group.
                                        If Not String.IsNullOrEmpty(TraversalOrder) Then
                                            If Not TraversalOrder.Contains(INHERITEDFRO) Then
                                                SubGroupOrder = INHERITEDFRO + TraversalOrder + " ->" + objOwnerEntry.Name
                                            Else
                                                SubGroupOrder = TraversalOrder + " ->" + objOwnerEntry.Name
                                            End If
                                        Else

                                            SubGroupOrder = INHERITEDFRO
                                            SubGroupOrder += objOwnerEntry.Name
                                        End If
                                        WriteToLog(0, "Looping detected from path:" + SubGroupOrder, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
                                    End If

                                End If
                            Next
                        Else
                            ' For tokens 513 to 518, members are found by a directory-wide
                            ' primarygroupid search instead of the member attribute; strTempPath
                            ' is passed only for the progress display.
                            If lGroupToken = 517 Or lGroupToken = 515 Or lGroupToken = 516 Or lGroupToken = 514 Or lGroupToken = 513 Or lGroupToken = 518 Then
                                If Not objGroup Is Nothing Then
                                    EnumerateEntireDirectory(lGroupToken, strTempPath, strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, TraversalOrder, strUserSidValue)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' This branch runs when no connection manager is set, IsInteractive is "N" and
                ' mblnHasRights is False.
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
            End If
        Catch ex As Exception
            ' Outer handler: a failure binding the group or reading its members ends processing of
            ' this group and of any subgroups not yet reached. It is logged under the same
            ' operations-error rule as the inner handler.
            ErrDesc = Err.Description
            If ErrDesc.Contains("An operations error occurred") Then
                WriteToLog(5, "Unable to access the domain controller " + AssignedDomainController + " with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
            End If
        Finally
        End Try
        ' References are dropped after the Try block, whether it finished, left through Exit Try,
        ' or caught an error.
        objGroup = Nothing
        objAccountStatus = Nothing
    End Sub

    ''' <summary>
    ''' Finds every object in the assigned domain controller's domain whose primarygroupid equals
    ''' lngPrimaryGroupToken. Each one typed User is stored with the same status label and the same
    ''' two writes as in GetMembershipForGroupFromDCForNestedGroups. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Public Function EnumerateEntireDirectory(ByVal lngPrimaryGroupToken As Integer, ByVal MainGroupName As String, ByVal strServerName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal Accesstype As String, ByVal TraversalOrder As String, ByVal strUserSidValue As String) As Boolean
        Dim objAccountStatus As AccountObjectStatus
        Dim objRootEntry As DirectoryEntry
        Dim objSearch As DirectorySearcher
        Dim objResult As SearchResult
        Dim objMemberSid As SecurityIdentifier
        Dim strAccountStatus, strAccountType, strFilter As String
        Dim strLdapPath As String = String.Empty
        strFilter = String.Empty
        objMemberSid = Nothing
        strAccountType = String.Empty
        Dim strEntityName As String
        Dim strSamAccountName As String = String.Empty
        strAccountStatus = String.Empty
        strEntityName = String.Empty
        objAccountStatus = Nothing
        Try
            ' Token 513 gives the filter (&(primarygroupid=513)(objectclass=*)), searched from the
            ' root of the assigned domain controller.
            strFilter = "(&(primarygroupid=" & lngPrimaryGroupToken & ")(objectclass=*))"
            strLdapPath = "LDAP://" & AssignedDomainController
            ' The root bind here is chosen by HasRights, but the status lookup below is chosen by
            ' mblnHasRights, so the two may use different credentials.
            If Not HasRights("") Then
                objRootEntry = New DirectoryEntry(strLdapPath, mstrDomainUserName, mstrDomainPassword)
            Else
                objRootEntry = New DirectoryEntry(strLdapPath)
            End If
            If objRootEntry IsNot Nothing Then
                ShowDetailedProgressTrack(mstrRootFolder, MainGroupName, String.Empty, True, False)
                objSearch = New DirectorySearcher(objRootEntry, strFilter)
                ' SizeLimit 0 with PageSize 999 makes the search paged, so results past the
                ' server's single-page limit are still returned. CacheResults False keeps the
                ' results from being held in memory, and Tombstone True also matches deleted
                ' objects.
                objSearch.SizeLimit = 0
                objSearch.Filter = strFilter
                objSearch.PageSize = 999
                objSearch.CacheResults = False
                objSearch.Tombstone = True
                ' The Using block disposes the result collection even when the loop exits early on
                ' a stop request.
                Using colResults As SearchResultCollection = objSearch.FindAll
                For Each objResult In colResults
                    For Each objSidValue As Object In objResult.Properties("objectSid")
                        objMemberSid = New SecurityIdentifier(CType(objSidValue, Byte()), 0)
                        ' strEntityName and strAccountType are ByRef outputs reused across
                        ' iterations. Only entries translated as User that also have a non-empty
                        ' sAM account name are stored.
                        TranslateAccountSid(objMemberSid, AssignedDomainController, strEntityName, strAccountType, "")
                        If strAccountType = "User" Then
                            GetSamAccountNameFromName(strEntityName, strSamAccountName)
                            If Not String.IsNullOrEmpty(strSamAccountName) Then
                                If (mblnHasRights) Then
                                    objAccountStatus = New AccountObjectStatus(strSamAccountName, "", "", False, Nothing, Nothing)
                                Else
                                    objAccountStatus = New AccountObjectStatus(strSamAccountName, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                End If
                                strAccountStatus = objAccountStatus.GetAccountStatus(False, 0)
                                If Not String.IsNullOrEmpty(strAccountStatus) Then
                                    strAccountStatus = strAccountType & " (" & strAccountStatus & ")"
                                Else
                                    strAccountStatus = strAccountType & " (Active)"
                                End If
                                StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, strEntityName, Permissions, Inherited, ApplyTo, strAccountStatus, Accesstype, "", TraversalOrder, False)
                                StoreUserInfo(strServerName, strUserSidValue, strEntityName, strAccountStatus, TraversalOrder)
                            End If
                        End If
                    Next
                    ' mblnStopRequested is checked once per search result, so a stop takes effect only after
                    ' all SIDs of the current entry are handled.
                    If mblnStopRequested Then
                        Exit For
                    End If
                Next
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateEntireDirectoryForCriticalGroups")
        Finally
            objSearch = Nothing
            objRootEntry = Nothing
            strLdapPath = Nothing
            objResult = Nothing
            strFilter = Nothing
            objAccountStatus = Nothing
            objMemberSid = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes the text after the last dash of a SID string and converts it to Integer implicitly.
    ''' With no dash, InStrRev returns 0 and the whole string is converted. A non-numeric or
    ''' too-large tail raises an error, which the On Error handler logs; the function then returns
    ''' False with lRid still 0. Blank input returns False without logging.
    ''' </summary>
    Private Function GetAccountRid(ByVal strSid As String, ByRef lRid As Integer) As Boolean
        On Error GoTo L1
        lRid = 0
        If Not String.IsNullOrEmpty(VB.Trim(strSid)) Then
            lRid = VB.Mid(strSid, VB.InStrRev(strSid, "-") + 1)
            Return True
        Else
            Return False
        End If
' L0 returns the value the L1 handler stored in the function name; Resume L0 clears the error
' state before the return.
L0:
        Return GetAccountRid
L1:
        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountRid")
        GetAccountRid = False
        Resume L0
    End Function


    ''' <summary>
    ''' Converts each objectSid value to a SecurityIdentifier and keeps the last one, which for this
    ''' single-valued attribute is the object's SID. It returns True whenever the collection object
    ''' exists, even if it has no values, in which case objOutSid is set to Nothing.
    ''' </summary>
    Private Function GetObjectSIDCol(ByVal objEntry As DirectoryEntry, ByRef objOutSid As SecurityIdentifier) As Boolean
        Dim lTempSid As SecurityIdentifier
        Dim objSid As SecurityIdentifier = Nothing
        Dim objTempSid As Object
        Dim objTypeDescColl As PropertyValueCollection = objEntry.Properties("objectSid")
        If Not objTypeDescColl Is Nothing Then
            For Each objTempSid In objTypeDescColl
                lTempSid = New SecurityIdentifier(CType(objTempSid, Byte()), 0)
                objSid = lTempSid
            Next
            objOutSid = objSid
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Writes one user row to strTableName. For an Access back end it maps the full path through
    ''' GetLocationPath, may trim it, and runs a literal INSERT with Quotes around every value;
    ''' other back ends go to StoreBasicFolderSecuritySQLForNestedGroups. The traversal chain goes
    ''' in the [Type(Inherited &amp; Explicit)] column, [SecFolderPath] gets the mapped path, and
    ''' [FullFolderPath] keeps the raw path. Returns True once ExecuteSQL returns without an
    ''' exception.
    ''' </summary>
    Private Function StoreBasicFolderSecurityNestedGroups(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFullFolderPath As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strExtraInfo As String, ByVal strTraversalOrder As String, Optional ByVal blnTrimPath As Boolean = False) As Boolean
        Dim blnResult As Boolean = False
        Dim strFolderPath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                GetLocationPath(strFullFolderPath, strFolderPath, blnTrimPath)
                If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                    ' Trimming applies only when blnTrimPath is True and the mapped path is longer
                    ' than 240 characters. Every call in this file passes False, so these rows
                    ' keep the untrimmed path.
                    If blnTrimPath Then
                        If strFolderPath.Length > 240 Then
                            If strFolderPath.Length > 240 Then
                                strFolderPath = CreateTrimmedPath(strFolderPath)
                            End If
                        End If
                    End If
                End If
                Dim strSQL As String = String.Empty
                strSQL = "INSERT INTO " & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security],[Inherited],[Apply To],[Access Type],[Type(Inherited & Explicit)],[Account Type],[FullFolderPath]) VALUES (" + Quotes(strHostName) + "," + Quotes(strShareName) + "," + Quotes(strFolderName) + "," + Quotes(strFolderPath) + "," + Quotes(strUserName) + "," + Quotes(strSecurity) + "," + Quotes(strInherited) + "," + Quotes(strApplyTo) + "," + Quotes(strAccessType) + "," + Quotes(strTraversalOrder) + "," + Quotes(strAccountType) + "," + Quotes(strFullFolderPath) + ")"

                ExecuteSQL(CurrentPath(DatabaseName), strSQL, "StoreBasicFolderSecurityNestedGroups")
                blnResult = True
            Else
                blnResult = StoreBasicFolderSecuritySQLForNestedGroups(strTableName, strHostName, strShareName, strFolderName, strFullFolderPath, strUserName, strSecurity, strInherited, strApplyTo, strAccountType, strAccessType, strTraversalOrder, strExtraInfo, "", blnTrimPath)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            strFolderPath = Nothing
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Parameterized SQL Server insert into strTableName in the database named by
    ''' ADConnectionManager.GetSQLDBName, with Nothing values sent as empty strings. The column
    ''' order differs from the Access statement, but each value is bound by parameter name and lands
    ''' in the same column. If the connection does not open, no insert runs and the result stays
    ''' False.
    ''' </summary>
    Private Function StoreBasicFolderSecuritySQLForNestedGroups(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFullFolderPath As String, ByVal strUserName As String, ByVal strSecurity As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strTraversalOrder As String, ByVal strExtraInfo As String, ByVal strExtraInfo2 As String, ByVal blnTrimPath As Boolean) As Boolean
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim blnResult As Boolean = False
        objConnection = New SqlConnection()
        Dim strSQL As String
        Dim strFolderPath As String = String.Empty
        strSQL = String.Empty
        Try
            GetLocationPath(strFullFolderPath, strFolderPath, blnTrimPath)
            If OpenSQLConnection(objConnection, ADConnectionManager.GetSQLDBName()) Then
                strSQL = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Type(Inherited & Explicit)],[Access Type],[Account Type],[FullFolderPath]) values (@HostName,@ShareName,@FolderName,@FolderPath,@UserName,@Security,@Inherited,@ApplyTo,@TraversalOrder,@AccessType,@AccountType,@FullFolderPath)"
                objCommand = New SqlCommand(strSQL, objConnection)
                objCommand.Parameters.AddWithValue("@HostName", If(strHostName, String.Empty))
                objCommand.Parameters.AddWithValue("@ShareName", If(strShareName, String.Empty))
                objCommand.Parameters.AddWithValue("@FolderName", If(strFolderName, String.Empty))
                objCommand.Parameters.AddWithValue("@FolderPath", If(strFolderPath, String.Empty))
                objCommand.Parameters.AddWithValue("@UserName", If(strUserName, String.Empty))
                objCommand.Parameters.AddWithValue("@Security", If(strSecurity, String.Empty))
                objCommand.Parameters.AddWithValue("@Inherited", If(strInherited, String.Empty))
                objCommand.Parameters.AddWithValue("@ApplyTo", If(strApplyTo, String.Empty))
                objCommand.Parameters.AddWithValue("@TraversalOrder", If(strTraversalOrder, String.Empty))
                objCommand.Parameters.AddWithValue("@AccessType", If(strAccessType, String.Empty))
                objCommand.Parameters.AddWithValue("@AccountType", If(strAccountType, String.Empty))
                objCommand.Parameters.AddWithValue("@FullFolderPath", If(strFullFolderPath, String.Empty))
                ' If ExecuteNonQuery throws, control goes to the Catch, which logs the error,
                ' closes the connection and leaves the result False.
                objCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnResult = False
                    objCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQLForNestedGroups")
                End If
                blnResult = True
            End If
            ' CloseSQLConnection runs on this path even when OpenSQLConnection returned False.
            CloseSQLConnection(objConnection, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQLForNestedGroups")
            If objConnection IsNot Nothing Then objConnection.Close()
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strFolderPath = Nothing
        End Try
        Return blnResult
    End Function
#End Region

End Class
